''' <summary>
''' The strategy manager's voting advisor and the Orders block's dialogs, opened from where the engine opens them on a run
''' of a strategy made here (Systems -> Vote -> Orders, MV2C on): a click on the vote line (the advisor; with a block, the
''' block's assistant; with Shift, its probe), a double-click in the flowchart editor (the settings of the Orders block's
''' exits, of the Systems block's optimisation metrics, of the NSP blocks); and a signal with stops put on a chart.
''' </summary>
Public Class AdvisorFormsTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    Private Shared mexDialog As Exception
    Private Shared Manager As CStrategyManager

    Private Shared ReadOnly Property ResultsPath As String
        Get
            Return Path.Combine(HostEngine.Root, "User", "Results", "Advisor.otr")
        End Get
    End Property

    ''' <summary>The profile the host has open, with its strategy manager (kept as goVote), made once.</summary>
    Private Shared Function Profile() As String
        HostEngine.Bars()
        Dim sProfile As String = Path.Combine(HostEngine.Root, "User", "Advisor.otp")
        If Manager Is Nothing Then
            OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
            OSUtility.modUtilityMain.goProfile = New OSUtility.CProfile()
            OSUtility.modUtilityMain.goEasySetupManager = New Host.CHostSetups()
            OSUtility.modUtilityMain.goChartTemplateManager = New Host.CHostChartTemplates()
            File.Delete(sProfile)
            OSUtility.modUtilityMain.goGlobals.gdbProfile = New DAO.DBEngine().CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(sProfile, "INI")
            Dim oUtility As New OSUtility.CUtility()
            oUtility.SetDBEngine(New DAO.DBEngine())
            oUtility.InitializeResults("Advisor")
            Manager = New CStrategyManager With {.UniqueID = "StrategyManager", .ProfilePath = sProfile}
            Manager.AddPeriod(New OSUtility.CPeriod(DAILY, 1, DAILY, 1, String.Empty))
            Manager.LoadSettings(sProfile, sProfile, ResultsPath, "")
            OSUtility.modUtilityMain.goVote = Manager
        End If
        Return sProfile
    End Function

    ''' <summary>A strategy file holding Systems -> Vote -> Orders (block sClass, ID sID, between Vote and Orders) with MV2C on (the close against its 3-bar EMA), saved as the engine saves a strategy.</summary>
    Private Shared Function MakeStrategy(ByVal sName As String, Optional ByVal sClass As String = Nothing, Optional ByVal sID As String = Nothing) As String
        Dim sProfile As String = Profile()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "User", sName & ".ots")
        File.Delete(sStrategy)
        Call New OSUtility.CIni(sStrategy, "INI").Dispose()
        Dim oVote As New CVotingTree(VotingTests.CreateBlock("CBlockClassicOTVoting"), "Vote", 1)
        oVote.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)
        If sClass IsNot Nothing Then
            Dim oBlock As New CVotingTree(VotingTests.CreateBlock(sClass), sID, 1)
            oBlock.maoTree(0) = oVote
            oVote = oBlock
        End If
        Dim oTree As New CVotingTree(VotingTests.CreateBlock("CBlockStops"), "Orders", 1)
        oTree.maoTree(0) = oVote
        oTree.Save(sStrategy, "_VotingTree")
        For Each oBlock As CStrategyBlockBase In oTree.GetStrategies().Values
            oBlock.LoadSettings(sStrategy, sProfile, "", "")
            oBlock.SaveSettings(sStrategy, False)
        Next
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal(1, oConn.ExecuteNonQuery("UPDATE [Systems_Systems] SET [Enabled] = True WHERE [Name] = 'MV2C'"))
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 1 WHERE [Name] = 'MV2C' AND [Parameter] = 0")
            oConn.ExecuteNonQuery("UPDATE [Systems_Parameters] SET [DefaultValue] = 3 WHERE [Name] = 'MV2C' AND [Parameter] = 1")
        End Using
        Return sStrategy
    End Function

    ''' <summary>The Orders block of the strategy exits on the close, through its stops (a new block exits on reversing signals).</summary>
    Private Shared Function ExitOnClose(ByVal sStrategy As String) As String
        Using oIni As New OSUtility.CIni(sStrategy, "Orders")
            oIni.SaveData("Execution", "ExitExecution", CInt(CBlockStops.enumExitExecution.enuMarketOnClose))
        End Using
        Return sStrategy
    End Function

    Private Shared Function LoadStrategy(ByVal sStrategy As String) As CStrategyMain
        Dim oStrategy As New CStrategyMain With {.UniqueID = Path.GetFileNameWithoutExtension(sStrategy)}
        oStrategy.LoadSettings(sStrategy, Profile(), ResultsPath, "")
        oStrategy.SetTimeFrames(1, {DAILY}, New Short() {1})
        Return oStrategy
    End Function

    ''' <summary>A strategy's run on the test bars, as the host runs it: what a click on its vote line is handed.</summary>
    Private Class Run
        Friend Strategy As CStrategyMain
        Friend DP As Host.CBarsDP
        Friend Signals As CVotingSignalsBase
        Friend Settings As TypeAnalyzeSettings
        Friend Symbol As Host.CHostSymbol
        Friend Path As String

        Friend Sub New(ByVal sStrategy As String)
            Path = sStrategy
            Strategy = LoadStrategy(sStrategy)
            DP = HostEngine.Bars()
            DP.ProfitData = New OSUtility.CProfitData()
            Symbol = New Host.CHostSymbol(DP)
            Strategy.Analyze(DP, DAILY, 1, 0, DP.NumRec, False, Settings, Symbol, Nothing, Signals, Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Clicks the vote line on bar nRec: with no block, through the strategy manager, as the host does; with a block, through
        ''' its strategy, as the manager hands the click on. Returns what sForm shows, after oAction ran on it.
        ''' </summary>
        Friend Function Click(ByVal nShift As Short, ByVal sBlock As String, ByVal nRec As Integer, ByVal sForm As String, Optional ByVal oAction As Action(Of Form) = Nothing) As String()
            Dim asShown() As String = Nothing
            mexDialog = Nothing
            FormsTests.WhenShown(sForm, Sub(oForm)
                                            asShown = Shown(oForm).ToArray()
                                            If oAction IsNot Nothing Then oAction(oForm)
                                            If oForm.Visible Then oForm.Close()
                                        End Sub)
            If sBlock = "" Then
                Manager.ClickVote(1, nShift, "", "", DP, Nothing, Signals, Settings, Symbol, DAILY, 1, nRec, Path)
            Else
                Strategy.ClickVote(1, nShift, Strategy.UniqueID, sBlock, DP, Nothing, Signals, Settings, Symbol, DAILY, 1, nRec, Path)
            End If
            Assert.Null(mexDialog)
            Return asShown
        End Function
    End Class

    ''' <summary>The texts a window shows: its visible labels and text boxes (name=text), then the rows of its grids (cells joined by "|").</summary>
    Private Shared Iterator Function Shown(ByVal oParent As Control) As IEnumerable(Of String)
        For Each oControl As Control In oParent.Controls
            If (TypeOf oControl Is Label OrElse TypeOf oControl Is TextBox) AndAlso oControl.Visible AndAlso oControl.Text <> "" Then Yield oControl.Name & "=" & oControl.Text
            If TypeOf oControl Is DataGridView Then
                For Each oRow As DataGridViewRow In CType(oControl, DataGridView).Rows
                    If oRow.Visible Then Yield oControl.Name & ":" & String.Join("|", oRow.Cells.Cast(Of DataGridViewCell)().Select(Function(c) Convert.ToString(c.FormattedValue)))
                Next
            End If
            For Each sText As String In Shown(oControl)
                Yield sText
            Next
        Next
    End Function

    ''' <summary>The probe's pictures that show an icon, as "name=icon" (Long, Short, X or Stop).</summary>
    Private Shared Function Pictures(ByVal oProbe As Form) As String()
        Dim colIcons As New Dictionary(Of Object, String)
        For Each sIcon As String In {"Long", "Short", "X", "Stop"}
            colIcons(oProbe.GetType().GetField("mo" & sIcon & "Image", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oProbe)) = sIcon
        Next
        Return oProbe.Controls.Find("*", True).Concat(AllControls(oProbe)).OfType(Of PictureBox)().Where(Function(p) p.Image IsNot Nothing).Select(Function(p) p.Name & "=" & colIcons(p.Image)).Distinct().OrderBy(Function(x) x).ToArray()
    End Function

    Private Shared Iterator Function AllControls(ByVal oParent As Control) As IEnumerable(Of Control)
        For Each oControl As Control In oParent.Controls
            Yield oControl
            For Each oChild As Control In AllControls(oControl)
                Yield oChild
            Next
        Next
    End Function

    <Fact>
    Public Sub AdvisorShowsTheOrdersOfTheClickedBar()
        Dim oRun As New Run(MakeStrategy("Advised"))
        ' A click on the vote line on 2024-01-11, where MV2C turns long: the new long and the short it closes.
        Dim sCaption As String = Nothing
        Dim asShown() As String = oRun.Click(0, "", 8, "frmVotingAdvisor", Sub(f) sCaption = f.Text)
        Assert.Equal("Advisor for Thu Jan 11, 2024", sCaption)
        Assert.Contains("lblAdvisor=LONG SIGNAL: " & vbCrLf & "Strategy:" & vbCrLf & "Signaled Entry Date:" & vbCrLf & "Entry Date:" & vbCrLf & "Entry Price:" & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                        "SHORT SIGNAL: " & vbCrLf & "Strategy:" & vbCrLf & "Signal Date:" & vbCrLf & "Entry Date:" & vbCrLf & "Entry Price:" & vbCrLf, asShown)
        ' The long signalled on the 11th enters at 10, dated the next bar; the short entered at 12 on the 8th.
        Assert.Contains("lblAdvisorValues=bars" & vbCrLf & "Orders" & vbCrLf & "Thu Jan 11, 2024" & vbCrLf & "Fri Jan 12, 2024" & vbCrLf & "10" & vbCrLf & vbCrLf & vbCrLf & vbCrLf &
                        "bars" & vbCrLf & "Orders" & vbCrLf & "Fri Jan 5, 2024" & vbCrLf & "Mon Jan 8, 2024" & vbCrLf & "12" & vbCrLf, asShown)
        ' The advisor's rating of the long, and the closed short's order plan: shorted at 12, covered at 10 on the reversing signal, net 2;
        ' then the long's active stop, the next pivot point exit, which has no level yet.
        Assert.Contains("lblLong=20", asShown)
        Dim sPlan As String = String.Join("|", asShown.SkipWhile(Function(x) Not x.StartsWith("lblAdvisorValues=")).Skip(1))
        Assert.Equal("=1|=Market Close|=bars|=01/08/2024|=Short 100%|=12|=12|=2|=Reversing Signal|=bars|=01/11/2024|=Cover 100%|=10|=2|=Next Pivot Point exit|=N/A", sPlan)

        ' On the 5th, where MV2C goes short: the bearish rating is shown.
        asShown = oRun.Click(0, "", 4, "frmVotingAdvisor")
        Assert.Contains("lblShort=20", asShown)
        Assert.DoesNotContain(asShown, Function(x) x.StartsWith("lblLong="))
    End Sub

    <Fact>
    Public Sub OrdersProbeShowsTheTradesOfTheClickedBar()
        Dim oRun As New Run(ExitOnClose(MakeStrategy("OrdersProbed")))
        Dim asPictures() As String = Nothing
        Dim asShown() As String = oRun.Click(1, "Orders", 8, "frmBlockStopsProbe", Sub(f) asPictures = Pictures(f))
        ' On 2024-01-11 MV2C turns long: the long signal enters, and the short in progress since the 8th exits on this bar.
        Assert.Equal({"picCurrentSig=Long", "picEntryResult=Long", "picExitCurrentTrade=Short", "picExitResult=Stop", "picReEntryLoss=Long", "picReEntryNumber=Long", "picReEntryOrigSig=Long"}, asPictures)
        Assert.Contains("lblEnterTrades=Enter both long and short trades.", asShown)
        Assert.Contains("lblEntryExecution=Market on Close (current bar)", asShown)
        Assert.Contains("lblExitExecution=Market on Close (current bar)", asShown)
        Assert.Contains("lblReEntryExecution=Do Not re-enter trades", asShown)
        Assert.Contains("lblReEntryOrigSig=Original trade bars ago (0): 0", asShown)
    End Sub

    <Fact>
    Public Sub OrdersProbeListsTheEnabledStops()
        Dim asShown() As String = New Run(ExitOnClose(MakeStrategy("OrdersProbedStops"))).Click(1, "Orders", 8, "frmBlockStopsProbe")
        ' The grid is filtered on the Enabled column: the two stops a new block enables.
        Assert.Equal({"tdbStops:Eights Stop|True|False|1|False|2|", "tdbStops:Fixed Loss Stop|True|False|1|False|2|"}, asShown.Where(Function(x) x.StartsWith("tdbStops:")))
    End Sub

    <Fact>
    Public Sub OrdersAssistantListsTheStopsParameters()
        Dim oRun As New Run(ExitOnClose(MakeStrategy("OrdersAssisted")))
        Dim sCaption As String = Nothing
        Dim asShown() As String = oRun.Click(0, "Orders", 8, "FrmSystemAssistant", Sub(f) sCaption = f.Text)
        ' The enabled stops of a new block with their default parameters (no optimisation has run).
        Assert.Equal("Assistant for Orders", sCaption)
        Assert.Equal({"txtAssistant=Parameters (Eights Stop):" & vbCrLf & "Band Width                    1" & vbCrLf & "ATR Periods                   14" & vbCrLf & "Max Bars                      0" & vbCrLf & "Adjustment                    0" & vbCrLf & vbCrLf &
                      "Parameters (Fixed Loss Stop):" & vbCrLf & "Stop                          2" & vbCrLf & "ATR Periods                   14" & vbCrLf & "Max Bars                      0" & vbCrLf & vbCrLf, "lblName=Orders"}, asShown)
    End Sub

    ''' <summary>Double-clicks a block of the flowchart, as the user opens its settings or its probe.</summary>
    Private Shared Sub DoubleClick(ByVal oForm As Form, ByVal sBlock As String)
        Dim oBlock As ctlBlock = FormsTests.Find(Of ctlBlock)(FormsTests.Find(Of Panel)(oForm, "pnlFlowChart"), sBlock)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oBlock, {EventArgs.Empty})
    End Sub

    ''' <summary>Opens the settings of block sBlock from the flowchart editor of the strategy (double-click), runs oAction on dialog sDialog and presses OK in the editor.</summary>
    Private Shared Function EditBlock(ByVal sStrategy As String, ByVal sBlock As String, ByVal sDialog As String, ByVal oAction As Action(Of Form)) As Boolean
        mexDialog = Nothing
        FormsTests.WhenShown("frmStrategyMain", Sub(oForm)
                                                    FormsTests.WhenShown(sDialog, Sub(oDialog)
                                                                                      Try
                                                                                          oAction(oDialog)
                                                                                      Catch ex As Exception
                                                                                          mexDialog = ex
                                                                                          oDialog.Close()
                                                                                      End Try
                                                                                  End Sub)
                                                    DoubleClick(oForm, sBlock)
                                                    FormsTests.Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                End Sub)
        Dim bOK As Boolean = LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
        Assert.Null(mexDialog)
        Return bOK
    End Function

    ''' <summary>Presses and releases key nKey on oGrid, as the user moves through its rows.</summary>
    Private Shared Sub PressKey(ByVal oGrid As Control, ByVal nKey As Keys)
        GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oGrid, {New KeyEventArgs(nKey)})
    End Sub

    <Fact>
    Public Sub OrdersExitsControlSavesAStopsUnitsAndParameters()
        Dim sStrategy As String = MakeStrategy("OrdersExits")
        Dim asShown() As String = Nothing
        Dim sUnits As String = Nothing
        Assert.True(EditBlock(sStrategy, "Orders", "frmBlockStops", Sub(oDialog)
                                                                        ' Exit through a stop order; the last stop of the list, the Fixed Loss Stop, selected.
                                                                        FormsTests.Find(Of RadioButton)(oDialog, "optExitStopMarket").PerformClick()
                                                                        PressKey(FormsTests.Find(Of DataGridView)(oDialog, "tdbStops"), Keys.End)
                                                                        asShown = Shown(oDialog).ToArray()
                                                                        ' Its stop 3 points below the entry (not 2 ATRs), the entry's stop level from the close.
                                                                        Dim oUnits As ComboBox = FormsTests.Find(Of ComboBox)(oDialog, "cmbUnits")
                                                                        sUnits = oUnits.Text
                                                                        oUnits.SelectedIndex = 2
                                                                        FormsTests.Find(Of RadioButton)(oDialog, "optEntryClose").PerformClick()
                                                                        FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbParameters"), "Parameter", "Stop", "Default", 3)
                                                                        FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                    End Sub))
        ' The selected stop's description, units and parameters.
        Assert.Contains("lblStopDescription=Exits when price moves against the trade by a fixed distance from the entry price.", asShown)
        Assert.Equal("ATR", sUnits)
        Assert.Equal({"tdbParameters:Stop|1|50|10|2|False", "tdbParameters:ATR Periods|1|100|25|14|False", "tdbParameters:Max Bars|0|1|0.25|0|False"}, asShown.Where(Function(x) x.StartsWith("tdbParameters:")))

        ' Saved in the strategy file: units 3 (points), entry option 1 (close), stop 3; exits through stop orders.
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Assert.Equal("Fixed Loss Stop|True|False|3|False|1", String.Join("|", oConn.GetDataTable("SELECT * FROM [Orders_Stops] WHERE [Stop] = 'Fixed Loss Stop'", "Stops").Rows(0).ItemArray))
            Assert.Equal("Fixed Loss Stop|0|Stop|False|1|50|10|3", String.Join("|", oConn.GetDataTable("SELECT * FROM [Orders_Parameters] WHERE [Stop] = 'Fixed Loss Stop' AND [Parameter] = 0", "Parameters").Rows(0).ItemArray))
        End Using
        Using oIni As New OSUtility.CIni(sStrategy, "Orders")
            Assert.Equal(CInt(CBlockStops.enumExitExecution.enuStopMarket), oIni.LoadData("Execution", "ExitExecution", -1))
        End Using
    End Sub

    ''' <summary>The text of a message box the code shows (Mono's message box draws it itself).</summary>
    Private Shared Function MessageText(ByVal oBox As Form) As String
        Return CStr(oBox.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oBox))
    End Function

    <Fact>
    Public Sub NSPSettingsStopAtTheNSPLicence()
        ' The installed support strategies of NSP-41 and NSP-33 (DataBase under the application folder): a strategy file as the engine saves one.
        Profile()
        Dim sDataBase As String = Path.Combine(OSUtility.modAppUtils.AppPath, "DataBase")
        Dim asSupport() As String = {Path.Combine(sDataBase, "NSP-41.otnsp"), Path.Combine(sDataBase, "_~NSP-33.otnsp")}
        Directory.CreateDirectory(sDataBase)
        Dim asSaid As New List(Of String)
        Try
            For Each sClass As String In {"CBlockNSP41", "CBlockNSP33"}
                For Each bInstalled As Boolean In {False, True}
                    For Each sFile As String In asSupport
                        If bInstalled Then File.Copy(MakeStrategy("Support"), sFile, True) Else File.Delete(sFile)
                    Next
                    Dim sStrategy As String = MakeStrategy("NSP" & sClass, sClass, "NSP")
                    mexDialog = Nothing
                    FormsTests.WhenShown("frmStrategyMain", Sub(oForm)
                                                                FormsTests.WhenShown("MessageBoxForm", Sub(oBox)
                                                                                                           ' No settings window is open behind the message.
                                                                                                           asSaid.Add(sClass & ": " & oBox.Text & ": " & MessageText(oBox) & " " & String.Join(",", Application.OpenForms.Cast(Of Form)().Select(Function(f) f.GetType().Name)))
                                                                                                           oBox.Close()
                                                                                                       End Sub)
                                                                DoubleClick(oForm, "NSP")
                                                                FormsTests.Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                                            End Sub)
                    LoadStrategy(sStrategy).EditSettingsEx("Test", sStrategy, Nothing, Nothing)
                    Assert.Null(mexDialog)
                Next
            Next
        Finally
            For Each sFile As String In asSupport
                File.Delete(sFile)
            Next
        End Try
        ' Without its support file a block says so first; with it, its settings (frmNSPFilter) stop at the licence check.
        Assert.Equal({"CBlockNSP41: Not installed: The NSP-41 support file is missing.  Please run the installation. frmStrategyMain,MessageBoxForm",
                      "CBlockNSP41: Not Authorized: You are not authorized to use NSP-41. frmStrategyMain,MessageBoxForm",
                      "CBlockNSP33: Not installed: The NSP-33 support file is missing.  Please run the installation. frmStrategyMain,MessageBoxForm",
                      "CBlockNSP33: Not Authorized: You are not authorized to use NSP-33. frmStrategyMain,MessageBoxForm"}, asSaid)
    End Sub

    <Fact>
    Public Sub OptimizationMetricsOfTheSystemsBlockAreSavedInTheStrategy()
        Dim sStrategy As String = MakeStrategy("Metrics")
        Dim asBefore As New List(Of String)
        Assert.True(EditBlock(sStrategy, "Systems", "frmBlockSystemTesting", Sub(oDialog)
                                                                                Dim cmbPerformance As ComboBox = FormsTests.Find(Of ComboBox)(oDialog, "cmbPerformance")
                                                                                Dim cmbOptimizeBy As ComboBox = FormsTests.Find(Of ComboBox)(oDialog, "cmbOptimizeBy")
                                                                                Dim chkReversing As CheckBox = FormsTests.Find(Of CheckBox)(oDialog, "chkReversingSignals")
                                                                                asBefore.AddRange({cmbPerformance.Text, FormsTests.Find(Of TextBox)(oDialog, "txtNumBars").Text, CStr(chkReversing.Checked), cmbOptimizeBy.Text})
                                                                                ' Rate the systems' trades by their exit at the next long-term pivot point, by net profit, without reversing signals.
                                                                                cmbPerformance.SelectedIndex = 1
                                                                                FormsTests.Find(Of RadioButton)(oDialog, "optTermLong").PerformClick()
                                                                                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(chkReversing, {EventArgs.Empty})
                                                                                cmbOptimizeBy.SelectedIndex = 2
                                                                                FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                                            End Sub))
        ' A new systems block rates by a 10-bar exit, hit rate, reversing signals exiting.
        Assert.Equal({"N-bars", "10", "True", "Hit Rate"}, asBefore)
        Using oIni As New OSUtility.CIni(sStrategy, "Systems")
            Assert.Equal(CInt(enuCalculationType.enuCalculationTypeNetProfit), oIni.LoadData("General", "OptimizeBy", -1))
            Assert.False(oIni.LoadData("General", "ReversingSignals", True))
            Assert.False(oIni.LoadData("N-Bar stop", "Enabled", True))
            Assert.True(oIni.LoadData("Next Pivot Point exit", "Enabled", False))
            Assert.Equal(CInt(enuTerm.enuTermLong), oIni.LoadData("Next Pivot Point exit", "Term", -1))
        End Using
    End Sub

    ''' <summary>
    ''' A chart for a graph the user places on it (the host's chart picture and graph manager): it keeps the default
    ''' settings of each kind of graph and counts the changes of graphs it is told of; it draws nothing, and any other call
    ''' fails.
    ''' </summary>
    Private Class CChart
        Inherits Runtime.Remoting.Proxies.RealProxy
        Implements Runtime.Remoting.IRemotingTypeInfo

        Friend ReadOnly Defaults As New Dictionary(Of enuGraphType, Object)
        Friend Changes As Integer

        Friend Sub New()
            MyBase.New(GetType(IOTPicture))
        End Sub

        Public Overrides Function Invoke(ByVal oMessage As Runtime.Remoting.Messaging.IMessage) As Runtime.Remoting.Messaging.IMessage
            Dim oCall As Runtime.Remoting.Messaging.IMethodCallMessage = CType(oMessage, Runtime.Remoting.Messaging.IMethodCallMessage)
            Dim aoArgs() As Object = oCall.Args
            Dim oResult As Object = Nothing
            Select Case oCall.MethodName
                Case "GetDefaultSettings"
                    oResult = Defaults.TryGetValue(CType(aoArgs(0), enuGraphType), aoArgs(1))
                Case "SetDefaultSettings"
                    Defaults(CType(aoArgs(0), enuGraphType)) = aoArgs(1)
                    oResult = True
                Case "GraphChange"
                    Changes += 1
                Case "Refresh"
                Case Else
                    Return New Runtime.Remoting.Messaging.ReturnMessage(New NotSupportedException(oCall.MethodName), oCall)
            End Select
            Return New Runtime.Remoting.Messaging.ReturnMessage(oResult, aoArgs, aoArgs.Length, oCall.LogicalCallContext, oCall)
        End Function

        Public Function CanCastTo(ByVal oToType As Type, ByVal oObject As Object) As Boolean Implements Runtime.Remoting.IRemotingTypeInfo.CanCastTo
            Return oToType Is GetType(IOTGraphManager) OrElse oToType Is GetType(IOTPicture)
        End Function

        Public Property TypeName() As String Implements Runtime.Remoting.IRemotingTypeInfo.TypeName
    End Class

    <Fact>
    Public Sub SignalWithStopsSettingsAreKeptByTheSignal()
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        ' A chart with no templates (the host's chart templates load no plottable's look here).
        Dim oTemplates As IChartTemplateManager = OSUtility.modUtilityMain.goChartTemplateManager
        OSUtility.modUtilityMain.goChartTemplateManager = Nothing
        Try
            SignalWithStopsSettings(oDP)
        Finally
            OSUtility.modUtilityMain.goChartTemplateManager = oTemplates
        End Try
    End Sub

    Private Shared Sub SignalWithStopsSettings(ByVal oDP As Host.CBarsDP)
        Dim oChart As New CChart()
        Dim oPicture As IOTPicture = CType(oChart.GetTransparentProxy(), IOTPicture)
        ' A signal put on the chart (the chart has no default for signals), its stops settings opened (a double-click on it).
        Dim oSignal As New CSignalWithStops()
        oSignal.Initialize(oPicture, CType(oPicture, IOTGraphManager), oDP)
        Dim asShown() As String = Nothing
        mexDialog = Nothing
        FormsTests.WhenShown("frmSignalWithStopsSettings", Sub(oDialog)
                                                               asShown = Shown(oDialog).ToArray()
                                                               ' The break even stop on, its threshold at 5 points.
                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbStops"), "Stop", "Break Even Stop", "Enabled", True)
                                                               FormsTests.EditCell(FormsTests.Find(Of DataGridView)(oDialog, "tdbParameters"), "Parameter", "Threshold", "Default", 5)
                                                               FormsTests.Find(Of Button)(oDialog, "cmdOK").PerformClick()
                                                           End Sub)
        oSignal.DoSettings(Nothing)
        Assert.Null(mexDialog)
        ' The engine's stops (Dlls\OSStops.dll), the two a new signal enables; the first stop's parameters.
        Assert.Equal({"tdbStops:True|False|Eights Stop|1|False|2", "tdbStops:True|False|Fixed Loss Stop|1|False|2"}, asShown.Where(Function(x) x.StartsWith("tdbStops:True")))
        Assert.Contains("tdbStops:False|False|Break Even Stop|1|False|2", asShown)
        Assert.Contains("tdbParameters:Threshold|1|50|10|2|False", asShown)
        ' The chart is told the signal changed.
        Assert.Equal(1, oChart.Changes)

        ' Opened again, the signal's settings hold the change.
        FormsTests.WhenShown("frmSignalWithStopsSettings", Sub(oDialog)
                                                               asShown = Shown(oDialog).ToArray()
                                                               FormsTests.Find(Of Button)(oDialog, "cmdCancel").PerformClick()
                                                           End Sub)
        oSignal.DoSettings(Nothing)
        Assert.Null(mexDialog)
        Assert.Contains("tdbStops:True|False|Break Even Stop|1|False|2", asShown)
        Assert.Contains("tdbParameters:Threshold|1|50|10|5|False", asShown)
        Assert.Equal(1, oChart.Changes)
    End Sub

End Class
