' Declares a grouping of IPosition objects under one account and symbol, addressed inside by
' symbol and symbol type through the default Position property. It adds and removes member
' positions and reports active and pending counts. It also values all, long or short positions
' using the IOTUtility and ITelvoDexager instances the caller passes in. Persistence and copying
' follow the same ToBinary, FromBinary, Clone and CopyProperties pattern as IPosition.
Imports System.Runtime.InteropServices

<Guid("1E1671B2-4C7F-4A92-99E5-170CD243C942")> Public Interface IPositionManager
    Inherits IComparable
    '==========================================================================================================
    '= Methods
    '==========================================================================================================
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)
    Function Clone() As IPositionManager
    Sub CopyProperties(ByVal oSource As IPositionManager)

    Sub ClearPositions()
    Sub RemovePosition(ByVal oPosition As IPosition)
    Function ContainsPosition(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As Boolean
    ''' <summary>
    ''' PositionsByType filters by symbol type alone, while the default Position property needs both
    ''' symbol and symbol type.
    ''' </summary>
    Function PositionsByType(ByVal nSymbolType As enuSymbolType) As List(Of IPosition)
    Sub AddPosition(ByVal oPosition As IPosition)
    Function NumActive() As Integer
    Function NumPending() As Integer

    Function AllPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function LongPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double
    Function ShortPositionsValue(ByVal oOTUtility As IOTUtility, ByVal oTelvoDexager As ITelvoDexager) As Double

    ''' <summary>
    ''' Returns only symbols and symbol types, not country or exchange, matching the two fields that
    ''' address member positions.
    ''' </summary>
    Function GetSymbols(ByRef asSymbols() As String, ByRef anSymbolTypes() As enuSymbolType) As Integer

    '==========================================================================================================
    '= Properties
    '==========================================================================================================
    Property ID() As String
    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType
    Property Grouping() As String
    Default Property Position(ByVal sSymbol As String, ByVal nSymbolType As enuSymbolType) As IPosition

    ReadOnly Property Positions() As List(Of IPosition)
    ReadOnly Property PositionsShortFirst() As List(Of IPosition)
    ReadOnly Property NumPositions() As Integer
    ReadOnly Property NumPositionsByType(ByVal nSymbolType As enuSymbolType) As Integer

End Interface
