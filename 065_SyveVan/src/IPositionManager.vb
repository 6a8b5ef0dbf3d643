' Groups several positions under one ID, account and instrument, and addresses each of them by
' symbol and symbol type. It supports binary serialisation, cloning and comparison. The value
' functions take an IOTUtility and an ITelvoDexager from the caller on each call rather than
' through a property, with separate totals for all, long and short positions.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("49AB81E4-B35E-4F22-A993-8A10A2D93699")> _
Public Interface IPositionManager
    Inherits IComparable

    ' Serialization
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    ' Functions to manipulate positions
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    ''' <summary>
    ''' Inside a manager, positions are keyed only by symbol and symbol type, a shorter key than the
    ''' five parts the collections use.
    ''' </summary>
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) _
            As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer
    ''' <summary>
    ''' Both services must be supplied on every valuation call, and the All, Long and Short
    ''' functions share this same signature.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, _
                               ByVal oTelvoDexager As ITelvoDexager) As Double

    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, _
                                ByVal oTelvoDexager As ITelvoDexager) As Double

    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, _
                                 ByVal oTelvoDexager As ITelvoDexager) As Double

    ''' <summary>
    ''' Returns two parallel ByRef arrays, symbols and symbol types, matching the two-part key used
    ''' inside the manager.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    ' General informational properties
    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String

    ' Properties to access in-trade positions
    Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As List(Of IPosition)
    ReadOnly Property NumPositions() As Int32
    ''' <summary>
    ''' A per-symbol-type count, parameterised like PositionsByType.
    ''' </summary>
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Int32

End Interface
