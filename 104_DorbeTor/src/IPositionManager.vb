' Declares a sortable group of positions for one account and instrument, identified by ID and
' Grouping, holding individual IPosition items keyed by symbol and symbol type. Items are added,
' removed and looked up by that symbol and type pair, read through Positions or
' PositionsShortFirst, and counted overall or by type. The valuation methods each take an
' IOTUtility and an ITelvoDexager and return combined, long or short totals as Doubles.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("6431B8C7-0A3C-443D-B435-30C501F83517")>
Public Interface IPositionManager
    Inherits IComparable

#Region " Methods "
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)

    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean

    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)

    Sub AddPosition(ByVal oPosition As IPosition)

    Function NumActive() As Integer
    Function NumPending() As Integer
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer
#End Region

#Region " Properties "
    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String

    ''' <summary>
    ''' Default property keyed by symbol plus symbol type, the same pair ContainsPosition takes, so
    ''' a symbol alone does not pick out one position.
    ''' </summary>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ReadOnly Property Positions() As List(Of IPosition)
    ReadOnly Property PositionsShortFirst() As List(Of IPosition)

    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer
#End Region
End Interface
