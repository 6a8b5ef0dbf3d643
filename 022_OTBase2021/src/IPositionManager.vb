' Groups IPosition objects under one manager that has an ID, account, symbol and grouping. Each
' inner position is addressed by symbol and symbol type. The manager serialises, clones and sorts
' the way IPosition does, and its value functions work out a figure over all positions, over long
' ones or over short ones.
Imports System.Runtime.InteropServices

<Guid("E76558DF-6BA5-4B5A-9636-F04140078E47")> _
Public Interface IPositionManager
    Inherits IComparable

    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)
    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As Generic.List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer
    ''' <summary>
    ''' The value functions need an IOTUtility and an ITelvoDexager supplied on every call.
    ''' </summary>
    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    ''' <summary>
    ''' Returns only symbol and symbol type, the pair that addresses an inner position, where the
    ''' collections' GetSymbols returns four arrays.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String
    ''' <summary>
    ''' Keyed by the same symbol and symbol type pair that ContainsPosition and RemovePosition work
    ''' with.
    ''' </summary>
    Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition
    ReadOnly Property Positions() As Generic.List(Of IPosition)
    ReadOnly Property PositionsShortFirst() As Generic.List(Of IPosition)
    ReadOnly Property NumPositions() As Integer

End Interface
