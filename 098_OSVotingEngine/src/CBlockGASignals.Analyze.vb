' Runs a genetic-algorithm signal block through the pass sequence its host drives, and answers
' that host's other calls. The initialize pass resets training state and records the training
' periodicity and compression. The collect pass gathers samples only for data with that same
' periodicity and compression. The train pass marks collection complete. The finalize pass runs
' the GA form and then reloads inputs and rules, and the analyze pass returns long and short
' scores, cached by a key string. SetBlocks swaps in another strategy's identity (unique ID, path,
' GA name and path) to rebuild its scripts, then puts the originals back. PruneAI and
' ReloadSettings both rebuild rules through GetRules.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Drawing

Imports OSGeneticAlgorithmSolver
Imports EldeLin
Imports OSUtility
Imports OSVBA
Imports OSGeneticAlgorithmSolver.CGeneticAlgorithm

Partial Public Class CBlockGASignals
    Inherits EldeLin.CStrategyBlockBase

    ' When the last collection pass began the training; the training pass logs the time since.
    Private mdLastPassStart As Date

    ''' <summary>
    ''' Keeps only the genes named in colList, under keys "Gene 1", "Gene 2" and so on, with 1-based
    ''' positions in mcolGenes. A True value enables a gene on both sides and False disables it; a
    ''' gene with no key is dropped. With 4 genes and a list of {"Gene 2"=True, "Gene 4"=False},
    ''' mcolGenes becomes [gene 2 enabled, gene 4 disabled] and aiPrunedGenes becomes {2, 4}. With
    ''' no matching keys, the collection and rules stay as they are, but the settings date is still
    ''' updated.
    ''' </summary>
    Public Overrides Sub PruneAI(ByVal colList As System.Collections.SortedList)
        Dim nError As String = String.Empty

        Dim nGene As Integer
        Dim bBoolean As Boolean
        Dim aiPrunedGenes() As Integer
        Dim oGene As TypeInput
        Dim nPrunedIndex As Integer
        Dim colNew As Collection

        Try
            '7/16/10
            For nGene = 1 To mcolGenes.Count
                If colList.Contains("Gene " & nGene) Then
                    If colNew Is Nothing Then colNew = New Collection
                    bBoolean = CType(colList.Item("Gene " & nGene), Boolean)
                    oGene = CType(mcolGenes.Item(nGene), TypeInput)
                    'disable gene
                    oGene.bDisabledLong = Not (bBoolean)
                    oGene.bDisabledShort = Not (bBoolean)
                    'add to array
                    ReDim Preserve aiPrunedGenes(0 To nPrunedIndex)
                    aiPrunedGenes(nPrunedIndex) = nGene
                    colNew.Add(oGene)
                    nPrunedIndex += 1
                End If
            Next
            'update collection
            If colNew IsNot Nothing Then
                ' The new collection renumbers the kept genes from 1, so their old positions
                ' survive only in aiPrunedGenes, which GetRules receives.
                mcolGenes = colNew
                'go through all combos and see if rule is apply for each combo
                GetRules(aiPrunedGenes)
            End If

            'update settings date
            mdSettingsDate = Now

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            ' The When filter decides whether this handler runs and fills nError with native
            ' exception details, which are appended to the logged stack trace. The same pattern
            ' closes every method here.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the inputs and INI settings of the strategy at position nIndex under that strategy's
    ''' unique ID. It writes and compiles that strategy's gene and filter scripts under the base
    ''' strategy's name and rebuilds rules. If bSaveSettings is set, it also refreshes the GA data
    ''' tables and rewrites the base strategy's settings file. Identity fields are swapped for the
    ''' duration and restored both in the body and in Finally.
    ''' </summary>
    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)
        Dim nError As String = String.Empty

        Dim oCnn As CADOConnection

        Dim sStrategy As String
        Dim sUniqueID As String
        Dim sStrategyPath As String
        Dim sUniqueIDOld As String
        Dim sStrategyPathOld As String
        Dim oIni As CIni
        Dim bLoadDataFromDBs As Boolean
        Dim bCheckLongKB As Boolean
        Dim bCheckShortKB As Boolean

        Try
            Dim oUniqueIDs As HashSet(Of String)
            oUniqueIDs = New Global.System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            If asStrategy Is Nothing Then
                'use base strategy
                sStrategy = sBaseStrategy
                ' With no strategy list, the base strategy name is used and only asBaseUniqueID is
                ' indexed; asUniqueID is ignored.
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If
            ' The same .ots file serves as the Jet database (the connection's data source) and as
            ' the INI source (CIni is built from this path).
            sStrategyPath = UserAppPath & "\Strategies\" & sStrategy & ".ots"

            'save original data
            sUniqueIDOld = msUniqueID
            ' These saved values are what both restore steps use. If msUniqueID was Nothing on
            ' entry, the Finally block skips its restore and only the in-body restore applies.
            sStrategyPathOld = msStrategyPath

            'set strategy info
            msUniqueID = sUniqueID
            msStrategyPath = sStrategyPath
            ' The name is the file name without its extension, so "...\Strategies\Trend.ots" gives
            ' "Trend".
            msStrategyName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)

            'need to reset GA object too
            moGeneticAlgorithm.Name = sUniqueID
            ' The GA object keeps its own name and path, so it must follow the swap. CheckKBs and
            ' GetDataTables below run against it.
            moGeneticAlgorithm.Path = sStrategyPath

            'get our system parameter data from the OTT
            oCnn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyPath & "")
            ' This connection is opened only for LoadInputs and closed at once. It must come
            ' before ApplySettings and the script saves, which work on the inputs it loads.
            oCnn.Open()
            LoadInputs(oCnn)
            oCnn.Close()
            oCnn.Dispose()

            'apply our settings from INI
            oIni = New CIni(sStrategyPath, msUniqueID)
            ApplySettings(oIni, True, False) 'do not apply any defaults to main signal
            oIni.Dispose()

            'something missing here is that we're really just overwriting the scripts and leaving them there for the dependents
            'so if the user changes an input in the child, we don't draw warning that they're going to lose changes to the base
            'so we add UDP fix (12/8/09)
            SaveInputScripts(mdtGAGenes, Nothing, Nothing, msVBARootName, msVBARootName & "Gene", sBaseStrategy, enuAIType.eGeneticAlgorithm, True, False, oUniqueIDs)
            SaveInputScripts(mdtFilters, Nothing, Nothing, msVBARootName, msVBARootName & "Filter", sBaseStrategy, enuAIType.eGeneticAlgorithm, True, False, oUniqueIDs)
            CStrategyManager.DeleteScriptsOfThisBlock(sBaseStrategy, msVBARootName, oUniqueIDs) 'remove previous scripts
            CompileInputScripts(sBaseStrategy, True)

            'need to reload our analyzer class with our new knowledge bases
            GetRules(Nothing)

            'save the settings
            If bSaveSettings Then
                ' msStrategyPath still holds the swapped path here, so this opens the selected
                ' strategy's database.
                oCnn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath & "")
                oCnn.Open()

                ' CheckKBs reports through its three ByRef flags. The data tables are fetched only
                ' when either knowledge-base flag comes back set.
                moGeneticAlgorithm.CheckKBs(bCheckLongKB, bCheckShortKB, bLoadDataFromDBs)
                If bCheckLongKB Or bCheckShortKB Then
                    moGeneticAlgorithm.GetDataTables(madtRulesL, madtRulesS, mdtInfoL, mdtInfoS, mdtGridL, mdtGridS, mdtStatsL, mdtStatsS, mdtDisabledGenesL, mdtDisabledGenesS, mdtSymbols, mdtGroups)
                End If

                oCnn.Close()
                oCnn.Dispose()
            End If

            'restore defaults
            msUniqueID = sUniqueIDOld
            msStrategyPath = sStrategyPathOld
            msStrategyName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            'need to reset GA object too
            moGeneticAlgorithm.Name = msUniqueID
            moGeneticAlgorithm.Path = msStrategyPath

            'save main block settings to the disk
            If bSaveSettings Then
                'save this version of the INI file to the disk
                sStrategyPath = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                'delete the previous settings
                DeleteSettings(sStrategyPath)
                'save our settings
                Call SaveSettings(sStrategyPath, True)

            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        Finally
            ' This runs after an exception as well, so a failure partway through never leaves the
            ' block pointing at the borrowed strategy. On success it reassigns the same values a
            ' second time.
            If sUniqueIDOld IsNot Nothing Then
                msUniqueID = sUniqueIDOld
                msStrategyPath = sStrategyPathOld
                msStrategyName = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
                moGeneticAlgorithm.Name = msUniqueID
                moGeneticAlgorithm.Path = msStrategyPath
            End If
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String, ByVal sName As String, ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oDisplaySettings As EldeLin.INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
        Dim sTmp As String = String.Empty
    End Sub

    ''' <summary>
    ''' A left click (button 1) with no shift opens the assistant, and a left click with shift value
    ''' 1 probes the vote at the clicked record lRec. Any other button or shift does nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyID As String, ByVal sBlockID As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
        Dim nError As String = String.Empty

        Try
            '"Select a Vote Line for analysis"
            '"Assistant"
            '"Probe"

            If nButton = 1 And nShift = 0 Then
                Call DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = 1 Then
                Call DoVoteProbe(oDP, oSignals, lRec, nPeriodicity, nCompression, oSymbol)
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        End Try
    End Sub

    Public Overrides Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueID As String, ByVal oDP As EldeLin.CNSDPBase, ByVal oResult As EldeLin.CVotingResultBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As EldeLin.enuTrackType)
        Dim nError As String = String.Empty
    End Sub

    ''' <summary>
    ''' Each data object is checked for Nothing first, so a block whose tables were never loaded can
    ''' still be disposed.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim nError As String = String.Empty

        Try
            If Not mdtGAGenes Is Nothing Then mdtGAGenes.Dispose()
            If Not mdtSystemParams Is Nothing Then mdtSystemParams.Dispose()
            If Not mdsData Is Nothing Then mdsData.Dispose()
            If Not mdtFilters Is Nothing Then mdtFilters.Dispose()
            If Not mdtFiltersParams Is Nothing Then mdtFiltersParams.Dispose()
            If Not mdsFiltersData Is Nothing Then mdsFiltersData.Dispose()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on tSettings.nPass. A block that already has a solution (neither ReRun nor
    ''' Dynamic) answers only analysis. Collect, train and finalize passes fill and train the GA,
    ''' and the analyze pass returns per-bar long and short scores in anScoreLong/anScoreShort, or
    ''' voting lines through oSignals.
    ''' </summary>
    Public Overrides Sub Analyze(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriodicity As EldeLin.enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As EldeLin.INSSymbol, ByVal oResult As EldeLin.CVotingResultBase, ByRef oSignals As EldeLin.CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
        Dim nError As String = String.Empty

        Dim oGA As frmGARun
        Dim nPass As EldeLin.enuNeuralNetworkPass

        Dim bCheckLongKB As Boolean
        Dim bCheckShortKB As Boolean
        Dim bLoadDataFromDBs As Boolean

        Dim alScoresLong() As Integer
        Dim alScoresShort() As Integer
        Dim sKeyLong As String
        Dim bGAValid As Boolean
        Dim nFrame As Integer

        Try
            Dim sSymbolGroup As String = ""

            ' The pass is copied to a local, so the remap below never changes the caller's
            ' tSettings.
            nPass = tSettings.nPass

            'go right to testing if we already have a solution
            If Not moGeneticAlgorithm.ReRun AndAlso Not moGeneticAlgorithm.Dynamic AndAlso nPass = EldeLin.enuNeuralNetworkPass.enuCollectData Then
                nPass = EldeLin.enuNeuralNetworkPass.enuAnalyze
            End If

            'we skip the init and training data collection passes if we already have a solution here
            If (Not moGeneticAlgorithm.ReRun AndAlso Not moGeneticAlgorithm.Dynamic) And nPass <> EldeLin.enuNeuralNetworkPass.enuAnalyze Then
                Exit Sub
            End If

            'check for informational KBs to be deleted
            'CheckKBs will return TRUE if we are missing the DataBase, the GRID, or if we need to force, because of a new relearn (that never happened before)
            moGeneticAlgorithm.CheckKBs(bCheckLongKB, bCheckShortKB, bLoadDataFromDBs)

            ' CheckKBs has just set the flags used below: bLoadDataFromDBs in the collect and
            ' train passes, and the two knowledge-base flags in the finalize pass.
            Select Case nPass
                Case EldeLin.enuNeuralNetworkPass.enuCollectDataInitialize

                    'are we desiring autoinputs
                    If moGeneticAlgorithm.AutoInputs Then
                        DoAutoInputs()
                    End If

                    'get frequency / periodicy running on
                    mnTrainPeriodicity = goGlobals.MainPeriodicity
                    mnTrainCompression = goGlobals.MainCompression

                    'reset bars counts and stuff
                    Using oIni As New CIni(msStrategyPath, msUniqueID)
                        InitStops(oIni, msStrategyPath, moTradePlans, moStops, moStopNBar, moStopNPP, mbTradePlan, True)

                        ' The training periodicity and compression are written to the INI file's
                        ' Train section, next to the stops that InitStops just reset.
                        oIni.SaveData("Train", "Periodicity", CInt(mnTrainPeriodicity))
                        oIni.SaveData("Train", "Compression", CInt(mnTrainCompression))
                    End Using

                    'reset training status on last pass
                    If Trainable = enuAITrain.enuAITrainFull Then
                        ' TrainSolve logs the seconds elapsed since this value, so this pass must
                        ' run before it. The log uses the total whole seconds: 2 min 5 s is
                        ' logged as 125.
                        mdLastPassStart = Now
                        ' Sample and grid tables are cleared and the data table is recreated with
                        ' one column set per current gene. The start date is set to Today and the
                        ' end date to an early fixed value, so the min/max comparisons in the
                        ' collect pass can only widen them.
                        moGeneticAlgorithm.DeleteSamples() 'delete sample table, if possible so we don't access grid table for disabled genes and reset date start for finding out
                        moGeneticAlgorithm.DeleteGridTable(True)
                        moGeneticAlgorithm.DeleteGridTable(False)
                        moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)
                        mbDataCollectionComplete = False
                        mnTrainBarsCount = 0
                        mdTrainDateStart = Today
                        mdTrainDateEnd = #1/1/1970#
                        mnLongSamples = 0
                        mnShortSamples = 0
                    End If
                ' Each series must pass three gates before any samples are taken: the symbol type
                ' is authorized, the symbol filter accepts it, and its periodicity and compression
                ' match the training values.
                Case EldeLin.enuNeuralNetworkPass.enuCollectData

                    'filter on other symbols in our training set
                    '2/29/08
                    If AnalysisAuthorized(oDP.SymbolType) = False Then
                        Exit Sub
                    End If
                    If SymbolFilter(oSymbol, oDP, mtSymbolFilter) = False Then
                        Exit Sub
                    End If

                    If oDP.Periodicity <> mnTrainPeriodicity OrElse oDP.Compression <> mnTrainCompression Then Exit Sub

                    'initialize training status if not done yet
                    If Trainable = enuAITrain.enuAITrainFull Then
                        If lNumRec <= 0 Then
                            Exit Sub
                        End If

                        ' The data table is recreated only when CheckKBs did not ask for data to
                        ' be loaded from the databases.
                        If Not bLoadDataFromDBs Then
                            moGeneticAlgorithm.CreateDataTable(mcolGenes.Count)
                        End If

                        CollectData(oDP, oSymbol, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, oResult)

                        Dim nTrainStartRec As Integer
                        Dim nTrainNumRecs As Integer

                        'get the number of data pt samples collected for this run
                        mnTrainBarsCount += GetTrainingPeriod(moGeneticAlgorithm.LastDate, moGeneticAlgorithm.BarsPriorTo, Not moGeneticAlgorithm.DataPeriod, oDP, lStartRec, lNumRec, tSettings, 0, nTrainStartRec, nTrainNumRecs)
                        ' In dynamic mode only the end date moves, to the date of record lNumRec -
                        ' 1. With lNumRec = 500 that is oDP.Date(499), and it is kept only if it
                        ' is later than the stored end.
                        If moGeneticAlgorithm.Dynamic Then
                            'just let the date end grow to encompass all data collection
                            If lNumRec > 0 AndAlso oDP.Date(lNumRec - 1) > mdTrainDateEnd Then
                                mdTrainDateEnd = oDP.Date(lNumRec - 1)
                            End If
                        Else
                            'get the date start and end of our training periods
                            If nTrainStartRec < oDP.NumRec Then
                                If oDP.Date(nTrainStartRec) < mdTrainDateStart Then mdTrainDateStart = oDP.Date(nTrainStartRec)
                            End If
                            If nTrainNumRecs > 0 Then
                                If oDP.Date(nTrainStartRec + nTrainNumRecs) > mdTrainDateEnd Then mdTrainDateEnd = oDP.Date(nTrainStartRec + nTrainNumRecs)
                            End If
                        End If

                        InitializeDynamicBoundaries(oDP)

                        'now get our record counts.
                        Dim lSamples As Long
                        ' Counts cover the whole data set, with empty time values for both date
                        ' bounds. CInt throws if a Long count exceeds the Integer range.
                        lSamples = moGeneticAlgorithm.GetDataSetSize(enuRunFor.enuLongs, #12:00:00 AM#, #12:00:00 AM#, True)
                        mnLongSamples = CInt(lSamples)

                        lSamples = moGeneticAlgorithm.GetDataSetSize(enuRunFor.enuShorts, #12:00:00 AM#, #12:00:00 AM#, True)
                        mnShortSamples = CInt(lSamples)
                    End If

                ' The train pass does no training here. It refreshes boundaries, records
                ' completion when data came from the databases, and logs the elapsed collection
                ' time.
                Case EldeLin.enuNeuralNetworkPass.enuTrain
                    If oDP IsNot Nothing Then InitializeDynamicBoundaries(oDP)

                    'genetic algorithm only training
                    If Trainable = enuAITrain.enuAITrainFull Then

                        'mark as complete
                        If bLoadDataFromDBs Then
                            'set flag marking that we do not need to collect data again
                            mbDataCollectionComplete = True

                            Using oIni As New CIni(msStrategyPath, msUniqueID)
                                oIni.SaveData("Samples", "Collected", True)
                            End Using
                        End If

                        ' Floor runs before CInt because CInt alone would round, so 59.7 seconds
                        ' would log as 60. Floor makes it log as 59.
                        EldeLin.modOTError.Log(modLocalize.TL("Data collection complete: %1 sec.", CInt(System.Math.Floor(Now.Subtract(mdLastPassStart).TotalSeconds))))
                    End If

                ' Training runs if any one of the three ARM3 authorizations or stock analysis
                ' authorization is held; otherwise the pass returns.
                Case EldeLin.enuNeuralNetworkPass.enuCollectDataFinalize

                    '----------- GENETIC ALGORITHM ------------------------------------
                    If Not (modMain.goSecurity.AuthorizedARM3Stocks() _
                        Or modMain.goSecurity.AuthorizedARM3Funds() _
                            Or modMain.goSecurity.AuthorizedARM3Futures() _
                                Or AnalysisAuthorized(enuSymbolType.enuSymbolTypeStock)) Then
                        Exit Sub
                    End If

                    goProcess.ProcessMajor = modLocalize.TL("Training %1 - %2 - GA#%3...", If(goProfile Is Nothing, "N/A", goProfile.Name), msStrategyName, GetGABlockId())

                    ' User filters, gene types and symbol/group IDs are all prepared before the GA
                    ' form is created, because the run reads them.
                    SaveUserDataFilters(tSettings)

                    'need to make sure these are set correctly before running GA
                    SetGeneTypes()

                    'currently, this only matter during mid-training inputs like a Auto-Tune rule and just-in-time
                    moGeneticAlgorithm.LoadSymbolAndGroupIDs()

                    'run the genetic algorithm
                    Dim oControl As Windows.Forms.Control

                    ' With a parent window the form is embedded as a borderless child that fills
                    ' the parent. The fitness frame is 450x340, and the curve plot is inset 10
                    ' pixels, so it becomes 430x315. Without a parent, the form shows as a normal
                    ' top-level window.
                    oGA = New frmGARun(moGeneticAlgorithm) 'so the user can choose number of iterations and starts
                    If tSettings.oParentWindow IsNot Nothing Then
                        oControl = CType(tSettings.oParentWindow, Windows.Forms.Control)
                        'ensure Window Autosizes to fit of parent window, keeps proportions & parent keeps focus
                        oGA.fraFitnessResults.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                        oGA.AutoSizeMode = Windows.Forms.AutoSizeMode.GrowAndShrink
                        oGA.MinimumSize = New Size(200, 200)

                        'Size form specific components to fill form, then reserve room enough for settings components
                        oGA.Height = oGA.Height - (oGA.fraGASettings.Height + oGA.fraConstraints.Height + oGA.fraConvergence.Height)
                        oGA.TopLevel = False
                        oGA.FormBorderStyle = Windows.Forms.FormBorderStyle.None
                        oGA.Anchor = Windows.Forms.AnchorStyles.Top Or Windows.Forms.AnchorStyles.Bottom Or Windows.Forms.AnchorStyles.Left Or Windows.Forms.AnchorStyles.Right
                        oGA.Location = New Point(0, 0)
                        oGA.Size = New Size(450, 390)
                        oGA.Dock = Windows.Forms.DockStyle.Fill
                        oGA.fraFitnessResults.Location = New Point(0, 0)
                        oGA.fraFitnessResults.Size = New Size(450, 340)
                        oGA.lblctlCurvePlot1.Location = New Point(10, 15)
                        oGA.lblctlCurvePlot1.Size = New Size(oGA.fraFitnessResults.Size.Width - 20, oGA.fraFitnessResults.Size.Height - 25)
                        oGA.sbMainStatus.Size = New Size(450, oGA.sbMainStatus.Size.Height)
                        ' The parent is set only after layout is done, and then the parent is
                        ' refreshed to show the embedded form.
                        oGA.Parent = oControl

                        oControl.Refresh()
                    End If
                    oGA.Show()

                    ' The run is forced when either knowledge-base check was set. The form is
                    ' disposed once Run returns, and CheckKBs is queried again, because the run
                    ' changes what the knowledge bases hold.
                    oGA.Run(moGeneticAlgorithm, matGA, mcolGenes, bCheckLongKB Or bCheckShortKB, tSettings.GAMaxTotalIterations, msStrategyName)
                    oGA.Dispose()
                    moGeneticAlgorithm.CheckKBs(bCheckLongKB, bCheckShortKB, bLoadDataFromDBs)

                    If bCheckLongKB Or bCheckShortKB Then
                        'auto tuning routines will reset Rerun to true at end of each run
                        If moGeneticAlgorithm.AutoInputs Then
                            ' ReRun True lets the next run pass the early exit at the top of
                            ' Analyze and collect again. False sends every later run straight to
                            ' analysis.
                            moGeneticAlgorithm.ReRun = True
                        Else
                            moGeneticAlgorithm.ReRun = False
                        End If

                        ' Sample counts are saved next to the settings, so the INI file shows the
                        ' counts used for this run.
                        Using oIni As New CIni(msStrategyPath, msUniqueID)
                            Call SaveINISettings(oIni)
                            oIni.SaveData("Samples", "NumLong", mnLongSamples)
                            oIni.SaveData("Samples", "NumShort", mnShortSamples)
                        End Using

                        'get our rule locals (e.g. phenotype values) information
                        GetRules(Nothing)

                        ' Inputs are reloaded from the GA's database and then split into gene
                        ' inputs and filter inputs. Each group gets its own parameter table.
                        Using oCnn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGeneticAlgorithm.Path & "")
                            oCnn.Open()
                            LoadInputs(oCnn)
                            oCnn.Close()

                            'have to give separate param tables for our core block and the base genetic algorithm object rules
                            InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.eGeneticAlgorithm, False, mcolGenes)
                            InitInputs(mdtFilters, mdtFiltersParams, enuAIType.eGeneticAlgorithm, True, mcolDataFilters)
                            Call RemoveEmptyTables(oCnn)
                        End Using

                        'tuned inputs make the stored samples stale, so delete them
                        If moGeneticAlgorithm.AutoInputs Then
                            moGeneticAlgorithm.DeleteSamples()
                        End If

                        'compact our data so that we dont have stale data sitting around bloating it
                        Call DBCompact(msStrategyPath)
                    End If

                ' Uses the same authorization gate as finalize. DoAutoInputs also reloads
                ' settings, so inputs and rules are current afterwards.
                Case EldeLin.enuNeuralNetworkPass.enuReplaceInputs 'rule testing pass
                    If Not (modMain.goSecurity.AuthorizedARM3Stocks() _
                        Or modMain.goSecurity.AuthorizedARM3Funds() _
                            Or modMain.goSecurity.AuthorizedARM3Futures() _
                                Or AnalysisAuthorized(enuSymbolType.enuSymbolTypeStock)) Then
                        Exit Sub
                    End If

                    DoAutoInputs()

                Case EldeLin.enuNeuralNetworkPass.enuAnalyze

                    'just return if no rules in correct perodicty
                    If lNumRec <= 0 Then Exit Sub

                    ' A key for symbol "ABC", periodicity 1, compression 5, statistic 0 and
                    ' calculation 2 is "ABC;1;5;0;2". A change to any of these makes a separate
                    ' cache entry.
                    sKeyLong = oDP.Symbol & ";" & CStr(CInt(nPeriodicity)) & ";" & nCompression.ToString & ";" & mnStatistic.ToString & ";" & mnCalculation.ToString

                    ' The cache serves only score-only calls (no oSignals). A hit needs the key in
                    ' all three maps, a stored last date equal to the date of record lNumRec - 1,
                    ' and both arrays of length lStartRec + lNumRec. For example, with lStartRec 0
                    ' and lNumRec 300, the arrays must hold 300 entries and the stored date must
                    ' equal oDP.Date(299).
                    If oSignals Is Nothing Then
                        bGAValid = mcolLongGARulesValues.ContainsKey(sKeyLong) AndAlso mcolShortGARulesValues.ContainsKey(sKeyLong) AndAlso mcolGARulesLastDate.ContainsKey(sKeyLong) AndAlso mcolGARulesLastDate.Item(sKeyLong) = oDP.Date(lNumRec - 1)
                        If bGAValid Then
                            alScoresLong = mcolLongGARulesValues.Item(sKeyLong)
                            alScoresShort = mcolShortGARulesValues.Item(sKeyLong)
                            bGAValid = alScoresLong.Length = lStartRec + lNumRec AndAlso alScoresShort.Length = lStartRec + lNumRec
                        End If
                    ElseIf Not AnalysisAuthorized(oDP.SymbolType) OrElse Not SymbolFilter(oSymbol, oDP, mtSymbolFilter) Then
                        ' A symbol that is not authorized or is filtered out gets an empty vote
                        ' line spanning NumRec, and no scores.
                        oSignals.SetVoteLine(nPeriodicity, nCompression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                        Exit Sub
                    End If

                    If Not bGAValid Then
                        ' Only futures and funds with a symbol object get a group, taken from the
                        ' trimmed "comgroup" field. Every other case passes an empty string.
                        If (oDP.SymbolType = enuSymbolType.enuSymbolTypeFuture Or oDP.SymbolType = enuSymbolType.enuSymbolTypeFund) AndAlso (oSymbol IsNot Nothing) Then
                            sSymbolGroup = oSymbol.GetString("comgroup").Trim
                        End If

                        GenerateSignals(oDP, lStartRec, lNumRec, tSettings, oSignals, nPeriodicity, nCompression, sSymbolGroup, moGAProbe, alScoresLong, alScoresShort)

                        ' The arrays passed to GenerateSignals are what gets cached here. Each
                        ' entry is removed first, so Add never meets an existing key, and the last
                        ' date is stored last.
                        If oSignals Is Nothing Then
                            'now add indicator value
                            If mcolLongGARulesValues.ContainsKey(sKeyLong) Then
                                mcolLongGARulesValues.Remove(sKeyLong)
                            End If
                            mcolLongGARulesValues.Add(sKeyLong, alScoresLong)
                            If mcolShortGARulesValues.ContainsKey(sKeyLong) Then
                                mcolShortGARulesValues.Remove(sKeyLong)
                            End If
                            mcolShortGARulesValues.Add(sKeyLong, alScoresShort)

                            If mcolGARulesLastDate.ContainsKey(sKeyLong) Then
                                mcolGARulesLastDate.Remove(sKeyLong)
                            End If
                            mcolGARulesLastDate.Add(sKeyLong, oDP.Date(lNumRec - 1))
                        End If
                    End If

                    ' Scores are copied into arrays of length lStartRec + lNumRec, and values
                    ' above Short.MaxValue are capped, so 40000 becomes 32767 and 120 stays 120.
                    ' If an array is Nothing, its output stays all zeros.
                    If oSignals Is Nothing Then
                        'create validated input scores
                        ReDim anScoreLong(lStartRec + lNumRec - 1)
                        ReDim anScoreShort(lStartRec + lNumRec - 1)
                        For nFrame = 0 To lStartRec + lNumRec - 1
                            If alScoresLong IsNot Nothing Then anScoreLong(nFrame) = CShort(System.Math.Min(alScoresLong(nFrame), Short.MaxValue))
                            If alScoresShort IsNot Nothing Then anScoreShort(nFrame) = CShort(System.Math.Min(alScoresShort(nFrame), Short.MaxValue))
                        Next
                    End If

            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        End Try
    End Sub

    'new in version 1.04
    Private Sub DoAutoInputs()
        ' The GA tunes the gene collection and calls CompileNewInputs back to compile each new
        ' input. Settings are then reloaded from the INI file and database, so the block matches
        ' the tuned inputs.
        moGeneticAlgorithm.DoAutoInputs(mcolGenes, AddressOf CompileNewInputs)
        'update our info
        ReloadSettings(True)
    End Sub

    ''' <summary>
    ''' Rebuilds the block from disk in a fixed order: INI settings, inputs from the database, gene
    ''' and filter initialization, rules, and then the gene and filter scripts. Each step uses what
    ''' the one before it loaded. bLoadIniSettings is passed straight to ApplySettings.
    ''' </summary>
    Public Sub ReloadSettings(ByVal bLoadIniSettings As Boolean)
        Dim nError As String = String.Empty

        Try
            Dim sStrategy As String

            Dim oUniqueIDs As HashSet(Of String)
            oUniqueIDs = New Global.System.Collections.Generic.HashSet(Of String)(StringComparer.OrdinalIgnoreCase)

            ' The database path comes from the GA object while the INI file uses msStrategyPath.
            ' SetBlocks keeps the two in step, so both name the same file.
            Using oCnn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGeneticAlgorithm.Path & "")
                oCnn.Open()

                'apply our settings from INI
                Using oIni As New CIni(msStrategyPath, msUniqueID)
                    ApplySettings(oIni, bLoadIniSettings, True)
                End Using

                LoadInputs(oCnn)

                'initialize current inputs
                InitInputs(mdtGAGenes, mdtSystemParams, enuAIType.eGeneticAlgorithm, False, mcolGenes)
                InitInputs(mdtFilters, mdtFiltersParams, enuAIType.eGeneticAlgorithm, True, mcolDataFilters)

                'get our rule locals (e.g. phenotype values) information
                GetRules(Nothing)

                oCnn.Close()
            End Using

            'get our strategy name for VBA folder
            sStrategy = IO.Path.GetFileNameWithoutExtension(msStrategyPath)
            ' The root name for scripts is built from strategy, ID and underscores, so "Trend"
            ' with ID "7" gives ScriptNameFix("Trend_7_"). Both the gene and filter script names
            ' start with it.
            msVBARootName = CIDE.ScriptNameFix(sStrategy & "_" & msUniqueID & "_")

            ' Unlike SetBlocks, gene scripts here get the long and short targets, while filter
            ' scripts get empty targets. Stale scripts are then deleted against the shared ID set
            ' before compiling.
            SaveInputScripts(mdtGAGenes, msVBATargetLong, msVBATargetShort, msVBARootName, msVBARootName & "Gene", sStrategy, enuAIType.eGeneticAlgorithm, True, False, oUniqueIDs)
            SaveInputScripts(mdtFilters, "", "", msVBARootName, msVBARootName & "Filter", sStrategy, enuAIType.eGeneticAlgorithm, True, False, oUniqueIDs)
            CStrategyManager.DeleteScriptsOfThisBlock(sStrategy, msVBARootName, oUniqueIDs)
            CompileInputScripts(sStrategy, True)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nError)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nError, False)
        End Try
    End Sub

End Class
