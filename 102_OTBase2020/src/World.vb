' Defines IWorld, which covers the world's name and minimum periodicity, analysis settings
' lookups, real-time data groups, profile mode flags, the list of periodicity and compression
' pairs, symbol lookup and listing, config-database columns, group trader settings and analysis
' status. Several queries hand results back through ByRef parameters, with a Boolean or Integer
' return beside them. Also declares TypeGroupTraderSettings, the structure that
' LoadGroupTraderSettings and SaveGroupTraderSettings pass ByRef.
Imports System.Runtime.InteropServices

#Region "IWorld interface"
<Guid("07C69783-F514-471B-B15E-5440286E8E41")> Public Interface IWorld
    Property Name() As String
    ReadOnly Property MinPeriodicity() As enuPeriodicity
    ReadOnly Property MinCompression() As Short
    ''' <summary>
    ''' tSettings is ByRef, so the implementation can fill the caller's TypeAnalyzeSettings in
    ''' place. The Boolean reports the outcome.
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
    ''' nIndex is the only input. The pair and its two analysis flags come back through four ByRef
    ''' outputs instead of a return value.
    ''' </summary>
    Sub PCByIndex(ByVal nIndex As Integer, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short, ByRef bAnalyzeStrategies As Boolean, ByRef bAnalyzePatterns As Boolean)
    Sub Transform()
    Sub UpdateWorld(ByVal bForced As Boolean)
    Sub UpdatePlots()
    ''' <summary>
    ''' sSymbol is the only input. The other six arguments are ByRef outputs beside the Boolean
    ''' result.
    ''' </summary>
    Function FindSymbolEx(ByVal sSymbol As String, ByRef sBaseSymbol As String, ByRef sName As String, ByRef sCountry As String, ByRef sExchange As String, ByRef sGroup As String, ByRef nSymbolType As enuSymbolType) As Boolean
    Sub ClickVote(ByVal nButton As enuMouseButtons, ByVal nShift As enuKeyMasks, ByVal nRec As Integer, ByVal oDP As IOTDP, ByVal oAnalyze As IAnalyze, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Sub ResetDataLoadStatistics(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    ''' <summary>
    ''' bProfile, bGlobal and bEasyView are positional Booleans in the same order in the add and
    ''' remove calls. Swapping two of them still compiles, so keep that order at every call.
    ''' </summary>
    Function AddIndicatorColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function RemoveColumnFromConfigDatabase(ByVal sColumnName As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    ''' <summary>
    ''' The arrays are ByRef, so the implementation can reallocate and replace the caller's array
    ''' variables rather than only fill them.
    ''' </summary>
    Function GetIndicatorColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    Function AddSystemColumnToConfigDatabase(ByVal sDatabaseField As String, ByVal sColumnName As String, ByVal sDescription As String, ByVal nPosition As Integer, ByVal sSettings As String, ByVal bProfile As Boolean, ByVal bGlobal As Boolean, ByVal bEasyView As Boolean) As Boolean
    Function GetSystemColumns(ByRef asFields() As String, ByRef asSettings() As String) As Integer
    ''' <summary>
    ''' atSymbols is ByRef here and in the other symbol listing functions, so the caller's array
    ''' variable can be replaced by the implementation.
    ''' </summary>
    Function GetProfileSymbols(ByVal bCurrentListOnly As Boolean, ByRef atSymbols() As tSymbol) As Integer
    Function GetProfileListSymbols(ByVal sList As String, ByRef atSymbols() As tSymbol) As Integer
    ''' <summary>
    ''' Both calls take the structure ByRef, so even SaveGroupTraderSettings receives the caller's
    ''' variable rather than a copy.
    ''' </summary>
    Sub LoadGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Sub SaveGroupTraderSettings(ByVal bETF As Boolean, ByRef tSettings As TypeGroupTraderSettings)
    Function GetAllSymbols(ByRef atSymbols() As tSymbol) As Integer
    Function IsSymbolsListEditable() As Boolean
    Function GetMySymbols(ByRef atSymbols() As tSymbol) As Integer
    Sub ChartGroup(ByVal sGroup As String)
    Sub SaveNTBPeriodsSettings()
    ReadOnly Property AnalysisComplete() As Boolean
    ReadOnly Property AnalysisQueueIsEmpty() As Boolean
    Function DataLastBar(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
End Interface
#End Region

#Region "TypeGroupTraderSettings"
<Guid("2AD5B38A-2B9C-4D42-9EA8-096E278997ED")> Public Structure TypeGroupTraderSettings
    <MarshalAs(UnmanagedType.BStr)> Dim sSortField As String
    <MarshalAs(UnmanagedType.BStr)> Dim sCalcField As String
    Dim nChartsPlotted As Integer
    Dim nTopCharts As Integer
    Dim nLoopBack As Integer
    Dim nVotingMethod As enuGroupVotingMethod
    Dim fPercentage As Single
    ''' <summary>
    ''' UnmanagedType.Bool marks each flag as a 4-byte Win32 BOOL. I4 marks the period counts below
    ''' as 4-byte signed integers, the same size as Integer.
    ''' </summary>
    <MarshalAs(UnmanagedType.Bool)> Dim bWeightedVoting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bAnalyzeAll As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bUseNewAndReinforced As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotGroupChart As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bFastPlotting As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bPlotMainSymbolOnly As Boolean
    <MarshalAs(UnmanagedType.Bool)> Dim bRunStrategiesOnGroupSymbols As Boolean
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationEMAPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Dim nCorrelationSecantPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Dim nBetaCorrelationPeriods As Integer
    <MarshalAs(UnmanagedType.I4)> Dim nRelativeStrengthPeriods As Integer
End Structure
#End Region
