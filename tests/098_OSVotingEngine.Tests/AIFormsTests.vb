''' <summary>
''' The dialogs of the AI blocks (GA Signals, NN Score, Consensus), opened from where the engine opens them: a block's
''' settings from the flowchart editor of a strategy (double-click), its assistant and probe from a click on its vote line.
''' </summary>
Public Class AIFormsTests

    Private Const DAILY As enuPeriodicity = enuPeriodicity.enuPeriodDaily

    Private Shared mexDialog As Exception
    Private Shared mbProfile As Boolean

    ''' <summary>The profile the host has open, with its strategy manager (kept as goVote), made once.</summary>
    Private Shared Function Profile() As String
        HostEngine.Bars()
        Dim sProfile As String = Path.Combine(HostEngine.Root, "User", "AI.otp")
        If Not mbProfile Then
            OSUtility.modUtilityMain.goGlobals = New OSUtility.CGlobals()
            OSUtility.modUtilityMain.goProfile = New OSUtility.CProfile()
            OSUtility.modUtilityMain.goEasySetupManager = New Host.CHostSetups()
            OSUtility.modUtilityMain.goChartTemplateManager = New Host.CHostChartTemplates()
            File.Delete(sProfile)
            OSUtility.modUtilityMain.goGlobals.gdbProfile = New DAO.DBEngine().CreateDatabase(sProfile, ";LANGID=0x0409;CP=1252;COUNTRY=0")
            OSUtility.modUtilityMain.goProfileIni = New OSUtility.CIni(sProfile, "INI")
            Dim oUtility As New OSUtility.CUtility()
            oUtility.SetDBEngine(New DAO.DBEngine())
            oUtility.InitializeResults("AI")
            Dim oManager As New CStrategyManager With {.UniqueID = "StrategyManager", .ProfilePath = sProfile}
            oManager.AddPeriod(New OSUtility.CPeriod(DAILY, 1, DAILY, 1, String.Empty))
            oManager.LoadSettings(sProfile, sProfile, ResultsPath, "")
            OSUtility.modUtilityMain.goVote = oManager
            mbProfile = True
        End If
        Return sProfile
    End Function

    Private Shared ReadOnly Property ResultsPath As String
        Get
            Return Path.Combine(HostEngine.Root, "User", "Results", "AI.otr")
        End Get
    End Property

    ''' <summary>
    ''' A strategy file holding Systems -> the AI block sClass (ID sID) -> Orders, saved as the engine saves a strategy (the
    ''' AI blocks take the exits of their targets from the Orders block).
    ''' </summary>
    Private Shared Function MakeStrategy(ByVal sName As String, ByVal sClass As String, ByVal sID As String) As String
        Dim sProfile As String = Profile()
        Dim sStrategy As String = Path.Combine(HostEngine.Root, "User", sName & ".ots")
        File.Delete(sStrategy)
        Call New OSUtility.CIni(sStrategy, "INI").Dispose()
        Dim oAI As New CVotingTree(VotingTests.CreateBlock(sClass), sID, 1)
        oAI.maoTree(0) = New CVotingTree(VotingTests.CreateBlock("CBlockSystemTesting"), "Systems", 0)
        Dim oTree As New CVotingTree(VotingTests.CreateBlock("CBlockStops"), "Orders", 1)
        oTree.maoTree(0) = oAI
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
        oStrategy.SetTimeFrames(1, {DAILY}, New Short() {1})
        Return oStrategy
    End Function

    ''' <summary>Double-clicks a block of the flowchart, as the user opens its settings or its probe.</summary>
    Private Shared Sub DoubleClick(ByVal oForm As Form, ByVal sBlock As String)
        Dim oBlock As ctlBlock = FormsTests.Find(Of ctlBlock)(FormsTests.Find(Of Panel)(oForm, "pnlFlowChart"), sBlock)
        GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oBlock, {EventArgs.Empty})
    End Sub

    ''' <summary>The texts of all controls of a window, depth first.</summary>
    Private Shared Iterator Function Texts(ByVal oParent As Control) As IEnumerable(Of String)
        For Each oControl As Control In oParent.Controls
            If oControl.Text <> "" Then Yield oControl.Text
            For Each sText As String In Texts(oControl)
                Yield sText
            Next
        Next
    End Function

    ''' <summary>
    ''' Runs oRun while answering the windows it shows: each shown window's class name is listed (a message box as its
    ''' title and text, answered with OK) and handed to its action in oActions, if any; a window without an action is
    ''' closed. Windows still open after a minute are closed and the test fails.
    ''' </summary>
    Private Shared Function Watch(ByVal oActions As Dictionary(Of String, Action(Of Form)), ByVal oRun As Action) As List(Of String)
        Dim asShown As New List(Of String)
        Dim oSeen As New HashSet(Of Form)
        Dim oIdle As EventHandler = Sub()
                                        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso Not oSeen.Contains(f)).ToList()
                                            oSeen.Add(oForm)
                                            Dim sClass As String = oForm.GetType().Name
                                            If sClass = "MessageBoxForm" Then
                                                asShown.Add(oForm.Text & ": " & CStr(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oForm)))
                                                oForm.Close()
                                            ElseIf oActions.ContainsKey(sClass) Then
                                                asShown.Add(sClass)
                                                Try
                                                    oActions(sClass)(oForm)
                                                Catch ex As Exception
                                                    If mexDialog Is Nothing Then mexDialog = ex
                                                    oForm.Close()
                                                End Try
                                            Else
                                                asShown.Add(sClass)
                                                oForm.Close()
                                            End If
                                        Next
                                    End Sub
        Dim oTimer As New Timer With {.Interval = 60000}
        AddHandler oTimer.Tick, Sub()
                                    oTimer.Stop()
                                    For Each oOpen As Form In Application.OpenForms.Cast(Of Form)().Reverse().ToList()
                                        If mexDialog Is Nothing Then mexDialog = New TimeoutException(oOpen.GetType().Name & " left open")
                                        oOpen.Close()
                                    Next
                                End Sub
        mexDialog = Nothing
        ' After a strategy run on this thread the host answers message boxes itself and writes them out: those are listed too.
        Dim oOut As TextWriter = Console.Out
        Console.SetOut(New CHostAnswers(oOut, asShown))
        AddHandler Application.Idle, oIdle
        oTimer.Start()
        Try
            oRun()
        Finally
            oTimer.Stop()
            RemoveHandler Application.Idle, oIdle
            Console.SetOut(oOut)
        End Try
        Assert.Null(mexDialog)
        Return asShown
    End Function

    ''' <summary>Lists each message box the host writes out (message box "caption": text) as "caption: text".</summary>
    Private Class CHostAnswers
        Inherits StringWriter
        Private ReadOnly moOut As TextWriter
        Private ReadOnly masShown As List(Of String)
        Public Sub New(ByVal oOut As TextWriter, ByVal asShown As List(Of String))
            moOut = oOut
            masShown = asShown
        End Sub
        Public Overrides Sub WriteLine(ByVal sLine As String)
            moOut.WriteLine(sLine)
            If sLine.StartsWith("message box """) Then masShown.Add(sLine.Substring(13).Replace(""": ", ": "))
        End Sub
    End Class

    ''' <summary>
    ''' Gives the block sID of the strategy two inputs, MV2C's signals twice, in its inputs table (sTable: Variables for
    ''' Consensus, NNInputs for NN Score, GAGenes for GA Signals) as its settings dialog writes them.
    ''' </summary>
    Private Shared Sub AddInputs(ByVal sStrategy As String, ByVal sID As String, ByVal sTable As String)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim sSelect As String = "SELECT * FROM [" & sID & "_" & sTable & "]"
            Dim dtInputs As DataTable = oConn.GetDataTable(sSelect, sID & "_" & sTable)
            For nNumber As Integer = 1 To 2
                Dim oRow As DataRow = dtInputs.NewRow()
                For Each oColumn As DataColumn In dtInputs.Columns
                    oRow(oColumn) = If(oColumn.DataType Is GetType(String), CObj(""), If(oColumn.DataType Is GetType(Boolean), CObj(False), CObj(0)))
                Next
                oRow("Number") = nNumber
                oRow("Measurement") = "MV2C"
                oRow("Type") = CInt(OSUtility.enuAIMeasurementType.enuSystem)
                dtInputs.Rows.Add(oRow)
            Next
            oConn.Update(dtInputs, sSelect)
        End Using
    End Sub

    ''' <summary>
    ''' Opens the flowchart editor of a new strategy holding the block sClass (ID sID, with two inputs in its table sTable)
    ''' and double-clicks the block, as the user opens its settings. Returns the messages shown, then the windows open
    ''' after the double-click; the block's description in the flowchart before and after it, and that of the block
    ''' loaded from the strategy file afterwards.
    ''' </summary>
    Private Shared Function EditSettings(ByVal sClass As String, ByVal sID As String, ByVal sTable As String, ByRef asDescription() As String) As List(Of String)
        Dim sStrategy As String = MakeStrategy(sID, sClass, sID)
        AddInputs(sStrategy, sID, sTable)
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim asText(2) As String
        Dim oActions As New Dictionary(Of String, Action(Of Form))
        oActions("frmStrategyMain") = Sub(oForm)
                                          Dim oBlock As ctlBlock = FormsTests.Find(Of ctlBlock)(FormsTests.Find(Of Panel)(oForm, "pnlFlowChart"), sID)
                                          asText(0) = FormsTests.Find(Of Label)(oBlock, "lblDescription").Text
                                          DoubleClick(oForm, sID)
                                          asText(1) = FormsTests.Find(Of Label)(oBlock, "lblDescription").Text
                                          FormsTests.Find(Of Button)(oForm, "cmdCancel").PerformClick()
                                      End Sub
        Dim asShown As List(Of String) = Watch(oActions, Sub() Assert.False(oStrategy.EditSettingsEx("Test", sStrategy, Nothing, Nothing)))
        asText(2) = LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = sID).Description()
        asDescription = asText
        Return asShown
    End Function

    <Fact>
    Public Sub GASignalsSettingsStopAtTheARM3Licence()
        Dim asDescription() As String = Nothing
        Dim asShown As List(Of String) = EditSettings("CBlockGASignals", "GA", "GAGenes", asDescription)
        ' The ARM3 licence is not granted: the settings dialog does not open. The flowchart shows the block's two inputs
        ' (long and short) and the exits it takes from the Orders block, before and after, and so does the strategy file.
        Assert.Equal({"frmStrategyMain", "Not Authorized: You're not authorized to use ARM3."}, asShown)
        Assert.Equal({"Not Trained" & vbCrLf & "Genes:2L;2S" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "Genes:2L;2S" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "Genes:2L;2S" & vbCrLf & "Orders"}, asDescription)
    End Sub

    <Fact>
    Public Sub NNScoreSettingsStopAtTheARM2Licence()
        Dim asDescription() As String = Nothing
        Dim asShown As List(Of String) = EditSettings("CBlockScoring", "Score", "NNInputs", asDescription)
        Assert.Equal({"frmStrategyMain", "Not Authorized: You're not authorized to use NN Score."}, asShown)
        Assert.Equal({"Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders"}, asDescription)
    End Sub

    <Fact>
    Public Sub ConsensusSettingsStopAtTheARM4Licence()
        Dim asDescription() As String = Nothing
        Dim asShown As List(Of String) = EditSettings("CBlockConsensus", "Consensus", "Variables", asDescription)
        Assert.Equal({"frmStrategyMain", "Not Authorized: You're not authorized to use the Consensus block."}, asShown)
        Assert.Equal({"Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders", "Not Trained" & vbCrLf & "2 Inputs" & vbCrLf & "Orders"}, asDescription)
    End Sub

    ''' <summary>
    ''' Runs a new strategy holding the block sClass (ID sID) on HostEngine's bars and clicks the block's vote line on
    ''' 2024-01-05 (with Shift: its probe), as the host does; returns the messages shown and the other windows opened.
    ''' </summary>
    Private Shared Function ClickVote(ByVal sClass As String, ByVal sID As String, ByVal nShift As Short, ByVal oActions As Dictionary(Of String, Action(Of Form)),
                                      Optional ByVal oPrepare As Action(Of String) = Nothing) As List(Of String)
        Dim sStrategy As String = MakeStrategy(sID & nShift & If(oPrepare Is Nothing, "", "Prepared"), sClass, sID)
        If oPrepare IsNot Nothing Then oPrepare(sStrategy)
        Dim oStrategy As CStrategyMain = LoadStrategy(sStrategy)
        Dim oDP As Host.CBarsDP = HostEngine.Bars()
        oDP.ProfitData = New OSUtility.CProfitData()
        Dim tSettings As TypeAnalyzeSettings
        Dim oSignals As CVotingSignalsBase = Nothing
        Dim oSymbol As New Host.CHostSymbol(oDP)
        oStrategy.Analyze(oDP, DAILY, 1, 0, oDP.NumRec, False, tSettings, oSymbol, Nothing, oSignals, Nothing, Nothing)
        Return Watch(oActions, Sub() oStrategy.ClickVote(1, nShift, Path.GetFileNameWithoutExtension(sStrategy), sID, oDP, Nothing, oSignals, tSettings, oSymbol, DAILY, 1, 4, sStrategy))
    End Function

    <Fact>
    Public Sub GASignalsAssistantSaysTheGAWasNotRun()
        Dim sInformation As String = Nothing
        Dim oActions As New Dictionary(Of String, Action(Of Form))
        oActions("frmBlockGASignalsAssistant") = Sub(oForm)
                                                     sInformation = oForm.Text & ": " & FormsTests.Find(Of Label)(oForm, "lblInformation").Text
                                                     FormsTests.Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                 End Sub
        Assert.Equal({"frmBlockGASignalsAssistant"}, ClickVote("CBlockGASignals", "GA", 0, oActions))
        Assert.Equal("Assistant for Genetic Algorithm: The Genetic Algorithm was not run yet.", sInformation)
    End Sub

    Private Shared Sub RunGA(ByVal sStrategy As String)
        TrainGA(sStrategy, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuRunFor.enuLongs, 2, Nothing)
    End Sub

    ''' <summary>
    ''' The GA Signals block's two inputs and a run of 001's genetic algorithm on their samples (600 days of one symbol; a
    ''' long made when input 1 is in its top quarter and input 2 in its bottom quarter gains 6%, any other loses 1%; a short
    ''' made when input 2 is in its top quarter gains 6%, any other loses 1%), as the block's training runs it with the
    ''' block's discretization (8 bins): 12 iterations for the sides nRunFor names, rules on nMinGenes inputs or more.
    ''' Returns the algorithm, and its genes in colGenes.
    ''' </summary>
    Private Shared Function TrainGA(ByVal sStrategy As String, ByVal nRunFor As OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuRunFor, ByVal nMinGenes As Integer, ByRef colGenes As Collection) As OSGeneticAlgorithmSolver.CGeneticAlgorithm
        AddInputs(sStrategy, "GA", "GAGenes")
        Dim oGA As New OSGeneticAlgorithmSolver.CGeneticAlgorithm("GA", 2, sStrategy) With {.PopulationSize = 30, .NoOfRules = 10, .Iterations = 12, .Reinitialize = 1000,
            .Discretization = 8, .RunFor = nRunFor, .FitnessType = OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuFitnessType.enuProfit,
            .AutomaticConstraintTuning = False, .ConstraintMinNumActiveGenes = nMinGenes, .UploadInputStatsEnabled = False}
        ' The samples, in the table the algorithm makes for them.
        oGA.CreateDataTable(2)
        Dim oRandom As New Random(7)
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim sSelect As String = "SELECT * FROM [GA_Data]"
            Dim dtData As DataTable = oConn.GetDataTable(sSelect, "GA_Data")
            For nDay As Integer = 0 To 599
                Dim oRow As DataRow = dtData.NewRow()
                For Each oColumn As DataColumn In dtData.Columns
                    If oColumn.DataType IsNot GetType(Date) Then oRow(oColumn) = If(oColumn.DataType Is GetType(Boolean), CObj(True), CObj(0))
                Next
                Dim afGene() As Single = {CSng(oRandom.NextDouble()), CSng(oRandom.NextDouble())}
                Dim fProfit As Single = If(afGene(0) > 0.75F AndAlso afGene(1) < 0.25F, 6.0F, -1.0F)
                oRow("Rec") = nDay + 1
                oRow("Symbol") = "bars"
                oRow("Date") = #1/1/2020#.AddDays(nDay)
                oRow("TargetDateLong") = #1/1/2020#.AddDays(nDay + 1)
                oRow("TargetDateShort") = #1/1/2020#.AddDays(nDay + 1)
                oRow("ProfitLong") = fProfit
                Dim fShort As Single = If(afGene(1) > 0.75F, 6.0F, -1.0F)
                oRow("ProfitShort") = fShort
                oRow("APRLong") = fProfit * 10
                oRow("APRShort") = fShort * 10
                oRow("BarsInTradeLong") = 1
                oRow("BarsInTradeShort") = 1
                oRow("Gene1") = afGene(0)
                oRow("Gene2") = afGene(1)
                dtData.Rows.Add(oRow)
            Next
            oConn.Update(dtData, sSelect)
            ' The flags as Jet holds True.
            oConn.ExecuteNonQuery("UPDATE [GA_Data] SET [FilterLong] = True, [FilterShort] = True")
        End Using
        colGenes = New Collection()
        For nGene As Integer = 1 To 2
            colGenes.Add(New OSUtility.TypeInput With {.nNumber = nGene, .nSignal = OSUtility.enuAISignalType.enuBoth, .nType = OSUtility.enuAIMeasurementType.enuSystem,
                                                       .sFormula = "MV2C", .sSymbol = "", .sCondition = "", .nFrequencyDomain = nGene})
        Next
        For nGene As Integer = 0 To 1
            oGA.SetGeneType(nGene, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuGeneType.enuContinuous, 3, True)
            oGA.SetGeneType(nGene, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuGeneType.enuContinuous, 3, False)
        Next
        oGA.LoadSymbolAndGroupIDs()
        Using oForm As New OSGeneticAlgorithmSolver.frmGARun(oGA)
            oForm.Show()
            ' No message: the run window stays open while the run goes on.
            Dim oKeep As New Dictionary(Of String, Action(Of Form)) From {{"frmGARun", Sub(f)
                                                                                       End Sub}}
            Dim colRun As Collection = colGenes
            Assert.DoesNotContain(Watch(oKeep, Sub() oForm.Run(oGA, Nothing, colRun, False, 0, "GA0Prepared")), Function(x) x.Contains(":"))
        End Using
        Return oGA
    End Function

    <Fact>
    Public Sub GASignalsAssistantTellsTheGARun()
        Dim sInformation As String = Nothing
        Dim oActions As New Dictionary(Of String, Action(Of Form))
        oActions("frmBlockGASignalsAssistant") = Sub(oForm)
                                                     sInformation = FormsTests.Find(Of Label)(oForm, "lblInformation").Text
                                                     FormsTests.Find(Of Button)(oForm, "cmdOK").PerformClick()
                                                 End Sub
        Assert.Equal({"frmBlockGASignalsAssistant"}, ClickVote("CBlockGASignals", "GA", 0, oActions, AddressOf RunGA))
        ' The run's long side: its date, its 12 iterations, the fitness and the rules it ended with.
        Assert.Matches("^A Genetic Algorithm for longs was run on [^\r]+\.\r\nNumber of Iterations: 12\. \r\nFinal fitness: 5\.16 %\. \r\nTotal number of rules found: 2\. \r\n", sInformation)
    End Sub

    ''' <summary>The genes of each rule of one side (L or S) of the GA's KB, in ID order, then the columns of its UniqueGenes index.</summary>
    Private Shared Function Rules(ByVal sStrategy As String, ByVal sSide As String) As String()
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            Dim dtRules As DataTable = oConn.GetDataTable("SELECT * FROM [GA_Rules-" & sSide & "] ORDER BY [ID]", "Rules")
            Dim asGenes() As String = dtRules.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).Where(Function(n) n.StartsWith("Gene")).ToArray()
            Dim dtIndex As DataTable = oConn.GetDataTable("SELECT sql FROM sqlite_master WHERE type = 'index' AND sql IS NOT NULL AND tbl_name = 'GA_Rules-" & sSide & "'", "Index")
            Return dtRules.Rows.Cast(Of DataRow)().Select(Function(r) String.Join(",", asGenes.Select(Function(g) CStr(r(g))))).
                Concat(dtIndex.Rows.Cast(Of DataRow)().Select(Function(r) Text.RegularExpressions.Regex.Match(CStr(r(0)), "\(.*\)").Value)).ToArray()
        End Using
    End Function

    ''' <summary>
    ''' The KB editor of a GA trained for longs and shorts, opened with the arguments that frmBlockGA's Edit KBs gives it:
    ''' Add > Measurement (C - O), then a click on the grid's first input and Delete, Show Shorts and Close. The shown inputs
    ''' grid holds its view's rows after the add and the delete.
    ''' </summary>
    <Fact>
    Public Sub GAKBEditorAddsAndDeletesAnInputOnBothSides()
        Dim colGenes As Collection = Nothing
        Dim sStrategy As String = MakeStrategy("GAKB", "CBlockGASignals", "GA")
        Dim oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm = TrainGA(sStrategy, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuRunFor.enuBoth, 1, colGenes)
        Dim aasRules As New List(Of String()) From {Rules(sStrategy, "L"), Rules(sStrategy, "S")}
        ' The host has the script IDE up: the editor compiles a new measurement with it.
        OSVBA.CIDE.GetInstance()
        Dim bLong, bShort As Boolean
        oGA.CheckKBs(Nothing, bLong, bShort, False, Nothing, Nothing, Nothing, 0, 0)
        Dim oBlock As CStrategyBlockBase = LoadStrategy(sStrategy).GetStrategyBlocks().Single(Function(b) b.UniqueID = "GA")
        Dim eFlags As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic
        Dim oEditor As Form = CType(Activator.CreateInstance(GetType(CBlockGASignals).Assembly.GetType("OSVotingEngine.frmBlockGAKBEditor"),
            {oGA, colGenes, sStrategy, "GA", bLong, OSVBA.CIDE.ScriptNameFix("GAKB_GA_"), oGA.Discretization, oGA.ConstraintMinNumActiveGenes,
             oBlock.GetType().GetField("mnCannedSetting", eFlags).GetValue(oBlock), oBlock.GetType().GetField("matCannedSettings", eFlags).GetValue(oBlock), True}), Form)
        Dim ctlEditor As ctlAIEditor = CType(oEditor.GetType().GetProperty("ctlAIEditor1", eFlags).GetValue(oEditor), ctlAIEditor)
        Dim tdbAIEditor As C1.Win.C1TrueDBGrid.C1TrueDBGrid = CType(ctlEditor.GetType().GetProperty("tdbAIEditor", eFlags).GetValue(ctlEditor), C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        ' The texts of one column of the shown grid; the inputs it holds once painted, then those of the control's view.
        Dim oColumn As Func(Of String, String()) = Function(sColumn) Enumerable.Range(0, tdbAIEditor.Splits(0).Rows.Count).Select(Function(n) tdbAIEditor.Columns(sColumn).CellText(n)).ToArray()
        Dim aasInputs As New List(Of String())
        Dim bChildShown As Boolean = True
        Dim asNumbers() As String = Nothing
        Dim oShown As Action = Sub()
                                   Application.DoEvents()
                                   aasInputs.Add(oColumn("Input"))
                                   aasInputs.Add(CType(ctlEditor.GetType().GetField("mdvAIEditor", eFlags).GetValue(ctlEditor), DataView).Cast(Of DataRowView)().Select(Function(r) CStr(r("Input"))).ToArray())
                               End Sub
        Dim oActions As New Dictionary(Of String, Action(Of Form))
        oActions("frmFormulaBuilder") = Sub(oForm)
                                            CType(oForm, OSVBA.frmFormulaBuilder).FormulaText = "C - O"
                                            FormsTests.Find(Of Button)(oForm, "cmdOK").PerformClick()
                                        End Sub
        oActions("frmBlockGAKBEditor") = Sub(oForm)
                                             CType(ctlEditor.GetType().GetProperty("mnuMeasurement", eFlags).GetValue(ctlEditor), MenuItem).PerformClick()
                                             aasRules.Add(Rules(sStrategy, "L")) : aasRules.Add(Rules(sStrategy, "S"))
                                             oShown()
                                             asNumbers = oColumn("#")
                                             FormsTests.ClickCell(tdbAIEditor, 0, "Input")
                                             FormsTests.Find(Of Button)(ctlEditor, "cmdDelete").PerformClick()
                                             aasRules.Add(Rules(sStrategy, "L")) : aasRules.Add(Rules(sStrategy, "S"))
                                             oShown()
                                             ' The frequency-domain grid, the inputs grid's child, holds no rows: it is not shown.
                                             bChildShown = CType(ctlEditor.GetType().GetProperty("tdbFrequencyDomain", eFlags).GetValue(ctlEditor), Control).Visible
                                             FormsTests.Find(Of RadioButton)(oForm, "optShorts").Checked = True
                                             FormsTests.Find(Of Button)(oForm, "cmdClose").PerformClick()
                                         End Sub
        Assert.Equal({"frmBlockGAKBEditor", "frmFormulaBuilder"}, Watch(oActions, Sub() oEditor.ShowDialog()))
        ' The grid shows its view's rows once each: the two inputs and C - O after the add, two after the delete.
        Assert.Equal(3, aasInputs(1).Length)
        Assert.Equal("C - O", aasInputs(1).Last())
        Assert.Equal(aasInputs(1), aasInputs(0))
        Assert.Equal(aasInputs(1).Skip(1), aasInputs(3))
        Assert.Equal(aasInputs(3), aasInputs(2))
        Assert.False(bChildShown)
        ' The "#" column numbers the inputs.
        Assert.Equal({"1", "2", "3"}, asNumbers)
        ' The trained KB: longs where input 1 is high and input 2 low (rules on both genes), shorts where input 2 is high
        ' (rules on input 2 alone among them).
        Assert.NotEmpty(aasRules(0).Where(Function(r) Not r.StartsWith("(") AndAlso Not r.StartsWith("-1,")))
        Assert.Contains(aasRules(1), Function(r) r.StartsWith("-1,"))
        For nSide As Integer = 0 To 1
            Dim asRules() As String = aasRules(nSide).Take(aasRules(nSide).Length - 1).ToArray()
            Assert.Equal("(Gene1, Gene2)", aasRules(nSide).Last())
            ' Add: a third gene that no rule uses, in the index again.
            Assert.Equal(asRules.Select(Function(r) r & ",-1").Concat({"(Gene1, Gene2, Gene3)"}), aasRules(nSide + 2))
            ' Delete of input 1: the rules that use it are gone, the genes to its right move left, the index is rebuilt.
            Assert.Equal(asRules.Where(Function(r) r.StartsWith("-1,")).Select(Function(r) r.Substring(3) & ",-1").Concat({"(Gene1, Gene2)"}), aasRules(nSide + 4))
        Next
        ' Show Shorts, saved by Close.
        Using oIni As New OSUtility.CIni(sStrategy, "GA")
            Assert.False(oIni.LoadData("KBEditor", "ShowLong", True))
        End Using
    End Sub

    ''' <summary>A table's columns with their types, then its rows.</summary>
    Private Shared Function Table(ByVal oDB As DAO.Database, ByVal sTable As String) As String()
        Dim rsTable As DAO.Recordset = oDB.OpenRecordset(sTable)
        Dim aoFields() As DAO.Field = rsTable.Fields.Cast(Of DAO.Field)().ToArray()
        Dim asTable As New List(Of String) From {String.Join(",", aoFields.Select(Function(f) f.Name & " " & f.Type.ToString()))}
        Do While Not rsTable.EOF
            asTable.Add(String.Join(",", aoFields.Select(Function(f) CStr(f.Value))))
            rsTable.MoveNext()
        Loop
        rsTable.Close()
        Return asTable.ToArray()
    End Function

    ''' <summary>The backup that the GA forms make before they change a trained GA's inputs (033's BackupTables).</summary>
    <Fact>
    Public Sub GABackupCopiesTheGenesGridsAndRules()
        Dim sStrategy As String = MakeStrategy("GABackup", "CBlockGASignals", "GA")
        Dim oGA As OSGeneticAlgorithmSolver.CGeneticAlgorithm = TrainGA(sStrategy, OSGeneticAlgorithmSolver.CGeneticAlgorithm.enuRunFor.enuBoth, 1, Nothing)
        Assert.False(oGA.BackupTableExists())
        oGA.BackupTables(True, True, True)
        Dim oDB As DAO.Database = New DAO.DBEngine().OpenDatabase(sStrategy)
        Dim oCopies As New Dictionary(Of String, String())
        For Each sTable As String In {"GA_GAGenes", "GA_Grid-L", "GA_Grid-S", "GA_Rules-L", "GA_Rules-S"}
            oCopies(sTable) = Table(oDB, sTable & "_Copy")
            Assert.Equal(Table(oDB, sTable), oCopies(sTable))
        Next
        oDB.Close()
        ' The two inputs, and rules on both sides.
        Assert.Equal(3, oCopies("GA_GAGenes").Length)
        Assert.True(oCopies("GA_Rules-L").Length > 1 AndAlso oCopies("GA_Rules-S").Length > 1)
    End Sub

    <Fact>
    Public Sub ConsensusProbeSaysTheMatrixIsNotTrained()
        Assert.Equal({"Consensus Probe: No trained matrix!"}, ClickVote("CBlockConsensus", "Consensus", 1, New Dictionary(Of String, Action(Of Form))))
    End Sub

    <Fact>
    Public Sub NNScoreProbeSaysTheNetworkIsNotTrained()
        Assert.Equal({"Neural Network Probe: No trained network!"}, ClickVote("CBlockScoring", "Score", 1, New Dictionary(Of String, Action(Of Form))))
    End Sub

    ''' <summary>
    ''' The Consensus block's two inputs and a matrix trained on their short samples (100 rows, the target rising with
    ''' both inputs) by 001's training run, saved in the strategy file as the block's training saves it.
    ''' </summary>
    Private Shared Sub TrainMatrix(ByVal sStrategy As String)
        AddInputs(sStrategy, "Consensus", "Variables")
        Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
            oConn.Open()
            oConn.ExecuteNonQuery("CREATE TABLE [Consensus_Data-S] ([Rec] INT NOT NULL, [Symbol] TEXT(255) NOT NULL, [Date] DATE NOT NULL, [TargetDate] DATE NOT NULL, [Target] FLOAT NOT NULL, " &
                                  "[Input1] FLOAT NOT NULL, [Input2] FLOAT NOT NULL, [Condition1] BIT NOT NULL, [Condition2] BIT NOT NULL, [Use] BIT NOT NULL, Primary Key ([Rec]))")
            Dim sSelect As String = "SELECT * FROM [Consensus_Data-S]"
            Dim dtData As DataTable = oConn.GetDataTable(sSelect, "Consensus_Data-S")
            For n As Integer = 0 To 99
                dtData.Rows.Add(n + 1, "bars", #1/1/2020#.AddDays(n), #1/1/2020#.AddDays(n + 5), 0.01 * (n Mod 10), n Mod 10, 2 * (n Mod 10) + 1, True, True, False)
            Next
            oConn.Update(dtData, sSelect)
        End Using
        Dim aoMatrix(1) As OSConsensusMatrixSolver.CMatrix
        For n As Integer = 0 To 1
            aoMatrix(n) = New OSConsensusMatrixSolver.CMatrix With {.Path = sStrategy, .Inputs = 2, .NumBins = 10, .Global = True}
        Next
        aoMatrix(0).TrainFor = OSConsensusMatrixSolver.CMatrix.enuTrainFor.enuTrainForShort
        Using oForm As New OSConsensusMatrixSolver.frmMatrixRun()
            oForm.Show()
            Assert.True(oForm.Run("Consensus", Nothing, aoMatrix(0), aoMatrix(1), {0, 0}, {0, 0}, True))
        End Using
    End Sub

    <Fact>
    Public Sub ConsensusProbeOfATrainedMatrixStopsAtTheARM4Licence()
        Dim bLong, bShort As Boolean
        ' Past the matrix check (the short matrix is there), the probe scores the bar, which needs an ARM4 licence: nothing
        ' is scored and no probe opens.
        Assert.Empty(ClickVote("CBlockConsensus", "Consensus", 1, New Dictionary(Of String, Action(Of Form)),
                               Sub(sStrategy)
                                   TrainMatrix(sStrategy)
                                   Using oConn As New OSUtility.CADOConnection(OSUtility.CADOConnection.FormatDSNJET(sStrategy))
                                       oConn.Open()
                                       Call New OSConsensusMatrixSolver.CMatrix().CheckMatrixExistance(oConn, "Consensus", bLong, bShort)
                                   End Using
                               End Sub))
        Assert.False(bLong)
        Assert.True(bShort)
    End Sub

    ''' <summary>
    ''' The host's self-test of the AI blocks' dialogs (NN Score's settings and scoring, GA Signals' settings and GA
    ''' settings, each with its inputs editor): each is shown and closed, and counted as one test.
    ''' </summary>
    <Fact>
    Public Sub NNScoreSettingsRefuseAnEmptyLongCutoff()
        Dim nResult As DialogResult
        Using oDialog As Form = CType(Activator.CreateInstance(GetType(CBlockScoring).Assembly.GetType("OSVotingEngine.frmBlockScore", True), True), Form)
            Dim asShown As List(Of String) = Watch(New Dictionary(Of String, Action(Of Form)) From {{"frmBlockScore", Sub(f)
                                                                                                                           FormsTests.Find(Of TextBox)(f, "txtLongCutoff").Text = ""
                                                                                                                           FormsTests.Find(Of Button)(f, "cmdOK").PerformClick()
                                                                                                                           nResult = f.DialogResult
                                                                                                                           f.Close()
                                                                                                                       End Sub}}, Sub() oDialog.ShowDialog())
            ' OK is refused with a message: GetValues could not read the empty cutoff back as a number.
            Assert.Equal({"frmBlockScore", "OSVotingEngine: The long filter cutoff value needs to be a numeric value!"}, asShown)
            Assert.NotEqual(DialogResult.OK, nResult)
        End Using
    End Sub

    <Fact>
    Public Sub SelfTestShowsTheAIBlocksDialogs()
        HostEngine.Bars()
        Dim nTests As Integer = 3
        Dim nFailed As Integer
        ' An error in a dialog would be reported in a message box.
        Assert.Empty(Watch(New Dictionary(Of String, Action(Of Form)), Sub() Call New CTesting().TestAIBlocks(nTests, nFailed)))
        Assert.Equal(4, nTests)
        Assert.Equal(0, nFailed)
    End Sub

End Class
