' Declares the contract for the world object, which reports profile mode and minimum period, and
' gives analysis settings for a trade period. It lists the analyzed periodicity and compression
' pairs, looks up symbols and groups, and manages indicator columns in a configuration database.
' It also loads and saves group trader settings. Pairs are listed through NumPCS and PCByIndex,
' whose ByRef outputs return each pair with its strategy and pattern analysis flags. The symbol
' list getters fill a ByRef tSymbol array next to an Integer result.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

''' <exclude/> _
<Guid("BEC0BD58-312D-4695-B369-C81ED1CEB98A")> _
Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short

    ''' <summary>
    ''' tSettings is passed ByRef, so the implementation fills the caller's TypeAnalyzeSettings in
    ''' place and returns a Boolean beside it.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean

    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean

    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ReadOnly Property NumPCS() As Integer
    ''' <summary>
    ''' Used with NumPCS to walk the analyzed pairs; every result comes back through the four ByRef
    ''' arguments.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)

    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()

    ''' <summary>
    ''' Every output except the input sSymbol is ByRef, so one call returns the base symbol, name,
    ''' country, exchange, group and symbol type together.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' Adding and removing a column take the same three scope flags: profile, global and easy view.
    ''' </summary>
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer
    ''' <summary>
    ''' Load and Save both pass TypeGroupTraderSettings ByRef and take the same bETF flag.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)

    Sub SaveNTBPeriodsSettings()
End Interface
