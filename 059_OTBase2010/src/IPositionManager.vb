' Declares an object with an ID, an account and a symbol identity that holds IPosition items,
' looked up by symbol and symbol type and counted or valued as a whole. It sorts through
' IComparable, duplicates through Clone and CopyProperties, and round-trips through ToBinary and
' FromBinary. The value functions take an IOTUtility and an ITelvoDexager as arguments on each
' call.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

<Guid("1E3894B5-5039-404d-A6DF-FFA96EE10B6C")>
Public Interface IPositionManager
    Inherits System.IComparable
    Sub ToBinary(oWriter As BinaryWriter)
    Sub FromBinary(oReader As BinaryReader)

    Function Clone() As IPositionManager
    Sub CopyProperties(oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(oPosition As IPosition)
    Function ContainsPosition(sSymbol As String, nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(nSymbolType As enuSymbolType) As List(Of IPosition)

    Sub AddPosition(oPosition As IPosition)
    ''' <summary>
    ''' Contained positions are keyed only by symbol and symbol type, so two sharing that pair
    ''' cannot be told apart here or by ContainsPosition.
    ''' </summary>
    Default Property Position(sSymbol As String, nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions As List(Of IPosition)

    Property ID As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    ReadOnly Property NumPositions As Integer
    ReadOnly Property NumPositionsByType(nSymbolType As enuSymbolType) As Integer
    Function NumActive() As Integer
    Function NumPending() As Integer
    Function AllPositionsValue(oOTUtility As IOTUtility, oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(oOTUtility As IOTUtility, oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(oOTUtility As IOTUtility, oTelvoDexager As ITelvoDexager) As Double
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

End Interface
