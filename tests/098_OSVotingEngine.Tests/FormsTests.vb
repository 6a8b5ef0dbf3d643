''' <summary>
''' The strategy maker's dialogs, opened from where the engine opens them (a strategy's EditSettingsEx, a block's
''' EditSettingsEx and ClickVote, the strategy manager's EditSettingsEx) on a profile and a strategy file made here.
''' Each dialog is worked while it is shown modally: the test's action runs once the dialog is up, then closes it.
''' </summary>
Public Class FormsTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    ''' <summary>
    ''' Runs oAction on the first shown form of class sClass once the message loop of a modal dialog goes idle. A window
    ''' still open after nTimeout milliseconds (a minute where none is given; a message nobody answers) is closed, and the
    ''' test fails with what it said.
    ''' </summary>
    Friend Shared Sub WhenShown(ByVal sClass As String, ByVal oAction As Action(Of Form))
        WhenShown(sClass, 60000, oAction)
    End Sub

    Friend Shared Sub WhenShown(ByVal sClass As String, ByVal nTimeout As Integer, ByVal oAction As Action(Of Form))
        If sClass = "MessageBoxForm" Then HostStopsAnswering()
        Dim oHandler As EventHandler = Nothing
        Dim oTimer As New Timer With {.Interval = nTimeout}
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
                                        If mexDialog Is Nothing Then mexDialog = New TimeoutException(oOpen.GetType().Name & " left open: " & oOpen.Text & ": " & Convert.ToString(oOpen.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetValue(oOpen)) & " " & String.Join(" ", oOpen.Controls.Cast(Of Control)().Select(Function(c) c.Text)))
                                        oOpen.Close()
                                    Next
                                End Sub
        AddHandler Application.Idle, oHandler
        oTimer.Start()
    End Sub

    ''' <summary>
    ''' The test answers the message box itself. A strategy run earlier on this thread left the host answering message
    ''' boxes (a timer of the thread, see stubs/Host CHostMessageBoxes), which would race the test for the box; the next
    ''' run starts it again.
    ''' </summary>
    Private Shared Sub HostStopsAnswering()
        Dim oField As Reflection.FieldInfo = GetType(Host.CBarsDP).Assembly.GetType("Host.CHostMessageBoxes").GetField("moTimer", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim oTimer As Timer = CType(oField.GetValue(Nothing), Timer)
        If oTimer Is Nothing Then Return
        oTimer.Dispose()
        oField.SetValue(Nothing, Nothing)
    End Sub

    Friend Shared mexDialog As Exception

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

    ''' <summary>
    ''' A strategy file holding Systems -> Vote -> Orders (or Systems -> Vote; sBlock named sID between Vote and Orders, or
    ''' with bOnSystems between Systems and Vote), saved as the engine saves a strategy.
    ''' </summary>
    Private Shared Function MakeStrategy(ByVal sName As String, Optional ByVal bOrders As Boolean = True, Optional ByVal sBlock As String = Nothing, Optional ByVal sID As String = Nothing, Optional ByVal bOnSystems As Boolean = False) As String
        Dim sProfile As String = Profile()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "User", sName & ".ots")
        File.Delete(sStrategy)
        Call New OSUtility.CIni(sStrategy, "INI").Dispose()
        Dim oVote As New CVotingTree(VotingTests.CreateBlock("CBlockClassicOTVoting"), "Vote", 1)
        oVote.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)
        If bOnSystems Then
            Dim oBlock As New CVotingTree(VotingTests.CreateBlock(sBlock), sID, 1)
            oBlock.maoTree(0) = oVote.maoTree(0)
            oVote.maoTree(0) = oBlock
        End If
        Dim oTree As CVotingTree = oVote
        If sBlock IsNot Nothing AndAlso Not bOnSystems Then
            oTree = New CVotingTree(VotingTests.CreateBlock(sBlock), sID, 1)
            oTree.maoTree(0) = oVote
        End If
        If bOrders Then
            Dim oOrders As New CVotingTree(VotingTests.CreateBlock("CBlockStops"), "Orders", 1)
            oOrders.maoTree(0) = oTree
            oTree = oOrders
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

    ''' <summary>Presses and releases the left button on oControl at (nX, nY), as the user drags a palette block and drops it, or clicks.</summary>
    Private Shared Sub Drop(ByVal oControl As Control, Optional ByVal nX As Integer = 5, Optional ByVal nY As Integer = 5)
        Dim oArgs As New MouseEventArgs(MouseButtons.Left, 1, nX, nY, 0)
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
        EnableMV2C(sStrategy)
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

    ''' <summary>Types sValue into the cell of column sColumn on the first row whose cell in column sKey shows sKeyText, as the user edits a grid.</summary>
    Friend Shared Sub EditCell(ByVal oGrid As DataGridView, ByVal sKey As String, ByVal sKeyText As String, ByVal sColumn As String, ByVal oValue As Object)
        Dim oRow As DataGridViewRow = oGrid.Rows.Cast(Of DataGridViewRow)().First(Function(r) Convert.ToString(r.Cells(sKey).FormattedValue) = sKeyText)
        oGrid.CurrentCell = oRow.Cells(sColumn)
        Assert.True(oGrid.BeginEdit(True), sColumn & " is locked")
        If TypeOf oGrid.CurrentCell Is DataGridViewCheckBoxCell Then
            CType(oGrid.CurrentCell, DataGridViewCheckBoxCell).EditingCellFormattedValue = oValue
        Else
            oGrid.EditingControl.Text = Convert.ToString(oValue)
        End If
        oGrid.NotifyCurrentCellDirty(True)
        oGrid.EndEdit()
    End Sub

    ''' <summary>Presses and releases the left button on the cell of column sColumn in row nRow of a shown grid, as the user clicks a row.</summary>
    Friend Shared Sub ClickCell(ByVal oGrid As DataGridView, ByVal nRow As Integer, ByVal sColumn As String)
        Dim oCell As Rectangle = oGrid.GetCellDisplayRectangle(oGrid.Columns(sColumn).Index, nRow, False)
        Drop(oGrid, oCell.Left + oCell.Width \ 2, oCell.Top + oCell.Height \ 2)
    End Sub

    <Fact>
    Public Sub OrdersBlockSettingsListTheEnginesStops()
        Dim sStrategy As String = MakeStrategy("Stops")
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim asShown() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown("frmBlockStops", Sub(oDialog)
                                                                        asShown = Shown(oDialog).ToArray()
                                                                        ' Exit on the close (a new block exits on reversing signals, where the stops are locked),
                                                                        ' enable the break even stop, enter on the next open.
                                                                        Find(Of RadioButton)(oDialog, "optExitMarketOnClose").PerformClick()
                                                                        EditCell(Find(Of DataGridView)(oDialog, "tdbStops"), "Stop", "Break Even Stop", "Enabled", True)
                                                                        Find(Of RadioButton)(oDialog, "optEntryMarketOnOpen").PerformClick()
                                                                        Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                    End Sub)
                                         DoubleClick(oForm, "Orders")
                                         Find(Of Button)(oForm, "cmdOK").PerformClick()
                                     End Sub)
        Assert.True(oStrategy.EditSettingsEx("Test", sStrategy, Nothing, Nothing))
        Assert.Null(mexDialog)
        ' The engine's stops (from Dlls\OSStops.dll), two enabled; the first stop's parameters below them.
        Assert.Contains("tdbStops:True|False|Fixed Loss Stop|1|False|2", asShown)
        Assert.Contains("tdbStops:False|False|Break Even Stop|1|False|2", asShown)
        Assert.Contains("tdbParameters:Threshold|1|50|10|2|False", asShown)
        Assert.Contains("tdbEntryParameters:Minutes After Open|0|90|10|0|False", asShown)

        ' Saved in the strategy file: the break even stop enabled beside the two a new block enables, entries on the open, exits on the close.
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim oStops As DataTable = oConn.GetDataTable("SELECT [Stop], [Enabled] FROM [Orders_Stops] ORDER BY [Stop]", "Stops")
            Assert.Equal({"Break Even Stop", "Eights Stop", "Fixed Loss Stop"}, oStops.Rows.Cast(Of DataRow)().Where(Function(r) CBool(r(1))).Select(Function(r) CStr(r(0))).ToArray())
        End Using
        Using oIni As New OSUtility.CIni(sStrategy, "Orders")
            ' Stored as enumEntryExecution.enuMarketOnOpen.
            Assert.Equal(2, oIni.LoadData("Execution", "EntryExecution", -1))
            Assert.Equal(CInt(CBlockStops.enumExitExecution.enuMarketOnClose), oIni.LoadData("Execution", "ExitExecution", -1))
        End Using
    End Sub

    <Fact>
    Public Sub FilterSettingsAddAFilterAndItsParameterToTheStrategy()
        Dim sStrategy As String = MakeStrategy("Filtered", True, "CBlockFilter", "Filter")
        Dim asNew() As String = Nothing
        Dim bAdvanced As Boolean = True
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown("frmBlockFilter", Sub(oDialog)
                                                                         asNew = Shown(oDialog).ToArray()
                                                                         ' A new filter, with a parameter added through its dialog.
                                                                         Find(Of Button)(oDialog, "cmdAdd").PerformClick()
                                                                         WhenShown("frmFilterParameters", Sub(oParameter)
                                                                                                              Find(Of TextBox)(oParameter, "txtName").Text = "Shift"
                                                                                                              Find(Of TextBox)(oParameter, "txtMinValue").Text = "1"
                                                                                                              Find(Of TextBox)(oParameter, "txtMaxValue").Text = "5"
                                                                                                              Find(Of TextBox)(oParameter, "txtIncrement").Text = "1"
                                                                                                              Find(Of TextBox)(oParameter, "txtDefault").Text = "2"
                                                                                                              Find(Of Button)(oParameter, "cmdOK").PerformClick()
                                                                                                          End Sub)
                                                                         Find(Of Button)(oDialog, "cmdAddParam").PerformClick()
                                                                         ' The symbol and timeframe dialog needs the advanced strategies licence.
                                                                         bAdvanced = Find(Of Button)(oDialog, "cmdAdvanced").Enabled
                                                                         ' 60% of the filters must fire.
                                                                         Find(Of RadioButton)(oDialog, "optPercent").PerformClick()
                                                                         Find(Of TextBox)(oDialog, "txtFilterPct").Text = "60"
                                                                         Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                     End Sub)
                                         DoubleClick(oForm, "Filter")
                                         Find(Of Button)(oForm, "cmdOK").PerformClick()
                                     End Sub)
        Dim bOK As Boolean = LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
        Assert.Null(mexDialog)
        Assert.True(bOK)
        ' A new block has no filters; the symbol and timeframe dialog stops at the advanced strategies licence.
        Assert.DoesNotContain(asNew, Function(x) x.StartsWith("tdbFilters:"))
        Assert.False(bAdvanced)

        ' The strategy file holds the filter, enabled, and its parameter; the consensus is 60%.
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim oRows = oConn.GetDataTable("SELECT * FROM [Filter_Filters06]", "Filters").Rows.Cast(Of DataRow)()
            Assert.Equal({"Filter0|True|False"}, oRows.Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
            oRows = oConn.GetDataTable("SELECT * FROM [Filter_Parameters06]", "Parameters").Rows.Cast(Of DataRow)()
            Assert.Equal({"Filter0|Shift|True|1|5|1|2"}, oRows.Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
        End Using
        Using oIni As New OSUtility.CIni(sStrategy, "Filter")
            ' Stored as enuFilterMethod.enuPercent.
            Assert.Equal(1, oIni.LoadData("General", "FilterMethod", -1))
            Assert.Equal(0.6F, oIni.LoadData("General", "FilterPct", 0.0F))
        End Using

        ' Opened again, the dialog lists them.
        Dim asShown() As String = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown("frmBlockFilter", Sub(oDialog)
                                                                         asShown = Shown(oDialog).ToArray()
                                                                         Find(Of Button)(oDialog, "cmdCancel").PerformClick()
                                                                     End Sub)
                                         DoubleClick(oForm, "Filter")
                                         Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                     End Sub)
        LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
        Assert.Null(mexDialog)
        Assert.Contains("tdbFilters:True|False|Filter0|", asShown)
        Assert.Contains("tdbParameters:Shift|1|5|1|2|True", asShown)
    End Sub

    ''' <summary>Turns the systems block's MV2C on, the close against its 3-bar EMA.</summary>
    Private Shared Sub EnableMV2C(ByVal sStrategy As String)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Systems_Systems] SET [Enabled] = True WHERE [Name] = 'MV2C'"))
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 1 WHERE [Name] = 'MV2C' AND [Parameter] = 0")
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 3 WHERE [Name] = 'MV2C' AND [Parameter] = 1")
        End Using
    End Sub

    ''' <summary>
    ''' Runs the strategy on the bars as the host does, Shift+clicks its vote line on bar nRec and double-clicks block sBlock
    ''' of the flowchart probe; returns what sProbe shows, after oAction ran on it.
    ''' </summary>
    Private Shared Function Probe(ByVal sStrategy As String, ByVal nRec As Integer, ByVal sBlock As String, ByVal sProbe As String, Optional ByVal oAction As Action(Of Form) = Nothing) As String()
        ' The host has the script IDE up; the strategy manager compiles a strategy's scripts (a filter's conditions) as it loads it.
        OSVBA.CIDE.GetInstance()
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        If OSVBA.CIDE.GetInstance().MustCompileProject(oStrategy.UniqueID, enuVBACompileProject.enuCompileStrategies, True, Date.MinValue, New List(Of String)) Then Assert.True(oStrategy.CompileStrategy(oStrategy.UniqueID, True, False))
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        oDP.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        Dim tSettings As TypeAnalyzeSettings
        ' The back test the systems are rated on runs over all the bars (as the host stand-in runs a strategy).
        tSettings.dBTFixedStartDate = oDP.Date(0)
        tSettings.dBTFixedEndDate = oDP.Date(oDP.NumRec - 1)
        tSettings.dBTEndDate = tSettings.dBTFixedEndDate
        tSettings.dStatsDate = tSettings.dBTFixedEndDate
        tSettings.bFloatingForwadTest = True
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oSymbol As New Host.CHostSymbol(oDP)
        oStrategy.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
        Dim asProbe() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         WhenShown(sProbe, Sub(oProbe)
                                                               asProbe = Shown(oProbe).ToArray()
                                                               If oAction IsNot Nothing Then oAction(oProbe)
                                                               oProbe.Close()
                                                           End Sub)
                                         DoubleClick(oForm, sBlock)
                                         oForm.Close()
                                     End Sub)
        oStrategy.ClickVote(1, 1, Path.GetFileNameWithoutExtension(sStrategy), "", oDP, Nothing, oSignals, tSettings, oSymbol, DAILY, 1, nRec, sStrategy)
        Assert.Null(mexDialog)
        Return asProbe
    End Function

    <Fact>
    Public Sub FilterProbeListsTheFiltersOfTheRun()
        Dim sStrategy As String = MakeStrategy("FilterProbed", True, "CBlockFilter", "Filter")
        EnableMV2C(sStrategy)
        ' A filter whose conditions ask for a rising close (long) and a falling one (short).
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            Dim oFilters As DataTable = oConn.GetDataTable("SELECT * FROM [Filter_Filters06]", "Filter_Filters06")
            oFilters.Rows.Add("Trend", True, False)
            oConn.Update(oFilters, "SELECT * FROM [Filter_Filters06]")
            Dim oConditions As DataTable = oConn.GetDataTable("SELECT * FROM [Filter_Conditions06]", "Filter_Conditions06")
            oConditions.Rows.Add("Trend", True, "C > C[1]")
            oConditions.Rows.Add("Trend", False, "C < C[1]")
            oConn.Update(oConditions, "SELECT * FROM [Filter_Conditions06]")
        End Using
        ' On 2024-01-05, where MV2C goes short.
        Dim asProbe() As String = Probe(sStrategy, 4, "Filter", "frmBlockFilterProbe")
        ' The close falls from 13 to 12 that day: the filter fires short (-1), not long.
        Assert.Contains("tdbFilters:Trend|-1", asProbe)
        Assert.Contains("lblNumFilters=# of Filters: 1", asProbe)
        Assert.Contains("lblNumLongs=# of Long Filters: 0", asProbe)
        Assert.Contains("lblNumShorts=# of Short Filters: 1", asProbe)
        Assert.Contains("lblFilterConsensus=Any of the filters must fire long/short.", asProbe)
    End Sub

    ''' <summary>The text of a message box the code shows (Mono's message box draws it itself).</summary>
    Private Shared Function MessageText(ByVal oBox As Form) As String
        Return CStr(oBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oBox))
    End Function

    <Fact>
    Public Sub ARM2BlockSettingsStopAtTheARM2Licence()
        Dim asSaid As New List(Of String)
        For Each sClass As String In {"CBlockClassicARM2R3Voting", "CBlockARM2R3", "CBlockClassicARM2R2Voting", "CBlockARM2R2"}
            Dim sStrategy As String = MakeStrategy("ARM2" & sClass, True, sClass, "ARM2")
            mexDialog = Nothing
            WhenShown("frmStrategyMain", Sub(oForm)
                                             WhenShown("MessageBoxForm", Sub(oBox)
                                                                             ' No settings window is open behind the message.
                                                                             asSaid.Add(sClass & ": " & MessageText(oBox) & " " & String.Join(",", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name)))
                                                                             oBox.Close()
                                                                         End Sub)
                                             DoubleClick(oForm, "ARM2")
                                             Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                         End Sub)
            LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
            Assert.Null(mexDialog)
        Next
        ' Nothing authorizes ARM2 here: each block's settings stop at the licence message, before their window opens.
        Assert.Equal({"CBlockClassicARM2R3Voting", "CBlockARM2R3", "CBlockClassicARM2R2Voting", "CBlockARM2R2"}.Select(Function(x) x & ": You're not authorized to use ARM2. frmStrategyMain,MessageBoxForm"), asSaid)
    End Sub

    <Fact>
    Public Sub ARM2ProbesShowTheVoteTheLicenceStopped()
        For Each sClass As String In {"CBlockClassicARM2R3Voting", "CBlockClassicARM2R2Voting"}
            Dim sStrategy As String = MakeStrategy("ARM2Probed" & sClass, True, sClass, "ARM2")
            EnableMV2C(sStrategy)
            Dim sNet As String = If(sClass.Contains("R3"), "R3", "R2")
            ' On 2024-01-05 the vote below it goes short (see VoteProbeOpensABlocksProbeOnTheRunsSignals), but without the ARM2
            ' licence the block's run stopped at the check: its probe has no sources, no votes and no ARM2 signal.
            Dim asProbe() As String = Probe(sStrategy, 4, "ARM2", "frmBlockClassicARM2" & sNet & "Probe")
            Assert.Contains("LblNumSources=# of Sources: 0", asProbe)
            Assert.Contains("lblNumSignals=# of Signals: 0", asProbe)
            Assert.Contains("lblArm2" & sNet & "=No signal.", asProbe)
        Next
    End Sub

    <Fact>
    Public Sub PerformanceProbeListsTheRunsSystemStatistics()
        Dim sStrategy As String = MakeStrategy("Ranked", True, "CBlockSystemRanking", "Performance", True)
        EnableMV2C(sStrategy)
        Dim asDrawn As New List(Of String)
        Dim asProbe() As String = Probe(sStrategy, 4, "Performance", "frmBlockSystemRankingProbe",
                                        Sub(oProbe)
                                            ' The grid paints, the probe drawing its icon cells itself.
                                            Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid = Find(Of C1.Win.C1TrueDBGrid.C1TrueDBGrid)(oProbe, "tdbSystems")
                                            AddHandler oGrid.OwnerDrawCell, Sub(sender, e) If e.Handled Then asDrawn.Add(e.Column.Name & "=" & e.Text)
                                            Using oBitmap As New Bitmap(oGrid.Width, oGrid.Height)
                                                oGrid.DrawToBitmap(oBitmap, New Rectangle(0, 0, oGrid.Width, oGrid.Height))
                                            End Using
                                        End Sub)
        ' MV2C on 2024-01-05: a long pass, short that day, ranked first; the back test over all the bars (short 12 -> 10,
        ' long 10 -> 11): hit rate 100%, 2 signals, net 26.67% (16.67 + 10), 13.34% a trade.
        Assert.Contains("tdbSystems:MV2C-D|-1|-1|00001|100|1392.17|2|26.67|13.34", asProbe)
        Assert.Contains("lblMinHitRate=Minimum Hit Rate: 70", asProbe)
        Assert.Contains("lblMinNumSignals=Minimum Number of Signals: 2", asProbe)
        ' Drawn by the probe: the pass check, the short arrow, and the two thresholds set (hit rate, signals) with their marks.
        Assert.Equal({"Pass=-1", "Signal=-1", "Hit Rate=100", "# Of Signals=2"}, asDrawn)
    End Sub

    <Fact>
    Public Sub GASignalsProbeAndItsScatterPlotStopAtTheARM3Licence()
        Dim sStrategy As String = MakeStrategy("GAProbed", True, "CBlockGASignals", "GA")
        EnableMV2C(sStrategy)
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        oDP.ProfitData = New OSUtility.CProfitData() With {.PriceFactor = 1}
        Dim tSettings As TypeAnalyzeSettings
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oSymbol As New Host.CHostSymbol(oDP)
        oStrategy.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
        Dim asOpen() As String = Nothing
        mexDialog = Nothing
        WhenShown("frmStrategyMain", Sub(oForm)
                                         DoubleClick(oForm, "GA")
                                         asOpen = Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name).ToArray()
                                         oForm.Close()
                                     End Sub)
        oStrategy.ClickVote(1, 1, "GAProbed", "", oDP, Nothing, oSignals, tSettings, oSymbol, DAILY, 1, 4, sStrategy)
        Assert.Null(mexDialog)
        ' The block's probe (whose Scatter Plot button shows a rule's samples on a chart) scores the bars around the click;
        ' without the ARM3 licence scoring stops at the check, no bar has results and no probe opens.
        Assert.Equal({"frmStrategyMain"}, asOpen)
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

    <Fact>
    Public Sub TheSymbolOfTheTopBlockIsNamedWhole()
        ' The filter on top of the vote analyses $SPX: the strategy names that symbol for the profile's check.
        Dim sStrategy As String = MakeStrategy("TopSymbol", False, "CBlockFilter", "Filter")
        Using oIni As New OSUtility.CIni(sStrategy, "Filter")
            oIni.SaveData("General", "Symbol", "$SPX")
        End Using
        Assert.Equal({"$SPX"}, LoadStrategy(sStrategy).GetBlockSymbols())
    End Sub

    <Fact>
    Public Sub AProfileWithoutStrategiesListsNone()
        ' The user's Strategies folder holds no strategy file: the list the host asks for is empty.
        Profile()
        Dim atInfo() As TypeStrategyRecord = Nothing
        Assert.Equal(0, Manager.GetStrategiesInfo(atInfo, False))
        Assert.Empty(atInfo)
    End Sub

End Class
