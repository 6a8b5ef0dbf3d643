''' <summary>
''' Stands in for the host trading application that the control library 007_OTControl2010 drives:
''' its automation objects, created by ProgId through CreateObject (CHostLanbeTro and
''' CHostWalkForward), both work on this one running application. It keeps what the controls ask
''' of it and no more: the open profile (a file Profiles\NAME.ini under the application folder:
''' [Profile] Date, Mode, Periodicity, Compression, ChartBars, FloatingBackTestPeriod,
''' LimitDataToFTBTPeriod; [Symbols] one SYMBOL= line each; [Strategy NAME] its strategies), its
''' charts, the mode, the focus-list filter, a weekday trade calendar, INI files, the queue of
''' commands, and the bars of each symbol read from Data\SYMBOL.csv under the application folder by
''' the host stand-in's CBarsDP. A strategy of the profile runs through the voting engine as the host
''' stand-in runs it (RunStrategy). It downloads and trades nothing: a command runs by being taken
''' off the queue, and a data service is only noted.
''' </summary>
Public Class CHostApp

    Private Shared moCurrent As CHostApp

    Public ReadOnly AppPath As String
    Public Initialized As Boolean = True
    Public Mode As enuMode = enuMode.REAL_MODE
    Public Periodicity As enuPeriodicity = enuPeriodicity.enuPeriodDaily
    Public Compression As Short = 1
    Public ChartBars As Short = 250
    Public ChartDate As Date
    Public FLVisible As Boolean
    Public ProfileName As String = ""
    Public ProfileDate As Date
    Public ProfileReadOnly As Boolean
    Public ReadOnly Symbols As New List(Of String)
    Public ReadOnly FLFilterDisabled As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>Commands waiting for ProcessCommands, and those it has run, in order.</summary>
    Public ReadOnly Commands As New List(Of String)
    Public ReadOnly CommandsRun As New List(Of String)
    ''' <summary>The open charts; the last one opened is the main chart.</summary>
    Public ReadOnly Charts As New List(Of CChartWindow)
    ''' <summary>Signals put on charts: symbol, periodicity, compression, date, signal.</summary>
    Public ReadOnly ChartSignals As New List(Of String)
    Public DataService As String = ""
    Private mnNextHandle As Integer = &H1000
    Private ReadOnly moData As New Dictionary(Of String, CBarsDP)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal sAppPath As String)
        AppPath = Path.GetFullPath(sAppPath)
    End Sub

    ''' <summary>
    ''' The running application; until one is started, one in the folder of this library.
    ''' </summary>
    Public Shared ReadOnly Property Current() As CHostApp
        Get
            If moCurrent Is Nothing Then moCurrent = New CHostApp(Path.GetDirectoryName(GetType(CHostApp).Assembly.Location))
            Return moCurrent
        End Get
    End Property

    ''' <summary>
    ''' Starts the application in a folder of its own; later automation objects drive this one.
    ''' </summary>
    Public Shared Function Start(ByVal sAppPath As String) As CHostApp
        moCurrent = New CHostApp(sAppPath)
        Return moCurrent
    End Function

    Public Function ProfilePath(ByVal sProfile As String) As String
        Return Path.Combine(AppPath, "Profiles", sProfile & ".ini")
    End Function

#Region "Profiles"
    ''' <summary>
    ''' Closes the open profile (saving it) and opens the named one; False where it does not exist.
    ''' </summary>
    Public Function OpenProfile(ByVal sProfile As String, ByVal bReadOnly As Boolean) As Boolean
        Dim sFile As String = ProfilePath(sProfile)
        If Not File.Exists(sFile) Then Return False
        CloseProfile(True)

        Dim oData As IniData = New FileIniDataParser().ReadFile(sFile)
        Dim oProfile As KeyDataCollection = If(oData.Sections("Profile"), New KeyDataCollection())
        ProfileName = sProfile
        ProfileReadOnly = bReadOnly
        ProfileDate = If(oProfile("Date") Is Nothing, Date.Today, Date.Parse(oProfile("Date"), Globalization.CultureInfo.InvariantCulture))
        If oProfile("Mode") IsNot Nothing Then Mode = CType([Enum].Parse(GetType(enuMode), oProfile("Mode")), enuMode)
        If oProfile("Periodicity") IsNot Nothing Then Periodicity = CType([Enum].Parse(GetType(enuPeriodicity), oProfile("Periodicity")), enuPeriodicity)
        If oProfile("Compression") IsNot Nothing Then Compression = Short.Parse(oProfile("Compression"))
        If oProfile("ChartBars") IsNot Nothing Then ChartBars = Short.Parse(oProfile("ChartBars"))
        Symbols.Clear()
        If oData.Sections("Symbols") IsNot Nothing Then
            For Each oKey As KeyData In oData.Sections("Symbols")
                Symbols.Add(oKey.KeyName)
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Closes the open profile and its charts, writing its settings and symbols back unless it was
    ''' opened read-only or bSave is False.
    ''' </summary>
    Public Sub CloseProfile(ByVal bSave As Boolean)
        If ProfileName = "" Then Return
        If bSave AndAlso Not ProfileReadOnly Then
            Dim sFile As String = ProfilePath(ProfileName)
            Dim oParser As New FileIniDataParser()
            Dim oData As IniData = oParser.ReadFile(sFile)
            If oData.Sections("Profile") Is Nothing Then oData.Sections.AddSection("Profile")
            oData("Profile")("Mode") = Mode.ToString()
            oData("Profile")("Periodicity") = Periodicity.ToString()
            oData("Profile")("Compression") = Compression.ToString()
            oData("Profile")("ChartBars") = ChartBars.ToString()
            oData.Sections.RemoveSection("Symbols")
            oData.Sections.AddSection("Symbols")
            For Each sSymbol As String In Symbols
                oData("Symbols").AddKey(sSymbol, "")
            Next
            oParser.WriteFile(sFile, oData)
        End If
        CloseCharts()
        Symbols.Clear()
        ProfileName = ""
    End Sub

    Public Function ProfileFlag(ByVal sItem As String) As Boolean
        If ProfileName = "" Then Return False
        Dim sValue As String = IniFile(ProfilePath(ProfileName), "Profile", sItem)
        Return sValue <> "" AndAlso Boolean.Parse(sValue)
    End Function

    ''' <summary>
    ''' Adds a symbol to the open profile; False with no profile open or where it is there already.
    ''' </summary>
    Public Function AddSymbol(ByVal sSymbol As String) As Boolean
        If ProfileName = "" OrElse SymbolExists(sSymbol) Then Return False
        Symbols.Add(sSymbol)
        Return True
    End Function

    Public Function SymbolExists(ByVal sSymbol As String) As Boolean
        Return Symbols.Contains(sSymbol, StringComparer.OrdinalIgnoreCase)
    End Function
#End Region

#Region "Charts"
    Public Function MainChart() As CChartWindow
        Return Charts.LastOrDefault()
    End Function

    ''' <summary>
    ''' Shows the symbol in the main chart (opening one where none is open). A symbol outside the
    ''' profile is added first where bAddIfNotInProfile, else left unshown where bRequireInProfile.
    ''' </summary>
    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
        If Not SymbolExists(sSymbol) Then
            If bAddIfNotInProfile Then
                AddSymbol(sSymbol)
            ElseIf bRequireInProfile Then
                Return
            End If
        End If
        If MainChart() Is Nothing Then
            Charts.Add(New CChartWindow(Me, mnNextHandle))
            mnNextHandle += 1
        End If
        MainChart().Symbol = sSymbol
    End Sub

    Public Sub CloseCharts()
        For Each oChart As CChartWindow In Charts.ToArray()
            oChart.Close()
        Next
    End Sub
#End Region

#Region "Trade calendar"
    ''' <summary>
    ''' The trade day of a date: the date itself on a weekday, else the Friday before.
    ''' </summary>
    Public Shared Function MakeTradeDate(ByVal dDate As Date) As Date
        Dim dDay As Date = dDate.Date
        Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
            dDay = dDay.AddDays(-1)
        Loop
        Return dDay
    End Function

    Public Shared Function PrevTradeDate(ByVal dDate As Date) As Date
        Return MakeTradeDate(dDate.Date.AddDays(-1))
    End Function

    Public Shared Function NextTradeDate(ByVal dDate As Date) As Date
        Dim dDay As Date = dDate.Date.AddDays(1)
        Do While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
            dDay = dDay.AddDays(1)
        Loop
        Return dDay
    End Function
#End Region

#Region "Data"
    ''' <summary>
    ''' The bars of a symbol (Data\SYMBOL.csv), in the given timeframe; Nothing where there is no file.
    ''' </summary>
    Public Function GetDP(ByVal sSymbol As String, Optional ByVal nPeriodicity As enuPeriodicity = enuPeriodicity.enuPeriodInvalid, Optional ByVal nCompression As Short = 0) As CBarsDP
        Dim oDP As CBarsDP = Nothing
        If Not moData.TryGetValue(sSymbol, oDP) Then
            Dim sFile As String = Path.Combine(AppPath, "Data", sSymbol & ".csv")
            If Not File.Exists(sFile) Then Return Nothing
            oDP = CBarsDP.FromCsv(sFile)
            moData(sSymbol) = oDP
        End If
        If nPeriodicity = enuPeriodicity.enuPeriodInvalid OrElse (nPeriodicity = oDP.Periodicity AndAlso nCompression = oDP.Compression) Then Return oDP
        Return CType(oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, nPeriodicity, nCompression), CBarsDP)
    End Function

    ''' <summary>
    ''' A field of the symbol's last bar as text (the last price for Last and Close, the close
    ''' before it for PrevClose); empty for fields bars do not hold or a symbol without data.
    ''' </summary>
    Public Function GetRTField(ByVal sSymbol As String, ByVal nField As enuField) As String
        Dim oDP As CBarsDP = GetDP(sSymbol)
        If oDP Is Nothing Then Return ""
        Dim nLast As Integer = oDP.NumRec - 1
        Dim fValue As Single
        Select Case nField
            Case enuField.enuFieldOpen : fValue = oDP.Open(nLast)
            Case enuField.enuFieldHigh : fValue = oDP.High(nLast)
            Case enuField.enuFieldLow : fValue = oDP.Low(nLast)
            Case enuField.enuFieldLast, enuField.enuFieldClose : fValue = oDP.Close(nLast)
            Case enuField.enuFieldPrevClose
                If nLast < 1 Then Return ""
                fValue = oDP.Close(nLast - 1)
            Case enuField.enuFieldVolume : fValue = oDP.Volume(nLast)
            Case enuField.enuFieldOpenInt : fValue = oDP.OpenInt(nLast)
            Case Else : Return ""
        End Select
        Return fValue.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Runs a strategy of the open profile on the symbol's bars in that timeframe through the voting engine the
    ''' application keeps in Dlls (OSVotingEngine.dll), as the host stand-in's run runs strategy blocks, and returns the
    ''' voting signals of its last block. The profile names a strategy's blocks and their parameters in its section
    ''' [Strategy NAME]: Blocks=Block+Block..., then name=value lines as the host stand-in's run takes them; the strategy's
    ''' settings are kept in Strategies\NAME.ots under the application folder, and the plug-ins and option data beside the
    ''' bars in Data. Nothing with no profile open, no such strategy or no bars.
    ''' </summary>
    Public Function RunStrategy(ByVal sStrategy As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CVotingSignalsBase
        If ProfileName = "" Then Return Nothing
        Dim oSection As KeyDataCollection = New FileIniDataParser().ReadFile(ProfilePath(ProfileName)).Sections("Strategy " & sStrategy)
        Dim oDP As CBarsDP = GetDP(sSymbol, nPeriodicity, nCompression)
        If oSection Is Nothing OrElse oSection("Blocks") Is Nothing OrElse oDP Is Nothing Then Return Nothing
        Dim asParams() As String = oSection.Where(Function(k) k.KeyName <> "Blocks").Select(Function(k) k.KeyName & "=" & k.Value).ToArray()
        Directory.CreateDirectory(Path.Combine(AppPath, "Strategies"))
        Return StrategyRun.VotingSignals(Path.Combine(AppPath, "Dlls", "OSVotingEngine.dll"), oSection("Blocks"), oDP, Path.Combine(AppPath, "Data"),
                                         Path.Combine(AppPath, "Strategies", sStrategy & ".ots"), asParams)
    End Function

    ''' <summary>
    ''' Drops the bars read so far; the next request reads the files again.
    ''' </summary>
    Public Sub FreeDataReference()
        moData.Clear()
    End Sub
#End Region

#Region "Settings and commands"
    ''' <summary>
    ''' An item of an INI file (a path relative to the application folder or full); empty where
    ''' the file, section or item is missing.
    ''' </summary>
    Public Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
        Get
            Dim sPath As String = Path.Combine(AppPath, sFile)
            If Not File.Exists(sPath) Then Return ""
            Dim oSection As KeyDataCollection = New FileIniDataParser().ReadFile(sPath).Sections(sSection)
            If oSection Is Nothing OrElse oSection(sItem) Is Nothing Then Return ""
            Return oSection(sItem)
        End Get
        Set(ByVal sValue As String)
            Dim sPath As String = Path.Combine(AppPath, sFile)
            Dim oParser As New FileIniDataParser()
            Dim oData As IniData = If(File.Exists(sPath), oParser.ReadFile(sPath), New IniData())
            If oData.Sections(sSection) Is Nothing Then oData.Sections.AddSection(sSection)
            oData(sSection)(sItem) = sValue
            Directory.CreateDirectory(Path.GetDirectoryName(sPath))
            oParser.WriteFile(sPath, oData)
        End Set
    End Property

    ''' <summary>
    ''' Runs the queued commands in order. Reloading data drops the bars read so far.
    ''' </summary>
    Public Sub ProcessCommands()
        Do While Commands.Count > 0
            Dim sCommand As String = Commands(0)
            Commands.RemoveAt(0)
            If sCommand = "DownloadData" OrElse sCommand = "CollectData" Then FreeDataReference()
            CommandsRun.Add(sCommand)
        Loop
    End Sub

    ''' <summary>
    ''' Leaves the application: the open profile is saved first unless the method ends the
    ''' process directly (enuEnd, enuExitProcess).
    ''' </summary>
    Public Sub CloseApp(ByVal nMethod As enumShutdownMethod)
        CloseProfile(nMethod <> enumShutdownMethod.enuEnd AndAlso nMethod <> enumShutdownMethod.enuExitProcess)
        Commands.Clear()
        Initialized = False
    End Sub
#End Region

End Class
