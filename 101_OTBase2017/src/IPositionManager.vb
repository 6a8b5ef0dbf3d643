' Declares a group of positions that share an account and symbol identity, with its own ID and
' Grouping string. Inside the group, each IPosition is keyed only by symbol and symbol type. Like
' IPosition, it serialises through ToBinary and FromBinary and can be cloned or copied property by
' property. The value functions for all, long and short positions each need an IOTUtility and an
' ITelvoDexager passed in.
Imports System.IO
Imports System.Runtime.InteropServices

<Guid("92CEE13A-14B1-4FD2-B759-3D38564A1AF3")> _
Public Interface IPositionManager
    Inherits IComparable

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

    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String
    ''' <summary>
    ''' Indexer key is symbol plus symbol type, the same pair that ContainsPosition takes.
    ''' </summary>
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As List(Of IPosition)
    ReadOnly Property PositionsShortFirst() As List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
