' Sets the GUID-tagged contract for a world object. It covers analysis settings per periodicity
' and compression, real-time data groups, symbol lookup and symbol lists, and config-database
' columns. It also covers group-trader settings and calls that transform, update and plot. Many
' calls return data through ByRef arguments, with a Boolean or Integer result reported alongside
' them.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("F8F1D069-DDC2-42B8-B708-C03898E7FBC2")> _
Public Interface IWorld

#Region " Methods"

    ''' <summary>
    ''' Fills tSettings ByRef for the given trade period and minimum timeframe, and returns a
    ''' Boolean beside it.
    ''' </summary>
    Function GetAnalyzeSettings(ByVal oTP As INSTradePeriodPC, ByVal nMinPeriodicity As enuPeriodicity, ByVal nMinCompression As Short, ByRef tSettings As TypeAnalyzeSettings) As Boolean
    Function GetRTDataGroup(ByVal sGroup As String) As IOTRTData
    Function GroupExists(ByVal sGroup As String) As Boolean
    Function PCAnalyzed(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
    ''' <summary>
    ''' Passes nothing back except through its ByRef arguments: the timeframe and two analysis flags
    ''' of the entry at nIndex.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    ''' <summary>
    ''' Returns a Boolean and fills six ByRef details about sSymbol, from its base symbol through to
    ''' its symbol type.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' The output arrays are ByRef so the implementation can allocate or resize them; a ReDim on a
    ''' ByVal array would not reach the caller.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Function AddSystemColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetSystemColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer
    ''' <summary>
    ''' Load and Save both take the settings structure ByRef; for Load this lets the filled values
    ''' reach the caller, since a ByVal structure would be a copy.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()

#End Region

#Region " Properties"

    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
    ReadOnly Property ProfileMode() As enuProfileMode
    ReadOnly Property IsEODProfile() As Boolean
    ReadOnly Property IsRTProfile() As Boolean
    ReadOnly Property IsTestProfile() As Boolean
    ReadOnly Property NumPCS() As Integer
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean
    ''' <summary>
    ''' Declared among the properties but is a function that takes a periodicity and a compression,
    ''' so it is called with arguments.
    ''' </summary>
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As DateTime

#End Region

End Interface
