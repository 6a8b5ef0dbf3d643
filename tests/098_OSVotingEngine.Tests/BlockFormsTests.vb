Imports System.Configuration
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The settings and probe dialogs of the Systems, Voting, Confirmation, Advisor Filtering and Fulgent AI blocks, opened
''' from where the engine opens them: a block's settings from the flowchart editor of a strategy (double-click), its probe
''' from the flowchart probe of a run (Shift+click on the vote line, then double-click on the block).
''' </summary>
Public Class BlockFormsTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    Private Shared moProfileDB As DAO.Database
    Private Shared moManager As CStrategyManager

    ''' <summary>The profile the host has open, with its strategy manager (kept as goVote); made once, made current on each call.</summary>
    Private Shared Function Profile() As String
        HostEngine.Bars()
        Dim sProfile As String = Path.Combine(HostEngine.Root, "User", "Blocks.otp")
        If moManager Is Nothing Then
            OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
            OSUtility.modUtilityMain.goProfile = New OSUtility.CProfile()
            OSUtility.modUtilityMain.goEasySetupManager = New Host.CHostSetups()
            OSUtility.modUtilityMain.goChartTemplateManager = New Host.CHostChartTemplates()
            File.Delete(sProfile)
            moProfileDB = New DAO.DBEngine().CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            OSUtility.modUtilityMain.goGlobals.gdbProfile = moProfileDB
            OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(sProfile, "INI")
            Dim oUtility As New OSUtility.CUtility()
            oUtility.SetDBEngine(New DAO.DBEngine())
            oUtility.InitializeResults("Blocks")
            moManager = New CStrategyManager With {.UniqueID = "StrategyManager", .ProfilePath = sProfile}
            moManager.AddPeriod(New OSUtility.CPeriod(DAILY, 1, DAILY, 1, String.Empty))
            moManager.LoadSettings(sProfile, sProfile, ResultsPath, "")
        End If
        OSUtility.modUtilityMain.goGlobals.gdbProfile = moProfileDB
        OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(sProfile, "INI")
        OSUtility.modUtilityMain.goVote = moManager
        Return sProfile
    End Function

    Private Shared ReadOnly Property ResultsPath As String
        Get
            Return Path.Combine(HostEngine.Root, "User", "Results", "Blocks.otr")
        End Get
    End Property

    ''' <summary>
    ''' A strategy file holding a chain of blocks, each voting on the one before it (asBlocks: "Class:ID", the first at the
    ''' bottom), saved as the engine saves a strategy.
    ''' </summary>
    Private Shared Function MakeStrategy(ByVal sName As String, ByVal ParamArray asBlocks() As String) As String
        Dim sProfile As String = Profile()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "User", sName & ".ots")
        File.Delete(sStrategy)
        Call New OSUtility.CIni(sStrategy, "INI").Dispose()
        Dim oTree As CVotingTree = Nothing
        For Each sBlock As String In asBlocks
            Dim oNext As New CVotingTree(VotingTests.CreateBlock(sBlock.Split(":"c)(0)), sBlock.Split(":"c)(1), If(oTree Is Nothing, 0, 1))
            If oTree IsNot Nothing Then oNext.maoTree(0) = oTree
            oTree = oNext
        Next
        oTree.Save(sStrategy, "_VotingTree")
        For Each oBlock As CStrategyBlockBase In oTree.GetStrategies().Values
            oBlock.LoadSettings(sStrategy, sProfile, "", "")
            oBlock.SaveSettings(sStrategy, False)
        Next
        Return sStrategy
    End Function

    Private Shared Function LoadStrategy(ByVal sStrategy As String) As CStrategyMain
        Dim oStrategy As New CStrategyMain With {.UniqueID = Path.GetFileNameWithoutExtension(sStrategy)}
        oStrategy.LoadSettings(sStrategy, Profile(), ResultsPath, "")
        ' The profile's timeframes, as the host hands them to each strategy: daily bars.
        oStrategy.SetTimeFrames(1, {DAILY}, New Short() {1})
        Return oStrategy
    End Function

    ''' <summary>Double-clicks a block of the flowchart, as the user opens its settings or its probe.</summary>
    Private Shared Sub DoubleClick(ByVal oForm As Form, ByVal sBlock As String)
        Dim oBlock As ctlBlock = FormsTests.Find(Of ctlBlock)(FormsTests.Find(Of Panel)(oForm, "pnlFlowChart"), sBlock)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oBlock, {EventArgs.Empty})
    End Sub

    ''' <summary>The texts a window shows: its labels, text boxes and checked options, then the rows of its grids (cells joined by "|").</summary>
    Private Shared Iterator Function Shown(ByVal oParent As Control) As IEnumerable(Of String)
        For Each oControl As Control In oParent.Controls
            If (TypeOf oControl Is Label OrElse TypeOf oControl Is TextBox) AndAlso oControl.Visible AndAlso oControl.Text <> "" Then Yield oControl.Name & "=" & oControl.Text
            If TypeOf oControl Is RadioButton AndAlso CType(oControl, RadioButton).Checked Then Yield oControl.Name & "=True"
            If TypeOf oControl Is CheckBox Then Yield oControl.Name & "=" & CType(oControl, CheckBox).Checked.ToString()
            If TypeOf oControl Is DataGridView Then
                For Each oRow As DataGridViewRow In CType(oControl, DataGridView).Rows
                    Yield oControl.Name & ":" & String.Join("|", oRow.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.FormattedValue)))
                Next
            End If
            For Each sText As String In Shown(oControl)
                Yield sText
            Next
        Next
    End Function

    ''' <summary>
    ''' Opens the flowchart editor of the strategy, double-clicks block sBlock and runs oAction on its settings dialog
    ''' sDialog; the editor is closed with OK (its blocks' settings saved). Returns what the editor's EditSettingsEx returned.
    ''' </summary>
    Private Shared Function EditBlock(ByVal sStrategy As String, ByVal sBlock As String, ByVal sDialog As String, ByVal oAction As Action(Of Form)) As Boolean
        FormsTests.mexDialog = Nothing
        FormsTests.WhenShown("frmStrategyMain", 20000, Sub(oForm)
                                                    FormsTests.WhenShown(sDialog, 20000, Sub(oDialog)
                                                                                      Try
                                                                                          oAction(oDialog)
                                                                                      Catch ex As Exception
                                                                                          FormsTests.mexDialog = ex
                                                                                          oDialog.Close()
                                                                                      End Try
                                                                                  End Sub)
                                                    DoubleClick(oForm, sBlock)
                                                    FormsTests.Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                End Sub)
        Dim bOK As Boolean = LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
        If FormsTests.mexDialog IsNot Nothing Then Throw New Exception("dialog failed", FormsTests.mexDialog)
        Return bOK
    End Function

    ''' <summary>Turns the systems block's MV2C on, the close against its 3-bar EMA.</summary>
    Private Shared Sub EnableMV2C(ByVal sStrategy As String)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Systems_Systems] SET [Enabled] = True WHERE [Name] = 'MV2C'"))
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 1 WHERE [Name] = 'MV2C' AND [Parameter] = 0")
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 3 WHERE [Name] = 'MV2C' AND [Parameter] = 1")
        End Using
    End Sub

    ''' <summary>The bars as the engine's own data provider (its CDP), made as the host makes it for a strategy run (stubs/Host StrategyRun.EngineDP).</summary>
    Friend Shared Function EngineDP(ByVal oBars As Host.CBarsDP) As CDP
        Dim oDP As New CDP()
        oDP.Initialize(oBars.Symbol, oBars.Country, oBars.Exchange, oBars.SymbolType, oBars.TickSize, oBars.Period, oBars.TradePeriodPC, oBars.GetDPMgr(), oBars.COTCmdtyData(), oBars.SeasonalityData(), True)
        oDP.ProfitData = oBars.ProfitData
        oDP.AddBarsToDP(oBars.NumRec, CType(oBars.ArrOpen().Clone(), Single()), CType(oBars.ArrHigh().Clone(), Single()), CType(oBars.ArrLow().Clone(), Single()),
                        CType(oBars.ArrClose().Clone(), Single()), CType(oBars.ArrVolume().Clone(), Single()), CType(oBars.ArrDate().Clone(), Date()),
                        CType(oBars.ArrOpenInt.Clone(), Single()), False, True)
        Return oDP
    End Function

    ''' <summary>
    ''' Runs the strategy on the bars as the host does, Shift+clicks its vote line on bar nRec and double-clicks block sBlock
    ''' of the flowchart probe; returns what sProbe shows.
    ''' </summary>
    Private Shared Function Probe(ByVal sStrategy As String, ByVal nRec As Integer, ByVal sBlock As String, ByVal sProbe As String) As String()
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim oBars As Host.CBarsDP = HostEngine.Bars()
        oBars.ProfitData = New OSUtility.CProfitData()
        Dim oDP As CDP = EngineDP(oBars)
        Dim tSettings As TypeAnalyzeSettings
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oSymbol As New Host.CHostSymbol(oBars)
        oStrategy.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
        Dim asProbe() As String = Nothing
        FormsTests.mexDialog = Nothing
        FormsTests.WhenShown("frmStrategyMain", 20000, Sub(oForm)
                                                    FormsTests.WhenShown(sProbe, 20000, Sub(oProbe)
                                                                                     asProbe = Shown(oProbe).ToArray()
                                                                                     oProbe.Close()
                                                                                 End Sub)
                                                    DoubleClick(oForm, sBlock)
                                                    oForm.Close()
                                                End Sub)
        oStrategy.ClickVote(1, 1, Path.GetFileNameWithoutExtension(sStrategy), "", oDP, Nothing, oSignals, tSettings, oSymbol, DAILY, 1, nRec, sStrategy)
        If FormsTests.mexDialog IsNot Nothing Then Throw New Exception("probe failed", FormsTests.mexDialog)
        Return asProbe
    End Function

    ''' <summary>Defaults in the systems block's settings, answered Yes, puts back the selected system's parameters; OK saves them.</summary>
    <Fact>
    Public Sub SystemsSettingsResetASystemsParameters()
        Dim sStrategy As String = MakeStrategy("SystemsReset", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Assert.True(EditBlock(sStrategy, "Systems", "frmBlockSystemTesting", Sub(oDialog)
                                                                               ' The first system (selected), its ADX periods 10, then reset on the shown grid.
                                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbParameters"), "ParameterName", "ADX Periods", "DefaultValue", 10)
                                                                               FormsTests.WhenShown("MessageBoxForm", Sub(oBox) oBox.Controls.OfType(Of Button)().First(Function(b) b.Text.Contains("Yes")).PerformClick())
                                                                               FormsTests.Find(Of Button)(oDialog, "cmdDefault").PerformClick()
                                                                               Application.DoEvents()
                                                                               asShown = Shown(oDialog).Where(Function(x) x.StartsWith("tdbParameters:")).ToArray()
                                                                               FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                           End Sub))
        ' One row a parameter, with BOLT's defaults.
        Assert.Equal({"tdbParameters:0|BOLT|ADX Periods|False|1|100|25|14", "tdbParameters:1|BOLT|EMA Periods|False|1|100|25|20",
                      "tdbParameters:2|BOLT|ADX Level|False|1|100|25|30", "tdbParameters:3|BOLT|Deviation Factor|False|1|50|10|2"}, asShown)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(14.0, CDbl(oConn.GetDataTable("SELECT [DefaultValue] FROM [Systems_Parameters] WHERE [Name] = 'BOLT' AND [Parameter] = 0", "P").Rows(0)(0)))
        End Using
    End Sub

    ''' <summary>A click on a system in the systems block's settings selects it, and its parameters are listed.</summary>
    <Fact>
    Public Sub SystemsSettingsClickASystemToListItsParameters()
        Dim sStrategy As String = MakeStrategy("SystemsClick", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim anSelected() As Integer = Nothing
        EditBlock(sStrategy, "Systems", "frmBlockSystemTesting", Sub(oDialog)
                                                                        Dim tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid = FormsTests.Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oDialog, "tdbSystems")
                                                                        FormsTests.ClickCell(tdbSystems, 2, "Description")
                                                                        Application.DoEvents()
                                                                        anSelected = Enumerable.Range(0, tdbSystems.SelectedRows.Count).Select(Function(n) tdbSystems.SelectedRows(n)).ToArray()
                                                                        asShown = Shown(oDialog).ToArray()
                                                                        FormsTests.Find(Of Button)(oDialog, "cmdCancel").PerformClick()
                                                                    End Sub)
        ' The third system, CCID, is selected and its three parameters are listed.
        Assert.Equal({2}, anSelected)
        Assert.Contains("tdbSystems:CCID|CCI Divergence|False|False|CCID|False", asShown)
        Assert.Equal({"tdbParameters:0|CCID|Periods|False|1|100|25|14", "tdbParameters:1|CCID|Low Level|False|0|1|0.25|0",
                      "tdbParameters:2|CCID|High Level|False|0|1|0.25|0"}, asShown.Where(Function(x) x.StartsWith("tdbParameters:")))
    End Sub

    <Fact>
    Public Sub SystemsSettingsListTheSystemsAndSaveTheirParameters()
        Dim sStrategy As String = MakeStrategy("SystemsEdit", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim bOK As Boolean = EditBlock(sStrategy, "Systems", "frmBlockSystemTesting", Sub(oDialog)
                                                                               asShown = Shown(oDialog).ToArray()
                                                                               ' The first system (selected) on, its ADX periods 10.
                                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbSystems"), "System", "BOLT", "Enabled", True)
                                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbParameters"), "ParameterName", "ADX Periods", "DefaultValue", 10)
                                                                               FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                           End Sub)
        Assert.True(bOK)
        ' The engine's systems (OSIndicators.dll and the Turtle plug-in), none enabled in a new block; the first one's parameters.
        Assert.Contains("tdbSystems:MV2C|Two EMA Crossover|False|False|MV2C|False", asShown)
        Assert.Contains("tdbSystems:TT-2SMA|Turtle Dual SMA|False|False|TT-2SMA|False", asShown)
        Assert.Contains("tdbParameters:0|BOLT|ADX Periods|False|1|100|25|14", asShown)
        Assert.Contains("tdbParameters:3|BOLT|Deviation Factor|False|1|50|10|2", asShown)

        ' Saved in the strategy file: BOLT enabled, its first parameter 10; the block loaded from it runs one system.
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal({"BOLT"}, oConn.GetDataTable("SELECT [Name], [Enabled] FROM [Systems_Systems]", "S").Rows.Cast(Of DataRow)().Where(Function(r) CBool(r(1))).Select(Function(r) CStr(r(0))).ToArray())
            Assert.Equal(10.0, CDbl(oConn.GetDataTable("SELECT [DefaultValue] FROM [Systems_Parameters] WHERE [Name] = 'BOLT' AND [Parameter] = 0", "P").Rows(0)(0)))
        End Using
        Assert.Equal("BOLT" & vbCrLf, LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = "Systems").Description)
    End Sub

    <Fact>
    Public Sub SystemsProbeListsTheSignalsOfTheRun()
        Dim sStrategy As String = MakeStrategy("SystemsProbed", "CBlockSystemTesting:Systems", "CBlockVoting:Vote")
        EnableMV2C(sStrategy)
        ' On 2024-01-05, where MV2C goes short.
        Dim asProbe() As String = Probe(sStrategy, 4, "Systems", "frmBlockSystemTestingProbe")
        ' The one system that fired that day, short.
        Assert.Equal({"tdbSystems:MV2C-D|-1"}, asProbe)
        ' The next bar, where no system fires: no rows.
        Assert.Empty(Probe(sStrategy, 5, "Systems", "frmBlockSystemTestingProbe"))
    End Sub

    <Fact>
    Public Sub VotingSettingsShowTheVoteAndSaveIt()
        Dim sStrategy As String = MakeStrategy("VotingEdit", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockVoting:Voting", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim bOK As Boolean = EditBlock(sStrategy, "Voting", "frmBlockVoting", Sub(oDialog)
                                                                                asShown = Shown(oDialog).ToArray()
                                                                                ' 60% of the systems must agree, within 2 bars; conflicts give no signal.
                                                                                FormsTests.Find(Of RadioButton)(oDialog, "optPercent").PerformClick()
                                                                                FormsTests.Find(Of TextBox)(oDialog, "txtFilterPct").Text = "60"
                                                                                FormsTests.Find(Of TextBox)(oDialog, "txtVotingTolerance").Text = "2"
                                                                                FormsTests.Find(Of RadioButton)(oDialog, "optNeither").PerformClick()
                                                                                FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                            End Sub)
        Assert.True(bOK)
        ' A new block: any vote, no lookback, conflicts ignored.
        Assert.Contains("optAny=True", asShown)
        Assert.Contains("txtVotingTolerance=0", asShown)
        Assert.Contains("optIgnore=True", asShown)
        Assert.Contains("txtConflictPct=70", asShown)

        ' The block loaded from the strategy file votes by 60%, with no signal on a conflict, within 2 bars.
        Assert.Equal("60 Percent" & vbCrLf & "Conflict No Signal", LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = "Voting").Description)
        Using oIni As New OSUtility.CIni(sStrategy, "Voting")
            Assert.Equal(2, oIni.LoadData("General", "VotingTolerance", -1))
            Assert.Equal(0.6F, oIni.LoadData("General", "FilterPct", 0.0F))
        End Using
    End Sub

    <Fact>
    Public Sub ConfirmationSettingsShowTheToleranceAndSaveIt()
        Dim sStrategy As String = MakeStrategy("ConfirmEdit", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockConfirmation:Confirm", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim bOK As Boolean = EditBlock(sStrategy, "Confirm", "frmBlockConfirmation", Sub(oDialog)
                                                                                        asShown = Shown(oDialog).ToArray()
                                                                                        ' All inputs must confirm, 1 bar before and 2 after the signal.
                                                                                        FormsTests.Find(Of RadioButton)(oDialog, "optAll").PerformClick()
                                                                                        FormsTests.Find(Of TextBox)(oDialog, "txtToleranceBefore").Text = "1"
                                                                                        FormsTests.Find(Of TextBox)(oDialog, "txtToleranceAfter").Text = "2"
                                                                                        FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                                    End Sub)
        Assert.True(bOK)
        ' A new block: any signal confirms, one bar before or after.
        Assert.Contains("optAny=True", asShown)
        Assert.Contains("txtToleranceBefore=1", asShown)
        Assert.Contains("txtToleranceAfter=1", asShown)

        ' Saved in the strategy file: all must confirm, 1 bar before and 2 after.
        Using oIni As New OSUtility.CIni(sStrategy, "Confirm")
            Assert.Equal(1, oIni.LoadData("General", "ToleranceBefore", -1))
            Assert.Equal(2, oIni.LoadData("General", "ToleranceAfter", -1))
            Assert.Equal(CInt(CBlockConfirmation.enuConfirmationMethod.enuAll), oIni.LoadData("General", "ConfirmMethod", -1))
        End Using
    End Sub

    <Fact>
    Public Sub ClassicConfirmationSettingsListItsSystemsAndSaveThem()
        Dim sStrategy As String = MakeStrategy("ClassicConfirmEdit", "CBlockSystemTesting:Systems", "CBlockClassicConfirmation:Confirm", "CBlockClassicOTVoting:Vote", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim bOK As Boolean = EditBlock(sStrategy, "Confirm", "frmBlockClassicConfirmation", Sub(oDialog)
                                                                                               asShown = Shown(oDialog).Where(Function(x) Not x.StartsWith("tdbSystems:") OrElse x.Contains("MV2C")).ToArray()
                                                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbSystems"), "System", "MV2C", "Enabled", True)
                                                                                               FormsTests.Find(Of TextBox)(oDialog, "txtToleranceBefore").Text = "0"
                                                                                               FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                                           End Sub)
        Assert.True(bOK)
        ' Its own systems (none enabled in a new block) with the first one's parameters, and the confirmation's tolerances.
        Assert.Contains("tdbSystems:MV2C|Two EMA Crossover|False|False|MV2C|False", asShown)
        Assert.Contains("tdbParameters:0|BOLT|ADX Periods|False|1|100|25|14", asShown)
        Assert.Contains("txtToleranceAfter=1", asShown)
        Assert.Contains("optAny=True", asShown)

        ' Saved in the strategy file: MV2C enabled among its systems, the tolerance before 0.
        Assert.Equal("MV2C" & vbCrLf, LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = "Confirm").Description)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal({"MV2C"}, oConn.GetDataTable("SELECT [Name], [Enabled] FROM [Confirm_Systems]", "S").Rows.Cast(Of DataRow)().Where(Function(r) CBool(r(1))).Select(Function(r) CStr(r(0))).ToArray())
        End Using
        Using oIni As New OSUtility.CIni(sStrategy, "Confirm")
            Assert.Equal(0, oIni.LoadData("General", "ToleranceBefore", -1))
        End Using
    End Sub

    <Fact>
    Public Sub ClassicConfirmationProbeListsTheSignalsOfTheRun()
        ' The vote below the block, confirmed by the block's own systems: MV2C on both.
        Dim sStrategy As String = MakeStrategy("ClassicConfirmProbed", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockClassicConfirmation:Confirm")
        EnableMV2C(sStrategy)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Confirm_Systems] SET [Enabled] = True WHERE [Name] = 'MV2C'"))
            oConn.ExecuteNonQuery("UPDATE [Confirm_Parameters] SET [DefaultValue] = 1 WHERE [Name] = 'MV2C' AND [Parameter] = 0")
            oConn.ExecuteNonQuery("UPDATE [Confirm_Parameters] SET [DefaultValue] = 3 WHERE [Name] = 'MV2C' AND [Parameter] = 1")
        End Using
        ' On 2024-01-05, where MV2C goes short (see VoteProbeShowsTheAdvisorFilteringOfTheRun).
        Dim asProbe() As String = Probe(sStrategy, 4, "Confirm", "frmBlockClassicConfirmationProbe")
        ' The vote's short signal, confirmed by the block's own MV2C on that bar (the bar before it empty): a short result.
        Assert.Equal({"tdbConfirm:Result||-1", "tdbConfirm:Signal||-1", "tdbConfirm:MV2C-D||-1"}, asProbe.Where(Function(x) x.StartsWith("tdbConfirm:")).ToArray())
        Assert.Contains("lblShorts=# of Shorts: 1", asProbe)
        Assert.Contains("lblLongs=# of Longs: 0", asProbe)
        Assert.Contains("lblMinSignals=Any of the sources must fire long (or short).", asProbe)
        Assert.Contains("lblToleranceBefore=Before Signal: 1", asProbe)
    End Sub

    <Fact>
    Public Sub VoteProbeShowsTheAdvisorFilteringOfTheRun()
        Dim sStrategy As String = MakeStrategy("AdvisorProbed", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote")
        EnableMV2C(sStrategy)
        ' On 2024-01-05, where MV2C goes short.
        Dim asProbe() As String = Probe(sStrategy, 4, "Vote", "frmBlockClassicOTVotingProbe")
        ' The voting part: MV2C's short vote, the one source, voted by the majority.
        Assert.Contains("tdbVotedSignals:Systems|MV2C-D||-1|2024-01-05", asProbe)
        Assert.Contains("LblNumSources=# of Sources: 1", asProbe)
        Assert.Contains("lblVotingMethod=Majority of Longs (or Shorts)", asProbe)
        Assert.Contains("lblConflictResolution=Generate signals anyway (ignore the conflict)", asProbe)
        ' The advisor filtering part: a new block's fixed cutoff of 0, which the run turned into an actual rating of 20.
        Assert.Contains("lblAdvisorCutoff=Fixed advisor cutoff : 0 (20 Actual)", asProbe)
    End Sub

    <Fact>
    Public Sub AdvisorFilteringSettingsShowTheCutoffAndSaveIt()
        Dim sStrategy As String = MakeStrategy("AdvisorEdit", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockAdvisorFiltering:Advisor", "CBlockStops:Orders")
        Dim asShown() As String = Nothing
        Dim bOK As Boolean = EditBlock(sStrategy, "Advisor", "frmBlockAdvisorFiltering", Sub(oDialog)
                                                                                            asShown = Shown(oDialog).ToArray()
                                                                                            FormsTests.Find(Of RadioButton)(oDialog, "optFixed").PerformClick()
                                                                                            ' A fixed cutoff: at least 3 advisors.
                                                                                            FormsTests.Find(Of TextBox)(oDialog, "txtMinAdvisor").Text = "3"
                                                                                            FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                                        End Sub)
        Assert.True(bOK)
        ' A new block: a fixed cutoff of 0.
        Assert.Contains("optFixed=True", asShown)
        Assert.Contains("txtMinAdvisor=0", asShown)

        ' Saved in the strategy file: a fixed cutoff of 3.
        Using oIni As New OSUtility.CIni(sStrategy, "Advisor")
            Assert.Equal(3, oIni.LoadData("General", "MinAdvisor", -1))
            Assert.Equal(1, oIni.LoadData("General", "CutoffType", -1))
        End Using
    End Sub

    <Fact>
    Public Sub FulgentAISettingsListTheServiceProfilesAndSaveTheChoice()
        Dim oPort As New TcpListener(IPAddress.Loopback, 0)
        oPort.Start()
        Dim nPort As Integer = CType(oPort.LocalEndpoint, IPEndPoint).Port
        oPort.Stop()
        Dim oServer As New FulgentAI.CFulgentServer(nPort)
        oServer.Start()
        ' The setting the block reads (see FulgentAITests).
        Dim oSystem As Object = GetType(ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
        Dim oConfig As Configuration = CType(oSystem.GetType().GetProperty("Configuration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oSystem), Configuration)
        oConfig.AppSettings.Settings.Add("FulgentAI", oServer.Url)
        Dim asShown() As String = Nothing
        Dim bOK As Boolean
        Dim sStrategy As String
        Try
            ' The block asks the service for its profiles as it loads.
            sStrategy = MakeStrategy("FulgentEdit", "CBlockSystemTesting:Systems", "CBlockClassicOTVoting:Vote", "CBlockFulgentAI:Fulgent", "CBlockStops:Orders")
            bOK = EditBlock(sStrategy, "Fulgent", "frmBlockFulgentAI", Sub(oDialog)
                                                                          asShown = Shown(oDialog).Concat(FormsTests.Find(Of ComboBox)(oDialog, "lstProfiles").Items.Cast(Of Object)().Select(Function(x) "lstProfiles:" & x.ToString())).ToArray()
                                                                          ' The service's second profile, signals rated 80 or more.
                                                                          Dim oProfiles As ComboBox = FormsTests.Find(Of ComboBox)(oDialog, "lstProfiles")
                                                                          oProfiles.SelectedIndex = oProfiles.FindStringExact("SMA5")
                                                                          FormsTests.Find(Of RadioButton)(oDialog, "opt80").PerformClick()
                                                                          FormsTests.Find(Of Button)(oDialog, "cmdOk").PerformClick()
                                                                      End Sub)
        Finally
            oServer.Stop()
            oConfig.AppSettings.Settings.Remove("FulgentAI")
        End Try
        Assert.True(bOK)
        ' The service's profiles, the first one chosen, with its expert enabled; the lowest rating.
        Assert.Contains("lstProfiles:SMA3", asShown)
        Assert.Contains("lstProfiles:SMA5", asShown)
        Assert.Contains("tdbExperts:True|SMA3|1", asShown)
        Assert.Contains("opt65=True", asShown)

        ' Saved in the strategy file: profile SMA5, a rating of at least 80.
        Using oIni As New OSUtility.CIni(sStrategy, "Fulgent")
            Assert.Equal("SMA5", oIni.LoadData("Fulgent", "Profile", ""))
            Assert.Equal(CInt(CBlockFulgentAI.enuSignalRating.enu80), oIni.LoadData("Fulgent", "SignalRating", -1))
        End Using
    End Sub

End Class
