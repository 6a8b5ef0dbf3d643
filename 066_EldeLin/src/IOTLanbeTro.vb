' Declares the automation interface that the host trading application exposes, covering profiles,
' charts, symbols and lists, trading-date steps, data-service setup and ini settings. The Guid
' attribute from InteropServices fixes the interface id that COM clients bind to, so
' IOTLanbeTro_GUID must not change once clients use it. Timeframes are passed as an enuPeriodicity
' plus a Short compression, the same pair INSVotingSignals uses. GetVotingSignals returns that
' interface for a strategy and symbol.
Imports System.Runtime.InteropServices

''' <summary>
''' Automation of the host trading application: profiles, charts, lists and settings. The host
''' implements it.
''' </summary>
<Guid(IOTLanbeTro_GUID)> _
Public Interface IOTLanbeTro

    ''' <summary>
    ''' The state of each step RunAutoMode may run, as a check box shows it.
    ''' </summary>
    Enum enuCheckState
        ''' <summary>
        ''' The values 0, 1 and 2 follow the unchecked, checked and indeterminate order of a
        ''' three-state check box, so a check box state converts to this enum one to one.
        ''' </summary>
        enuUnchecked = 0
        enuChecked = 1
        enuIndeterminate = 2
    End Enum

    Sub OpenProfile(ByVal sProfileName As String, ByVal bReadOnly As Boolean, ByVal bSilent As Boolean, ByVal bAskAutoTrade As Boolean)
    Sub CloseProfile()
    Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals)
    Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
    Function MakeTradeDate(ByVal dDate As Date) As Date
    Function PrevTradeDate(ByVal dDate As Date) As Date
    Function NextTradeDate(ByVal dCurrentDate As Date) As Date
    Sub CloseCharts()
    ''' <summary>
    ''' nNumProfiles travels with asProfiles as a separate count, and EnableFLFilter takes the same
    ''' pair.
    ''' </summary>
    Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
    Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
    Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
    Function GetVotingSignals(ByVal sStrategy As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals
    Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
    ''' <summary>
    ''' Each of the four steps takes its own enuCheckState, which selects that step for the run over
    ''' asProfiles.
    ''' </summary>
    Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As enuCheckState, ByVal nUpdatePortfolio As enuCheckState, ByVal nAnalyze As enuCheckState, ByVal nOptionAsNeeded As enuCheckState)
    Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short)
    Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer)
    Sub CloseOT()
    Sub MainChartDetails(ByRef oInfo As IWindowInfo)
    ''' <summary>
    ''' Reports success as a Boolean and fills atSymbols and nNumSymbols through ByRef.
    ''' </summary>
    Function GetListSymbols(ByVal sList As String, ByVal bListOnly As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean
    Sub GetWebINIFile(ByVal bForce As Boolean)
    ReadOnly Property FLList() As String
    Property ChartBars() As Short
    Property ChartDate() As Date
    ReadOnly Property Compression() As Short
    ReadOnly Property Periodicity() As enuPeriodicity
    Property FLVisible() As Boolean
    ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object
    ''' <summary>
    ''' A parameterized property that is both readable and writable, keyed by file, section and
    ''' item.
    ''' </summary>
    Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
    ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
    Property Mode() As enuMode
    ReadOnly Property ProfileDate() As Date
    ReadOnly Property SymbolExists(ByVal sSymbol As String) As Boolean
    ReadOnly Property AppPath() As String
    ReadOnly Property Version() As Short
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property CommandCount() As Integer

End Interface
