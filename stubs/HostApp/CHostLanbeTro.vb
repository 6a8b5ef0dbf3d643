Imports System.Runtime.InteropServices

''' <summary>
''' The host application's chart and profile automation object, as CreateObject makes it for the
''' ProgId below; it works on the running application (CHostApp.Current). Members no control of
''' the suite calls throw NotSupportedException.
''' </summary>
<ProgId("OT2010.CCTRLLanbeTro")> _
Public Class CHostLanbeTro
    Implements IOTLanbeTro

    Private ReadOnly moApp As CHostApp = CHostApp.Current

    ''' <summary>
    ''' A missing profile is reported unless bSilent.
    ''' </summary>
    Public Sub OpenProfile(ByVal sProfileName As String, ByVal bReadOnly As Boolean, ByVal bSilent As Boolean, ByVal bAskAutoTrade As Boolean) Implements IOTLanbeTro.OpenProfile
        If Not moApp.OpenProfile(sProfileName, bReadOnly) AndAlso Not bSilent Then Throw New FileNotFoundException("no profile '" & sProfileName & "'", moApp.ProfilePath(sProfileName))
    End Sub

    Public Sub CloseProfile() Implements IOTLanbeTro.CloseProfile
        moApp.CloseProfile(True)
    End Sub

    Public Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals) Implements IOTLanbeTro.AddSignalToChart
        moApp.ChartSignals.Add(String.Join(",", sSymbol, nPeriodicity, nCompression, dSigDate.ToString("yyyy-MM-dd HH:mm"), nSignal))
    End Sub

    Public Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IOTLanbeTro.AddSymbol
        Return moApp.AddSymbol(sSymbol)
    End Function

    Public Function MakeTradeDate(ByVal dDate As Date) As Date Implements IOTLanbeTro.MakeTradeDate
        Return CHostApp.MakeTradeDate(dDate)
    End Function

    Public Function PrevTradeDate(ByVal dDate As Date) As Date Implements IOTLanbeTro.PrevTradeDate
        Return CHostApp.PrevTradeDate(dDate)
    End Function

    Public Function NextTradeDate(ByVal dCurrentDate As Date) As Date Implements IOTLanbeTro.NextTradeDate
        Return CHostApp.NextTradeDate(dCurrentDate)
    End Function

    Public Sub CloseCharts() Implements IOTLanbeTro.CloseCharts
        moApp.CloseCharts()
    End Sub

    Public Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTLanbeTro.DisableFLFilter
        For nIndex As Integer = 0 To nNumProfiles - 1
            moApp.FLFilterDisabled.Add(asProfiles(nIndex))
        Next
    End Sub

    Public Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String) Implements IOTLanbeTro.EnableFLFilter
        For nIndex As Integer = 0 To nNumProfiles - 1
            moApp.FLFilterDisabled.Remove(asProfiles(nIndex))
        Next
    End Sub

    Public Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String Implements IOTLanbeTro.GetRTField
        Return moApp.GetRTField(sSymbol, nFieldID)
    End Function

    Public Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IOTLanbeTro.PeriodicityCompression
        moApp.Periodicity = nPeriodicity
        moApp.Compression = nCompression
    End Sub

    ''' <summary>
    ''' The voting signals of the open profile's strategy run on the symbol's bars in that timeframe (see CHostApp.RunStrategy).
    ''' </summary>
    Public Function GetVotingSignals(ByVal sStrategy As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals Implements IOTLanbeTro.GetVotingSignals
        Return moApp.RunStrategy(sStrategy, sSymbol, nPeriodicity, nCompression)
    End Function

    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean) Implements IOTLanbeTro.ReplaceChart
        moApp.ReplaceChart(sSymbol, bRequireInProfile, bAddIfNotInProfile)
    End Sub

    ''' <summary>
    ''' Queues, for each profile, its opening and each step checked for it; ProcessCommands runs them.
    ''' </summary>
    Public Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As IOTLanbeTro.enuCheckState, ByVal nUpdatePortfolio As IOTLanbeTro.enuCheckState, ByVal nAnalyze As IOTLanbeTro.enuCheckState, ByVal nOptionAsNeeded As IOTLanbeTro.enuCheckState) Implements IOTLanbeTro.RunAutoMode
        moApp.Mode = enuMode.AUTO_MODE
        For nIndex As Integer = 0 To nNumProfiles - 1
            moApp.Commands.Add("OpenProfile " & asProfiles(nIndex))
            If nCollectData = IOTLanbeTro.enuCheckState.enuChecked Then moApp.Commands.Add("CollectData")
            If nUpdatePortfolio = IOTLanbeTro.enuCheckState.enuChecked Then moApp.Commands.Add("UpdatePortfolio")
            If nAnalyze = IOTLanbeTro.enuCheckState.enuChecked Then moApp.Commands.Add("Analyze")
            If nOptionAsNeeded = IOTLanbeTro.enuCheckState.enuChecked Then moApp.Commands.Add("OptionAsNeeded")
        Next
    End Sub

    ''' <summary>
    ''' Notes the service and what it is used for; it connects nowhere and keeps no password.
    ''' </summary>
    Public Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short) Implements IOTLanbeTro.SetDataService
        moApp.DataService = String.Join(",", sServiceID, sUserName, bEndOfDay, bIntraday, bRealtime, nTab)
    End Sub

    ''' <summary>
    ''' Gives the main chart its font, type, colours and size.
    ''' </summary>
    Public Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer) Implements IOTLanbeTro.SetupChart
        Dim oChart As CChartWindow = moApp.MainChart()
        If oChart Is Nothing Then Return
        oChart.FontName = sFont
        oChart.FontSize = fFontSize
        oChart.ChartType = nChartType
        oChart.ColorScheme = nColorScheme
        oChart.MoveIt(oChart.Left, oChart.Top, lWidth, lHeight)
    End Sub

    Public Sub CloseOT() Implements IOTLanbeTro.CloseOT
        moApp.CloseApp(enumShutdownMethod.enuExitOT)
    End Sub

    ''' <summary>
    ''' The main chart's window; Nothing with no chart open.
    ''' </summary>
    Public Sub MainChartDetails(ByRef oInfo As IWindowInfo) Implements IOTLanbeTro.MainChartDetails
        oInfo = moApp.MainChart()
    End Sub

    Public Function GetListSymbols(ByVal sList As String, ByVal bListOnly As Boolean, ByRef atSymbols() As tSymbol, ByRef nNumSymbols As Integer) As Boolean Implements IOTLanbeTro.GetListSymbols
        Throw New NotSupportedException("GetListSymbols")
    End Function

    Public Sub GetWebINIFile(ByVal bForce As Boolean) Implements IOTLanbeTro.GetWebINIFile
        Throw New NotSupportedException("GetWebINIFile")
    End Sub

    Public ReadOnly Property FLList() As String Implements IOTLanbeTro.FLList
        Get
            Throw New NotSupportedException("FLList")
        End Get
    End Property

    Public Property ChartBars() As Short Implements IOTLanbeTro.ChartBars
        Get
            Return moApp.ChartBars
        End Get
        Set(ByVal nValue As Short)
            moApp.ChartBars = nValue
        End Set
    End Property

    Public Property ChartDate() As Date Implements IOTLanbeTro.ChartDate
        Get
            Return moApp.ChartDate
        End Get
        Set(ByVal dValue As Date)
            moApp.ChartDate = dValue
        End Set
    End Property

    Public ReadOnly Property Compression() As Short Implements IOTLanbeTro.Compression
        Get
            Return moApp.Compression
        End Get
    End Property

    Public ReadOnly Property Periodicity() As enuPeriodicity Implements IOTLanbeTro.Periodicity
        Get
            Return moApp.Periodicity
        End Get
    End Property

    Public Property FLVisible() As Boolean Implements IOTLanbeTro.FLVisible
        Get
            Return moApp.FLVisible
        End Get
        Set(ByVal bValue As Boolean)
            moApp.FLVisible = bValue
        End Set
    End Property

    Public ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object Implements IOTLanbeTro.GetField
        Get
            Return moApp.GetRTField(sSymbol, CType([Enum].Parse(GetType(enuField), "enuField" & sField, True), enuField))
        End Get
    End Property

    Public Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String Implements IOTLanbeTro.IniFile
        Get
            Return moApp.IniFile(sFile, sSection, sItem)
        End Get
        Set(ByVal sValue As String)
            moApp.IniFile(sFile, sSection, sItem) = sValue
        End Set
    End Property

    ''' <summary>
    ''' The date of the symbol's last bar in that timeframe; Date.MinValue without data.
    ''' </summary>
    Public ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date Implements IOTLanbeTro.LastDPDate
        Get
            Dim oDP As CBarsDP = moApp.GetDP(sSymbol, nPeriodicity, nCompression)
            If oDP Is Nothing Then Return Date.MinValue
            Return oDP.Date(oDP.NumRec - 1)
        End Get
    End Property

    Public Property Mode() As enuMode Implements IOTLanbeTro.Mode
        Get
            Return moApp.Mode
        End Get
        Set(ByVal nValue As enuMode)
            moApp.Mode = nValue
        End Set
    End Property

    Public ReadOnly Property ProfileDate() As Date Implements IOTLanbeTro.ProfileDate
        Get
            Return moApp.ProfileDate
        End Get
    End Property

    Public ReadOnly Property SymbolExists(ByVal sSymbol As String) As Boolean Implements IOTLanbeTro.SymbolExists
        Get
            Return moApp.SymbolExists(sSymbol)
        End Get
    End Property

    Public ReadOnly Property AppPath() As String Implements IOTLanbeTro.AppPath
        Get
            Return moApp.AppPath
        End Get
    End Property

    Public ReadOnly Property Version() As Short Implements IOTLanbeTro.Version
        Get
            Return CShort(GetType(CHostApp).Assembly.GetName().Version.Major)
        End Get
    End Property

    Public ReadOnly Property Initialized() As Boolean Implements IOTLanbeTro.Initialized
        Get
            Return moApp.Initialized
        End Get
    End Property

    ''' <summary>
    ''' The number of commands waiting to run.
    ''' </summary>
    Public ReadOnly Property CommandCount() As Integer Implements IOTLanbeTro.CommandCount
        Get
            Return moApp.Commands.Count
        End Get
    End Property

End Class
