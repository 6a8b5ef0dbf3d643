''' <summary>
''' The strategy maker's dialogs, opened from where the engine opens them (a strategy's EditSettingsEx, a block's
''' EditSettingsEx and ClickVote, the strategy manager's EditSettingsEx) on a profile and a strategy file made here.
''' Each dialog is worked while it is shown modally: the test's action runs once the dialog is up, then closes it.
''' </summary>
Public Class FormsTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    ''' <summary>
    ''' Runs oAction on the first shown form of class sClass once the message loop of a modal dialog goes idle. A window
    ''' still open after a minute (a message nobody answers) is closed, and the test fails with what it said.
    ''' </summary>
    Friend Shared Sub WhenShown(ByVal sClass As String, ByVal oAction As Action(Of Form))
        Dim oHandler As EventHandler = Nothing
        Dim oTimer As New Timer With {.Interval = 60000}
        oHandler = Sub(sender As Object, e As EventArgs)
                       Dim oForm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = sClass)
                       If oForm Is Nothing Then Exit Sub
                       RemoveHandler Application.Idle, oHandler
                       AddHandler oForm.FormClosed, Sub() oTimer.Stop()
                       Try
                           oAction(oForm)
                       Catch ex As Exception
                           mexDialog = ex
                           oForm.Close()
                       End Try
                   End Sub
        AddHandler oTimer.Tick, Sub()
                                    oTimer.Stop()
                                    For Each oOpen As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                        If mexDialog Is Nothing Then mexDialog = New TimeoutException(oOpen.GetType().Name & " left open: " & String.Join(" ", oOpen.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                        oOpen.Close()
                                    Next
                                End Sub
        AddHandler Application.Idle, oHandler
        oTimer.Start()
    End Sub

    Private Shared mexDialog As Exception

    Private Shared Manager As CStrategyManager

    Private Shared ReadOnly Property ResultsPath As String
        Get
            Return Path.Combine(HostEngine.Root, "User", "Results", "Test.otr")
        End Get
    End Property

    ''' <summary>The profile, its results database and its strategy manager, as the host opens them for a profile.</summary>
    Private Shared Function Profile() As String
        HostEngine.Bars()
        Dim sProfile As String = Path.Combine(HostEngine.Root, "User", "Test.otp")
        If Manager Is Nothing Then
            File.Delete(sProfile)
            OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
            OSUtility.modUtilityMain.goProfile = New OSUtility.CProfile()
            OSUtility.modUtilityMain.goEasySetupManager = New Host.CHostSetups()
            OSUtility.modUtilityMain.goChartTemplateManager = New Host.CHostChartTemplates()
            Dim oDB As DAO.Database = New DAO.DBEngine().CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            OSUtility.modUtilityMain.goGlobals.gdbProfile = oDB
            OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(sProfile, "INI")
            Dim oUtility As New OSUtility.CUtility()
            oUtility.SetDBEngine(New DAO.DBEngine())
            oUtility.InitializeResults("Test")
            ' The profile's strategy manager, which the host keeps as goVote.
            Manager = New CStrategyManager With {.UniqueID = "StrategyManager", .ProfilePath = sProfile}
            Manager.AddPeriod(New OSUtility.CPeriod(DAILY, 1, DAILY, 1, String.Empty))
            Manager.LoadSettings(sProfile, sProfile, ResultsPath, "")
            OSUtility.modUtilityMain.goVote = Manager
        End If
        Return sProfile
    End Function

    ''' <summary>A strategy file holding Systems -> Vote -> Orders (or Systems -> Vote), saved as the engine saves a strategy.</summary>
    Private Shared Function MakeStrategy(ByVal sName As String, Optional ByVal bOrders As Boolean = True) As String
        Dim sProfile As String = Profile()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "User", sName & ".ots")
        File.Delete(sStrategy)
        Call New OSUtility.CIni(sStrategy, "INI").Dispose()
        Dim oVote As New CVotingTree(VotingTests.CreateBlock("CBlockClassicOTVoting"), "Vote", 1)
        oVote.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)
        Dim oTree As CVotingTree = oVote
        If bOrders Then
            oTree = New CVotingTree(VotingTests.CreateBlock("CBlockStops"), "Orders", 1)
            oTree.maoTree(0) = oVote
        End If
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

    ''' <summary>The control named sName on oParent, as the designer named it.</summary>
    Friend Shared Function Find(Of T As Control)(ByVal oParent As Control, ByVal sName As String) As T
        Return DirectCast(oParent.Controls.Find(sName, True).Single(), T)
    End Function

    Private Shared Function Blocks(ByVal oForm As Form) As String()
        Return Find(Of Panel)(oForm, "pnlFlowChart").Controls.OfType(Of ctlBlock)().Select(Function(b) b.Name & ":" & Find(Of Label)(b, "lblDescription").Text).OrderBy(Function(x) x).ToArray()
    End Function

    <Fact>
    Public Sub FlowchartEditorShowsTheStrategysBlocks()
        Dim oStrategy As CStrategyMain = LoadStrategy(MakeStrategy("Shown"))
        Dim asBlocks() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                          asBlocks = Blocks(oForm)
                                          oForm.DialogResult = DialogResult.Cancel
                                          oForm.Close()
                                      End Sub)
        oStrategy.EditSettingsEx("Test", oStrategy.StrategyPath, Nothing, Nothing)
        Assert.Null(mexDialog)
        Assert.Equal({"Orders:Market on Close" & vbCrLf & "Market Reversal", "Systems:0 Systems" & vbCrLf, "Vote:Any" & vbCrLf & "Ignore Conflict"}, asBlocks)
    End Sub

    ''' <summary>Presses and releases the left button on oControl, as the user drags a palette block and drops it.</summary>
    Private Shared Sub Drop(ByVal oControl As Control)
        Dim oArgs As New MouseEventArgs(MouseButtons.Left, 1, 5, 5, 0)
        For Each sEvent As String In {"OnMouseDown", "OnMouseUp"}
            GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oControl, {oArgs})
        Next
    End Sub

    <Fact>
    Public Sub AddingOrDeletingABlockStopsAtTheFlowchartLicence()
        Dim oStrategy As CStrategyMain = LoadStrategy(MakeStrategy("Licence"))
        Dim asPalette() As String = Nothing
        Dim asBlocks() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         Dim aoLabels As List(Of ctlBlockLabel) = Find(Of Panel)(oForm, "pnlBlocks").Controls.OfType(Of ctlBlockLabel)().Where(Function(l) l.Visible).ToList()
                                         asPalette = aoLabels.Select(Function(l) l.Tag.ToString() & If(l.Enabled, "", " (disabled)")).OrderBy(Function(x) x).ToArray()
                                         Drop(aoLabels.First(Function(l) CStr(l.Tag) = "OSVotingEngine.CBlockFilter"))
                                         ' Delete on the Systems block's menu.
                                         Dim oSystems As ctlBlock = Find(Of ctlBlock)(Find(Of Panel)(oForm, "pnlFlowChart"), "Systems")
                                         CType(GetType(ctlBlock).GetProperty("mnuDelete", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oSystems), MenuItem).PerformClick()
                                         asBlocks = Blocks(oForm).Select(Function(x) x.Split(":"c)(0)).ToArray()
                                         Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                     End Sub)
        Assert.False(oStrategy.EditSettingsEx("Test", oStrategy.StrategyPath, Nothing, Nothing))
        Assert.Null(mexDialog)
        ' No flowchart licence here: the palette's blocks are shown disabled, a dropped block is not added and a block is not deleted.
        Assert.Contains("OSVotingEngine.CBlockFilter (disabled)", asPalette)
        Assert.All(asPalette, Sub(x) Assert.EndsWith(" (disabled)", x))
        Assert.Equal({"Orders", "Systems", "Vote"}, asBlocks)
    End Sub

    ''' <summary>The texts a window shows: its labels, then the rows of its grids (cells joined by "|").</summary>
    Private Shared Iterator Function Shown(ByVal oParent As Control) As IEnumerable(Of String)
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is Label AndAlso oControl.Visible AndAlso oControl.Text <> "" Then Yield oControl.Name & "=" & oControl.Text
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

    <Fact>
    Public Sub VoteProbeOpensABlocksProbeOnTheRunsSignals()
        Dim sStrategy As String = MakeStrategy("Probed", False)
        ' The systems block runs MV2C, the close against its 3-bar EMA (see SystemTestingTests).
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Systems_Systems] SET [Enabled] = True WHERE [Name] = 'MV2C'"))
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 1 WHERE [Name] = 'MV2C' AND [Parameter] = 0")
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 3 WHERE [Name] = 'MV2C' AND [Parameter] = 1")
        End Using
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        oDP.ProfitData = New OSUtility.CProfitData()
        Dim tSettings As TypeAnalyzeSettings
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oSymbol As New Host.CHostSymbol(oDP)
        oStrategy.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)

        Dim asSignals() As String = Nothing
        Dim asProbe() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         asSignals = Find(Of Panel)(oForm, "pnlFlowChart").Controls.OfType(Of ctlBlock)().Select(Function(b) b.Name & ":" & b.FirstSignal.ToString()).OrderBy(Function(x) x).ToArray()
                                         WhenShown("frmBlockClassicOTVotingProbe", Sub(oProbe)
                                                                                       asProbe = Shown(oProbe).ToArray()
                                                                                       oProbe.Close()
                                                                                   End Sub)
                                         DoubleClick(oForm, "Vote")
                                         oForm.Close()
                                     End Sub)
        ' Shift+click on the strategy's vote line, on 2024-01-05, where MV2C goes short.
        oStrategy.ClickVote(1, 1, "Probed", "", oDP, Nothing, oSignals, tSettings, oSymbol, DAILY, 1, 4, sStrategy)
        Assert.Null(mexDialog)
        ' The flowchart marks each block's signal on that bar: both go short.
        Assert.Equal({"Systems:enuSignalsShort", "Vote:enuSignalsShort"}, asSignals)
        ' The vote block's probe: the one short vote on that bar, MV2C's, listed in its grid.
        Assert.Contains("lblNumShorts=# of Short Signals: 1", asProbe)
        Assert.Contains("lblNumLongs=# of Long Signals: 0", asProbe)
        Assert.Contains("tdbVotedSignals:Systems|MV2C-D||-1|2024-01-05", asProbe)
    End Sub

    <Fact>
    Public Sub OrdersBlockSettingsListTheEnginesStops()
        Dim oStrategy As CStrategyMain = LoadStrategy(MakeStrategy("Stops"))
        Dim asShown() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown("frmBlockStops", Sub(oDialog)
                                                                        asShown = Shown(oDialog).ToArray()
                                                                        Find(Of Button)(oDialog, "cmdCancel").PerformClick()
                                                                    End Sub)
                                         DoubleClick(oForm, "Orders")
                                         Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                     End Sub)
        oStrategy.EditSettingsEx("Test", oStrategy.StrategyPath, Nothing, Nothing)
        Assert.Null(mexDialog)
        ' The engine's stops (from Dlls\OSStops.dll), a new block's two enabled; the first stop's parameters below them.
        Assert.Contains("tdbStops:True|False|Fixed Loss Stop|1|False|2", asShown)
        Assert.Contains("tdbStops:False|False|Break Even Stop|1|False|2", asShown)
        Assert.Contains("tdbParameters:Threshold|1|50|10|2|False", asShown)
        Assert.Contains("tdbEntryParameters:Minutes After Open|0|90|10|0|False", asShown)
    End Sub

    <Fact>
    Public Sub StrategyManagerSettingsAreSavedInTheProfile()
        Dim sProfile As String = Profile()
        Dim bReversing As Boolean
        mexDialog = Nothing
        WhenShown("frmStrategyManager", Sub(oForm)
                                            bReversing = Find(Of CheckBox)(oForm, "chkExitOnReversingSignals").Checked
                                            ' Rank the strategies by net profit (a new manager ranks by APR); reversing signals no longer exit.
                                            Find(Of RadioButton)(oForm, "optRankNetProfit").PerformClick()
                                            Find(Of CheckBox)(oForm, "chkExitOnReversingSignals").Checked = False
                                            Find(Of Button)(oForm, "cmdOK").PerformClick()
                                        End Sub)
        Assert.True(Manager.EditSettingsEx("Test", "", Nothing, Nothing))
        Assert.Null(mexDialog)
        Assert.True(bReversing)

        Using oIni As New OSUtility.CIni(sProfile, "StrategyManager")
            Assert.False(oIni.LoadData("General", "UseReversing", True))
        End Using
        Using oIni As New OSUtility.CIni(sProfile, "Performance")
            ' Stored as enuSystemRate.enuNetProfit.
            Assert.Equal(3, oIni.LoadData("General", "RateSystemsBy", -1))
        End Using
    End Sub

    ''' <summary>Double-clicks a block of the flowchart, as the user opens its settings or its probe.</summary>
    Private Shared Sub DoubleClick(ByVal oForm As Form, ByVal sBlock As String)
        Dim oBlock As ctlBlock = Find(Of ctlBlock)(Find(Of Panel)(oForm, "pnlFlowChart"), sBlock)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oBlock, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub EditingABlocksSettingsInTheFlowchartSavesThemInTheStrategy()
        Dim sStrategy As String = MakeStrategy("Edited")
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim asBlocks() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown("frmBlockClassicOTVoting", Sub(oDialog)
                                                                                  ' All systems must agree, within 2 bars.
                                                                                  Find(Of RadioButton)(oDialog, "optAll").PerformClick()
                                                                                  Find(Of TextBox)(oDialog, "txtVotingTolerance").Text = "2"
                                                                                  Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                              End Sub)
                                         DoubleClick(oForm, "Vote")
                                         asBlocks = Blocks(oForm)
                                         Find(Of Button)(oForm, "cmdOK").PerformClick()
                                     End Sub)
        Assert.True(oStrategy.EditSettingsEx("Test", sStrategy, Nothing, Nothing))
        Assert.Null(mexDialog)
        Assert.Equal({"Orders:Market on Close" & vbCrLf & "Market Reversal", "Systems:0 Systems" & vbCrLf, "Vote:All" & vbCrLf & "Ignore Conflict"}, asBlocks)

        ' The strategy file holds the new settings: the vote block loaded from it votes All, within 2 bars.
        Dim oVote As CStrategyBlockBase = LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = "Vote")
        Assert.Equal("All" & vbCrLf & "Ignore Conflict", oVote.Description)
        Using oIni As New OSUtility.CIni(sStrategy, "Vote")
            Assert.Equal(2, oIni.LoadData("General", "VotingTolerance", 0))
        End Using
    End Sub

End Class
