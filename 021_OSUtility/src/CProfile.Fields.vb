' Holds the profile's constants and per-instance fields, plus two arrays shared by every instance
' that cache the indicator columns of the profile database. LoadIndicatorColumnsVT fills that
' cache, and GetIndicatorColumnsVT hands out clones of it, so callers receive copies rather than
' the shared arrays.
Imports EldeLin

''' <summary>
''' The profile's own state and the names its settings are stored under in the profile's Ini table.
''' </summary>
Partial Public Class CProfile

    ' Sections and items of the profile's Ini table.
    Private Const PROFILE_SECT_DESC As String = "Description"
    ''' <summary>
    ''' The item name repeats the section's text. Ini lookups such as moIni.LoadData take the
    ''' section and the item as separate arguments, so the two do not clash.
    ''' </summary>
    Private Const PROFILE_ITEM_DESC As String = "Description"
    Private Const PROFILE_ITEM_TYPE As String = "Type"
    Private Const PROFILE_ITEM_MODE As String = "Mode"
    Private Const PROFILE_GLOBAL As String = "Global"
    Private Const PROFILE_SECT_GLOBAL As String = "Global"
    Private Const PROFILE_ITEM_CHARTBOOKPAGE As String = "ChartBookPage"
    Private Const PROFILE_ITEM_FASTPLOT As String = "FastPlot"
    Private Const PROFILE_ITEM_PLOTGROUPCHART As String = "PlotGroupChart"
    Private Const PROFILE_ITEM_PLOTMAINSYMBOLONLY As String = "PlotMainSymbolOnly"
    Private Const PROFILE_ITEM_RUNSTRATEGIESONGROUPS As String = "RunStrategiesOnGroups"
    Private Const PROFILE_SECT_GROUPTRADER As String = "GroupTrader"
    Private Const PROFILE_SECT_ETFTRADER As String = "ETFTrader"
    Private Const PROFILE_VOTING_WEIGHTED As String = "Weighted"
    Private Const PROFILE_VOTING_ITEM_USENEW As String = "UseNew"
    Private Const PROFILE_VOTING_ITEM_TOPCHARTS As String = "TopCharts"
    Private Const PROFILE_VOTING_ITEM_SORTFIELD As String = "SortField"
    Private Const PROFILE_VOTING_ITEM_PERCENT As String = "Percent"
    Private Const PROFILE_VOTING_ITEM_METHOD As String = "Method"
    Private Const PROFILE_VOTING_ITEM_LOOPBACK As String = "LoopBack"
    Private Const PROFILE_VOTING_ITEM_ANALYZEALL As String = "AnalyzeAll"
    Private Const INI_SECT_TASK_LIST As String = "Task List"
    Private Const INI_ITEM_DATE_TEST_PERIOD As String = "Test Period Date"
    ' Tables of the profile database.
    Private Const PERIODSETTINGS_TABLE As String = "PeriodSettings"
    Private Const PAT_STATS_TABLE As String = "PatStats"
    ' Profiles whose change stamps are left alone.
    Private Const LABPROFNAME As String = "Lab"
    Private Const GAME_PROFILE_NAME As String = "Game"
    Private Const ALLSTRATEGIES As String = "All Strategies"
    Private Const MAX_PROFILE_LEN As Integer = 50
    Private Const MAX_STRATEGY_LEN As Integer = 50
    Private Const LIMITBARSDAILYDEFAULT As Integer = 500

    Private msProfileName As String = ""
    Private msProfileShortName As String = ""
    Private msProfileList As String = ""
    ''' <summary>
    ''' Each periodicity field pairs with the compression field that follows it. The pair has the
    ''' same types that GetPeriod and PeriodExists take.
    ''' </summary>
    Private mnMinPeriodicity As enuPeriodicity
    Private mnMinCompression As Short
    Private mnUpdatePeriodicity As enuPeriodicity
    Private mnUpdateCompression As Short
    ''' <summary>
    ''' This cache is shared by all instances. Nothing means it was never loaded or its last load
    ''' failed, so the next GetIndicatorColumnsVT call loads it again. An empty array means the
    ''' query returned no rows. The settings array below is kept parallel: entry i holds the Memo of
    ''' column i, and after a load both arrays have the same length.
    ''' </summary>
    Private Shared masIndicatorColumns() As String
    Private Shared masIndicatorColumnsSettings() As String
    Private mbAnalyzeFormingBars As Boolean
    Private mbAnalyzePriorBarCompletion As Boolean
    Private mnFormingBarsIntradayFrequency As Integer
    Private mnFormingBarsEODFrequency As Integer
    Private mnSecondsPriorBarCompletion As Integer
    Private mbEnableDataForReports As Boolean
    Private mbMechanical As Boolean
    Private mbTODOListOnAllLists As Boolean
    ''' <summary>
    ''' Update queries of the profile database by name, so each is looked up once.
    ''' </summary>
    Private mcolUpdateQueries As New Dictionary(Of String, DAO.QueryDef)
    Private mcolStaticScansSymbols As New Dictionary(Of String, HashSet(Of String))

End Class
