' Drives and displays a genetic-algorithm rule search. Run takes a configured CGeneticAlgorithm
' and locks the settings frames. It then trains each date increment (one per CDynamicGA in a
' dynamic run, otherwise one), long side first and then short side. Each side loads its samples
' from the GA's Jet database through GetDataSet, has moGA rescale them, creates the result tables
' on a fresh run, and hands everything to RunGA, which loops evolve, evaluate, select and save
' until stopped or the iteration limit is reached. The Stop, Reset and Closing handlers only set
' mbStop and mbQuit, which RunGA and Run poll between iterations while goProcess.DoEvents lets
' those clicks through. The long side's per-iteration curves are kept in form fields so PlotCurve
' can draw them under the short side, and ShowResults reuses the plot to show a finished run
' without training.
Imports EldeLin
Imports OSUtility.modAITypes
Imports OSUtility.modMiningUtils
Imports OSUtility.modDBUtils

Partial Public Class frmGARun
	Inherits frmBase
#Region "Dimensions and constant declaration"
	Private ctlCurvePlot1 As OSUtility.ctlCurvePlot

#End Region
#Region "INTERNAL VARIABLES"
	''' <summary>
	''' Set by Reset, by closing the form while neither flag is set, or by answering Yes to the
	''' dynamic stop prompt. It ends Run's increment loop, and when it is set while RunGA is still
	''' looping it makes RunGA delete the grid, rules, info and stats tables of both sides. Run sets
	''' it True before Me.Close so the Closing handler treats the close as a finished run.
	''' </summary>
	Private mbQuit As Boolean
	''' <summary>
	''' RunGA clears it when it starts and leaves its loop once it is True; the short side of an
	''' increment is only started while it is False.
	''' </summary>
	Private mbStop As Boolean 'To stop the Genetic Algorithm
	''' <summary>
	''' Iteration count of the last long pass, used by PlotCurve as the long curve's length when it
	''' draws the short side.
	''' </summary>
	Private mnLongIterations As Integer
	''' <summary>
	''' Long-side average fitness, max fitness and rule count, indexed by iteration number. RunGA
	''' grows and fills them during the long pass, and PlotCurve and ShowResults draw the short
	''' curves over them.
	''' </summary>
	Private mafAvgFittestLong() As Single
	Private mafMaxFitnessLong() As Single
    ''' <summary>
    ''' The GA being trained or shown; WithEvents so its UpdateStatus event reaches
    ''' moGA_UpdateStatus. Run and ShowResults assign it before any other method here reads it.
    ''' </summary>
    Private WithEvents moGA As CGeneticAlgorithm
    Private manNumRulesLong() As Integer
#End Region

    Protected Overrides Sub InitializeNSComponents()

        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)

    End Sub

    ''' <summary>
    ''' Replaces the designer captions with their TL translations; captions not listed here keep
    ''' their designer text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        fraGenRules.Text = TL("Generate Rules for")
        optLongs.Text = TL("Long")
        optShorts.Text = TL("Short")
        optBoth.Text = TL("Both")
        fraConstraints.Text = TL("Minimum Requirements")
        chkProfit.Text = TL("Profit per Trade")
        chkHitRate.Text = TL("Hit Rate")
        chkAPR.Text = TL("APR")
        chkHits.Text = TL("Hits")


        fraDataPeriod.Text = TL("Data Collection Period")
        optBackTest.Text = TL("Use backtest period")
        lblBarsPriorTo.Text = TL("bars prior to")

        fraGASettings.Text = TL("Genetic Algorithm Settings")
        chkAutomatic.Text = TL("Automatic")
        lblNumRules.Text = TL("Number of Rules:")
        lblPopSize.Text = TL("Population Size:")
        fraConvergence.Text = TL("Convergence Settings")
        lblStop.Text = TL("Stop")
        chkDontCare.Text = TL("Allow Don't Care Genes")
        lblDuscretization.Text = TL("Discretization intervals:")
        lblMutation.Text = TL("Mutation Rate:")
        optManual.Text = TL("Manually")
        optMaxIter.Text = TL("After")
        lblIter.Text = TL("iterations")
        lblReinitialize.Text = TL("Reinitialize population every")
        lblIterations2.Text = TL("iterations")

        cmdStopGA.Text = TL("Stop")
        cmdReset.Text = TL("Reset")

    End Sub

    Private Sub moGA_UpdateStatus(ByVal sStatus As String) Handles moGA.UpdateStatus

        Dim sENI As String = String.Empty

        ' The Catch uses an exception filter, so FilterNativeException runs before the stack
        ' unwinds and can read the native exception pointers into sENI; exceptions for which it
        ' returns False pass to the caller unlogged. The other handlers in this form use the same
        ' pattern.
        Try

            ' Panels(0) is indexed next, so nothing is written when the status bar has no panels.
            If sbMainStatus.Panels.Count = 0 Then Exit Sub
            sbMainStatus.Panels(0).Text = sStatus

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' Reset asks first, then sets both flags: mbStop ends RunGA's loop after its current
    ''' iteration, and mbQuit makes RunGA delete the tables of both sides and makes Run leave its
    ''' increment loop. Answering No leaves the run untouched.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click

        Dim sENI As String = String.Empty

        Try

            Dim sMsg As String

            sMsg = TL("Do you want to stop training and discard the current rules?")
            If MsgBox(sMsg, vbYesNo, TL("Reset")) = vbYes Then
                sbMainStatus.Panels(0).Text = TL("Wait please...")
                sbMainStatus.Panels(1).Text = TL("")
                mbQuit = True
                mbStop = True
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' Stop sets only mbStop, so RunGA finishes its current iteration, saves its final stats and
    ''' keeps its tables. Run then goes on with the rest of the run unless the user also chooses to
    ''' quit at the dynamic prompt.
    ''' </summary>
    Private Sub cmdStopGA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStopGA.Click

        Dim sENI As String = String.Empty

        Try
            sbMainStatus.Panels(0).Text = TL("Wait please...")
            sbMainStatus.Panels(1).Text = TL("")
            mbStop = True

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' When Checked changes, including when DisplaySettings sets it, an unchecked profit constraint
    ''' disables its box and writes 0 back; the other constraint check boxes follow the same rule.
    ''' </summary>
    Private Sub chkProfit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkProfit.CheckedChanged

        Dim sENI As String = String.Empty

        Try
            If chkProfit.Checked = True Then
                txtProfit.Enabled = True
            Else
                txtProfit.Enabled = False
                txtProfit.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    Private Sub chkAPR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAPR.CheckedChanged

        Dim sENI As String = String.Empty

        Try
            If chkAPR.Checked = True Then
                txtAPR.Enabled = True
            Else
                txtAPR.Enabled = False
                txtAPR.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    Private Sub chkRewardRisk_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRewardRisk.CheckedChanged

        Dim sENI As String = String.Empty

        Try
            If chkRewardRisk.Checked = True Then
                txtRewardRisk.Enabled = True
            Else
                txtRewardRisk.Enabled = False
                txtRewardRisk.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other constraint boxes, an unchecked hit count falls back to 1, not 0.
    ''' </summary>
    Private Sub chkHits_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHits.CheckedChanged

        Dim sENI As String = String.Empty

        Try
            If chkHits.Checked = True Then
                txtHits.Enabled = True
            Else
                txtHits.Enabled = False
                txtHits.Text = "1"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    Private Sub cchkUniqueness_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkUniqueness.CheckedChanged

        Dim sENI As String = String.Empty

        Try

            If chkUniqueness.Checked = True Then
                txtUniqueness.Enabled = True
            Else
                txtUniqueness.Enabled = False
                txtUniqueness.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    Private Sub chkMinEC_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMinEC.CheckedChanged

        Dim sENI As String = String.Empty

        Try

            If chkMinEC.Checked = True Then
                txtMinEC.Enabled = True
            Else
                txtMinEC.Enabled = False
                txtMinEC.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' The hit-rate box also governs txtMinProfit, which DisplaySettings fills from
    ''' ConstraintMinHRProfit, so both are enabled or cleared together.
    ''' </summary>
    Private Sub chkHitRate_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkHitRate.CheckedChanged

        Dim sENI As String = String.Empty

        Try

            If chkHitRate.Checked = True Then
                txtHitRate.Enabled = True
                txtMinProfit.Enabled = True
            Else
                txtHitRate.Enabled = False
                txtMinProfit.Enabled = False
                txtHitRate.Text = "0"
                txtMinProfit.Text = "0"
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    Private Sub frmGARun_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim sENI As String = String.Empty

        Try

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

    ''' <summary>
    ''' Closing while neither flag is set shows the abort message and sets both flags; during
    ''' training this makes RunGA stop and delete the result tables. The close itself is never
    ''' cancelled here.
    ''' </summary>
    Private Sub frmGARun_Closing(ByVal eventSender As System.Object, ByVal eventArgs As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim sENI As String = String.Empty

        Try

            Dim sMsg As String
            sMsg = TL("This run is being be aborted!")

            If mbQuit = False And mbStop = False Then

                MsgBox(sMsg, , TL("Reset"))
                sbMainStatus.Panels(0).Text = TL("Wait please...")
                sbMainStatus.Panels(1).Text = TL("")
                mbQuit = True
                mbStop = True
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, True)
        End Try

    End Sub

#Region "Show Settings"

    ''' <summary>
    ''' Copies moGA's settings into the controls one to one, passing numbers through TL before
    ''' display. Each pair of option buttons is set from one Boolean and its negation. Setting the
    ''' Checked properties here fires the CheckedChanged handlers above, which enable or clear the
    ''' matching text boxes.
    ''' </summary>
    Private Sub DisplaySettings()

        txtIterations.Text = TL(moGA.Iterations)
        txtReinitialize.Text = TL(moGA.Reinitialize)
        chkAutomatic.Checked = moGA.Automatic
        chkDontCare.Checked = moGA.DontCare
        chkCombineHits.Checked = moGA.CombineHits
        txtConsecutiveBars.Text = TL(moGA.ConsecutiveBars)
        optCombineBars.Checked = Not moGA.CombineUpToExit
        optCombineUpToExit.Checked = moGA.CombineUpToExit
        chkFrequencyDomain.Checked = moGA.FrequencyDomain
        chkProfit.Checked = moGA.ConstraintMinProfitEnabled
        txtProfit.Text = TL(moGA.ConstraintMinProfit)
        chkAPR.Checked = moGA.ConstraintMinAPREnabled
        txtAPR.Text = TL(moGA.ConstraintMinAPR)
        txtRewardRisk.Text = TL(moGA.ConstraintMinRewardRisk)
        chkHits.Checked = moGA.ConstraintMinHitsEnabled
        txtHits.Text = TL(moGA.ConstraintMinHits)
        txtMaxHits.Text = TL(moGA.ConstraintMaxHits)
        chkUniqueness.Checked = moGA.ConstraintMinUniquenessEnabled
        txtUniqueness.Text = TL(moGA.ConstraintMinUniqueness)
        chkHitRate.Checked = moGA.ConstraintMinHitRateEnabled
        txtHitRate.Text = TL(moGA.ConstraintMinHitRate)
        chkMinEC.Checked = moGA.ConstraintMinECEnabled
        txtMinEC.Text = moGA.ConstraintMinEC
        txtMinProfit.Text = TL(moGA.ConstraintMinHRProfit)
        txtNumRules.Text = TL(moGA.NoOfRules)
        txtMinGenes.Text = TL(moGA.ConstraintMinNumActiveGenes)
        txtMaxGenes.Text = TL(moGA.ConstraintMaxNumActiveGenes)
        chkMaxGenes.Checked = moGA.ConstraintMaxGenesEnabled
        txtDiscretization.Text = TL(moGA.Discretization)
        txtPopSize.Text = TL(moGA.PopulationSize)
        txtMutation.Text = TL(moGA.MutationRate)
        ' Each RunFor option is checked only when RunFor equals its own value.
        optBoth.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuBoth
        optLongs.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuLongs
        optShorts.Checked = moGA.RunFor = CGeneticAlgorithm.enuRunFor.enuShorts
        optStatic.Checked = Not moGA.Dynamic
        optDynamic.Checked = moGA.Dynamic
        ' Item order must match the moGA.DynamicStep values (0 Daily to 5 Yearly), because
        ' DynamicStep is the SelectedIndex.
        lstDynamicStep.Items.Clear()
        lstDynamicStep.Items.Add(TL("Daily"))
        lstDynamicStep.Items.Add(TL("Weekly"))
        lstDynamicStep.Items.Add(TL("Monthly"))
        lstDynamicStep.Items.Add(TL("Quarterly"))
        lstDynamicStep.Items.Add(TL("Biyearly"))
        lstDynamicStep.Items.Add(TL("Yearly"))
        lstDynamicStep.SelectedIndex = moGA.DynamicStep
        ' DataPeriod False selects the backtest period, and True selects the custom date fields.
        optBackTest.Checked = Not moGA.DataPeriod
        optCustomDate.Checked = moGA.DataPeriod
        txtBarsPriorTo.Text = TL(moGA.BarsPriorTo)
        txtLastDate.Text = TL(moGA.LastDate)
        optManual.Checked = moGA.Manual
        optMaxIter.Checked = Not moGA.Manual

    End Sub

#End Region

    ''' <summary>
    ''' Shows a finished run read-only: it loads the settings, hides Stop and Reset, and draws the
    ''' stored long and short curves for dEndDate.
    ''' </summary>
    Private Sub ShowResults(ByVal oGeneticAlg As CGeneticAlgorithm, ByVal dEndDate As Date)

        Dim nIterationsLong As Integer
        Dim nIterationsShort As Integer
        Dim afAvgFittestShort() As Single = Nothing
        Dim afMaxFitnessShort() As Single = Nothing
        Dim anNumRulesShort() As Integer = Nothing
        Dim afNumRulesLong() As Single = Nothing
        Dim afNumRulesShort() As Single = Nothing

        Me.Show()
        Me.Text = TL("Run Genetic Algorithm")

        ' dEndDate is also the key passed to GetNoOfIterations and GetInfo below, so in a dynamic
        ' run the title shows which date's history is drawn.
        If oGeneticAlg.Dynamic = True Then Me.Text = TL(Me.Text & " - End Date: " & dEndDate)

        moGA = oGeneticAlg

        DisplaySettings()

        cmdStopGA.Visible = False
        cmdReset.Visible = False

        ' Each side's history is read only when it has more than one iteration. The arrays are
        ' sized count + 1 so they can be indexed by iteration number, the way RunGA fills them.
        oGeneticAlg.GetNoOfIterations(True, dEndDate, nIterationsLong)
        If nIterationsLong > 1 Then
            ReDim mafAvgFittestLong(nIterationsLong)
            ReDim mafMaxFitnessLong(nIterationsLong)
            ReDim manNumRulesLong(nIterationsLong)
            oGeneticAlg.GetInfo(True, dEndDate, mafAvgFittestLong, mafMaxFitnessLong, manNumRulesLong)
            ' Rule counts are copied into Single arrays for the plot; Array.CopyTo widens each
            ' Integer to Single.
            ReDim afNumRulesLong(manNumRulesLong.Length - 1)
            manNumRulesLong.CopyTo(afNumRulesLong, 0)
        End If

        oGeneticAlg.GetNoOfIterations(False, dEndDate, nIterationsShort)
        If nIterationsShort > 1 Then
            ReDim afAvgFittestShort(nIterationsShort)
            ReDim afMaxFitnessShort(nIterationsShort)
            ReDim anNumRulesShort(nIterationsShort)
            oGeneticAlg.GetInfo(False, dEndDate, afAvgFittestShort, afMaxFitnessShort, anNumRulesShort)
            ReDim afNumRulesShort(anNumRulesShort.Length - 1)
            anNumRulesShort.CopyTo(afNumRulesShort, 0)
        End If

        Dim sFitnessType As String
        Select Case oGeneticAlg.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit
                sFitnessType = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR
                sFitnessType = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                sFitnessType = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise
                sFitnessType = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion
                sFitnessType = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                sFitnessType = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula
                sFitnessType = TL("OmniLanguage Formula")
            Case Else
                sFitnessType = "?"
        End Select

        ' Long series come from the form fields and short series from locals; no max-fitness
        ' series is passed to the plot.
        ctlCurvePlot1.Initialize(sFitnessType, TL("Rules Found"), TL("Iterations"), 0, False, nIterationsLong, Nothing, afNumRulesLong, mafAvgFittestLong, nIterationsShort, afNumRulesShort, afAvgFittestShort, False)

    End Sub

    ''' <summary>
    ''' Entry point for training. For each increment the long side runs first and then the short
    ''' side, each gated by RunFor, its gene count, the dynamic lock setting and, on resume, the
    ''' iterations already stored. bResume continues from what the database holds, and a positive
    ''' nMaxTotalIterations makes Run return once a side's stored count reaches it. The process
    ''' queue is paused for the whole run and resumed in Finally, even on an early Exit Sub or an
    ''' exception.
    ''' </summary>
    Public Sub Run(ByVal oGeneticAlg As CGeneticAlgorithm, ByVal atGA() As CDynamicGA, ByVal colGenes As Collection, ByVal bResume As Boolean, ByVal nMaxTotalIterations As Integer, ByVal sStrategyName As String)

        Dim sENI As String = String.Empty
        Dim sMsg As String
        Dim nNumSamples As Integer
        Dim anLookup(,) As List(Of Integer)
        Dim afInputError() As Single
        Dim afProfit() As Single
        Dim afAPR() As Single
        Dim anBarsInTrade() As Integer
        Dim afExcursion() As Single
        Dim afSNR() As Single
        Dim afWildersRisk() As Single
        Dim afVBATarget() As Single
        Dim adDates() As Date
        Dim adTargetDates() As Date
        Dim asSymbols() As String
        Dim anRecord() As Integer
        Dim afDataSet()() As Single
        Dim m As Integer
        Dim n As Integer
        Dim nMaxNodes As Integer
        Dim nIteration As Integer
        Dim nLabel As Integer
        Dim nNumLongGenes As Integer
        Dim nNumShortGenes As Integer
        Dim nCurrentIncrement As Integer
        Dim nNoOfIncrements As Integer
        Dim dDateFirst As Date
        Dim dDateLast As Date
        Dim abLongRequired() As Boolean
        Dim abShortRequired() As Boolean
        Dim anLongFrequencyDomainIndexes() As Integer
        Dim anShortFrequencyDomainIndexes() As Integer
        Dim anFDStartLong() As Integer
        Dim anFDStartShort() As Integer
        Dim nNoOfNodes As Integer
        Dim atInputs() As TypeInput
        Dim anSigTypes() As enuAISignalType
        Dim abRequired() As Boolean
        Dim anFrequencyDomainLong() As Integer
        Dim bHasSymbolInput As Boolean
        Dim bHasFilterInput As Boolean
        Dim nNumFrequencyDomainsLong As Integer
        Dim nNumFrequencyDomainsShort As Integer
        Dim bLastDynamicGA As Boolean
        Dim nSamplesRemovedByFilter As Integer
        Dim bBlock As Boolean
        Dim bShortTablesCreated As Boolean
        Dim bContinue As Boolean

        Try

            ' Every data array starts as Nothing and is set back to Nothing after each side, so
            ' one side's samples are released before the next side loads.
            anLookup = Nothing
            afInputError = Nothing
            afProfit = Nothing
            afAPR = Nothing
            anBarsInTrade = Nothing
            afExcursion = Nothing
            afSNR = Nothing
            afWildersRisk = Nothing
            afVBATarget = Nothing
            adDates = Nothing
            adTargetDates = Nothing
            asSymbols = Nothing
            anRecord = Nothing
            afDataSet = Nothing

            ' A cancelled process returns before the queue is paused, so no Finally is needed on
            ' this path.
            If goProcess.ProcessIsCanceled = True Then Exit Sub

            goProcess.PauseQueue(True)


            Me.Text = "Run Genetic Algorithm: " & sStrategyName

            Try

                moGA = oGeneticAlg

                moGA.LoadInternalSettings()
                DisplaySettings()

                'this is needed only to determine how many iterations have been done already
                oGeneticAlg.GetNoOfIterations(True, dDateLast, nIteration)
                ' On resume the long-side fields are preloaded with the stored history before any
                ' side trains; RunGA extends them with ReDim Preserve during the long pass.
                If bResume Then
                    If nIteration > 1 Then
                        ReDim mafAvgFittestLong(nIteration)
                        ReDim mafMaxFitnessLong(nIteration)
                        ReDim manNumRulesLong(nIteration)
                        oGeneticAlg.GetInfo(True, dDateLast, mafAvgFittestLong, mafMaxFitnessLong, manNumRulesLong)
                    End If
                End If

                ' nLabel records how far Run got; the inner Catch logs it before rethrowing.
                nLabel = 1

                ' Locking the frames keeps the settings read-only while training, and Stop and
                ' Reset are shown and enabled because they act on the running GA.
                fraGenRules.Enabled = False
                fraConstraints.Enabled = False
                fraDataPeriod.Enabled = False
                fraGASettings.Enabled = False
                fraConvergence.Enabled = False
                fraTrain.Enabled = False

                cmdStopGA.Visible = True
                cmdReset.Visible = True
                cmdStopGA.Enabled = True
                cmdReset.Enabled = True

                lblTuneAPR.Text = ""
                lblTuneEC.Text = ""
                lblTuneHits.Text = ""
                lblTuneHR.Text = ""
                lblTunePPT.Text = ""
                lblTuneUniqueness.Text = ""

                ' Repaints now, before the long data load holds the UI thread without calling
                ' DoEvents.
                Me.Refresh()

                ' atInputs is 1-based like the Collection, so index 0 stays empty and atInputs(n)
                ' matches gene n.
                ReDim atInputs(colGenes.Count)
                For n = 1 To colGenes.Count
                    atInputs(n) = CType(colGenes(n), TypeInput)
                Next

                ' These per-gene arrays are indexed from 1 by gene number, as the loops over
                ' moGA.Genes read them.
                anSigTypes = GetSignalTypes(colGenes)
                abRequired = GetRequiredGenes(colGenes)
                anFrequencyDomainLong = GetFrequencyDomains(colGenes)
                bHasSymbolInput = HasSymbolInput(colGenes)
                bHasFilterInput = HasFilterInput(colGenes)


                nLabel = 2

                ' Counts genes per side: a Both gene counts for longs and for shorts, and any
                ' other signal type counts for neither. Example: types Long, Both, Short give 2
                ' long and 2 short genes.
                For m = 1 To moGA.Genes
                    Select Case anSigTypes(m)
                        Case enuAISignalType.enuBoth
                            nNumLongGenes += 1
                            nNumShortGenes += 1
                        Case enuAISignalType.enuLong
                            nNumLongGenes += 1
                        Case enuAISignalType.enuShort
                            nNumShortGenes += 1
                        Case Else
                    End Select
                Next

                ' A dynamic run trains one increment per atGA entry, each with its own data
                ' window. A static run makes one pass, starting with MinValue dates so that
                ' GetDataSet applies no date filter.
                If moGA.Dynamic = True Then
                    nNoOfIncrements = atGA.Length
                Else
                    nNoOfIncrements = 1
                End If

                dDateFirst = System.DateTime.MinValue
                dDateLast = System.DateTime.MinValue

                For nCurrentIncrement = 0 To nNoOfIncrements - 1

                    ' Also True for the single pass of a static run; RunGA hands it to SaveInfo.
                    bLastDynamicGA = (nCurrentIncrement = nNoOfIncrements - 1)

                    If moGA.Dynamic Then
                        dDateFirst = atGA(nCurrentIncrement).StartDataCollection
                        dDateLast = atGA(nCurrentIncrement).EndDataCollection

                        Me.Text = TL("Run Genetic Algorithm - End Date: " & dDateLast.Date)

                    End If

                    ' On resume, nNoOfNodes is the number of long iterations already stored for
                    ' this end date. Once it reaches a positive nMaxTotalIterations, Run returns
                    ' without training or closing the form, leaving through the Finally.
                    If bResume Then
                        moGA.GetNoOfIterations(True, dDateLast, nNoOfNodes)
                        If nMaxTotalIterations > 0 Then
                            If nNoOfNodes >= nMaxTotalIterations Then Exit Sub
                        End If
                    Else
                        nNoOfNodes = 0
                    End If

                    nLabel = 3

                    ' Longs are trained only when there are long genes, RunFor is not shorts-only,
                    ' and the increment is not a locked dynamic period that already has
                    ' iterations.
                    If nNumLongGenes > 0 AndAlso moGA.RunFor <> CGeneticAlgorithm.enuRunFor.enuShorts AndAlso _
                    Not (moGA.Dynamic AndAlso moGA.DynamicLockTrainedPeriods AndAlso nNoOfNodes > 0) Then

                        ReDim abLongRequired(nNumLongGenes - 1)
                        ReDim anLongFrequencyDomainIndexes(nNumLongGenes - 1)
                        ' Sized 0 so it has one element before the first ReDim Preserve; the loop
                        ' always overwrites it, because n = 0 starts a domain and there is at
                        ' least one long gene here.
                        ReDim anFDStartLong(0)

                        ' Compacts the per-gene data to long genes: n counts long genes from 0
                        ' while m walks all genes from 1. anFDStartLong records the gene number m
                        ' where each run of consecutive long genes in one frequency domain starts.
                        ' Example: long genes m = 1, 3, 4, 5 in domains 1, 2, 2, 3 give starts 1,
                        ' 3, 5 and three domains. A domain that recurs after another domain starts
                        ' a new run.
                        n = 0
                        nNumFrequencyDomainsLong = 0
                        For m = 1 To moGA.Genes
                            If anSigTypes(m) <> enuAISignalType.enuShort Then
                                abLongRequired(n) = abRequired(m)
                                anLongFrequencyDomainIndexes(n) = anFrequencyDomainLong(m)
                                If n = 0 OrElse anLongFrequencyDomainIndexes(n) <> anLongFrequencyDomainIndexes(n - 1) Then
                                    nNumFrequencyDomainsLong += 1
                                    ReDim Preserve anFDStartLong(nNumFrequencyDomainsLong - 1)
                                    anFDStartLong(nNumFrequencyDomainsLong - 1) = m
                                End If
                                n += 1
                            End If
                        Next

                        txtNoGenes.Text = nNumLongGenes

                        ' On a static, non-manual resume that has already reached Iterations, the
                        ' target moves to the next multiple of Iterations. Example: with
                        ' Iterations 100 and 250 stored, the target becomes (2 + 1) * 100 = 300,
                        ' so 50 more run; with exactly 100 stored it becomes 200.
                        nMaxNodes = moGA.Iterations
                        If bResume AndAlso moGA.Dynamic = False AndAlso Not moGA.Manual Then
                            If nNoOfNodes >= nMaxNodes Then
                                nMaxNodes = (nNoOfNodes \ moGA.Iterations + 1) * moGA.Iterations
                            End If
                        End If

                        ' Manual runs always continue; all other runs continue only while below
                        ' the target.
                        bContinue = moGA.Manual OrElse nNoOfNodes < nMaxNodes

                        If bContinue Then

                            sMsg = TL("Loading Long Data Samples.")
                            sbMainStatus.Panels(0).Text = sMsg

                            nNumSamples = GetDataSet(anSigTypes, _
                                            afDataSet, _
                                            afProfit, _
                                            afAPR, _
                                            anBarsInTrade, _
                                            afSNR, _
                                            afExcursion, _
                                            afWildersRisk, _
                                            afVBATarget, _
                                            adDates, _
                                            adTargetDates, _
                                            anRecord, _
                                            asSymbols, _
                                            nNumLongGenes, _
                                            True, _
                                            dDateFirst, _
                                            dDateLast, _
                                            nSamplesRemovedByFilter)

                            sMsg = TL("Rescaling and Discretizing Long Data Samples.")
                            sbMainStatus.Panels(0).Text = sMsg

                            nLabel = 4

                            ' With no samples this side is not trained. In a static run the user
                            ' is told whether the table is empty or whether the filters removed
                            ' every row, using the total row count that GetDataSet returns through
                            ' nSamplesRemovedByFilter.
                            If nNumSamples > 0 Then

                                ReDim afInputError(nNumSamples - 1)

                                If moGA.Dynamic = False Then
                                    ' A static run narrows the window to the loaded sample dates,
                                    ' which SaveGrid, RunGA and SaveStats then use. Because these
                                    ' dates are no longer MinValue, the short side's GetDataSet
                                    ' call later in this increment filters its rows to this
                                    ' window.
                                    dDateFirst = adDates.Min()
                                    dDateLast = adDates.Max()
                                End If

                                ' RescaleDataSet rewrites afDataSet and fills anLookup; when it
                                ' returns False this side is not trained, but its arrays are still
                                ' released below.
                                If moGA.RescaleDataSet(nNumLongGenes, nNumSamples, bHasSymbolInput, bHasFilterInput, afDataSet, True, anLookup) Then

                                    nLabel = 5

                                    sMsg = TL("Running Genetic Algorithm for Longs.")
                                    sbMainStatus.Panels(0).Text = sMsg

                                    moGA.SaveGrid(nNumLongGenes, True, dDateLast, False)

                                    ' On a fresh run the long result tables are created once, on
                                    ' the first increment that trains longs; bBlock stops later
                                    ' increments from recreating them.
                                    If bResume = False Then
                                        If Not bBlock Then
                                            moGA.CreateInfoTable(True)
                                            moGA.CreateRulesTable(True, nNumLongGenes, True)
                                            If moGA.Dynamic Then
                                                moGA.CreateStatsTable(True)
                                                moGA.CreateDisabledGenesTable(True)
                                            End If

                                            bBlock = True
                                        End If
                                    End If

                                    ' RunGA returns when its loop ends, whether by the iteration
                                    ' limit, Stop, Reset or closing the form.
                                    RunGA(dDateFirst, dDateLast, afDataSet, anLookup, afProfit, afAPR, anBarsInTrade, afSNR, afExcursion, afWildersRisk, afVBATarget, adDates, adTargetDates, anRecord, asSymbols, nSamplesRemovedByFilter, True, nNumLongGenes, bResume, bLastDynamicGA, abLongRequired, anLongFrequencyDomainIndexes, anFDStartLong, nNoOfNodes, colGenes)

                                    ' In a dynamic run, Stop ends only this increment's training
                                    ' unless the user chooses to quit all increments.
                                    If moGA.Dynamic AndAlso mbStop Then
                                        If MsgBox(TL("Do you want to stop training all increments of this Dynamic GA?"), MsgBoxStyle.YesNo, TL("Stop")) = MsgBoxResult.Yes Then mbQuit = True
                                    End If

                                    If Not mbQuit Then

                                        ' Clearing mbStop here lets the short side of the same
                                        ' increment start, since that side requires mbStop to be
                                        ' False.
                                        mbStop = False

                                        ' Stats are saved here for dynamic runs, or when the genes
                                        ' span more than one data table, since GetDataSet reads
                                        ' 220 gene columns per table.
                                        If moGA.Dynamic OrElse colGenes.Count > 220 Then
                                            sMsg = TL("Calculating Report Statistics for Longs.")
                                            sbMainStatus.Panels(0).Text = sMsg
                                            moGA.SaveStats(atInputs, True, dDateLast, True)
                                        End If

                                    End If

                                End If

                            Else
                                If moGA.Dynamic = False Then
                                    If nSamplesRemovedByFilter = 0 Then
                                        MsgBox("There are no data samples !", vbExclamation, "No Data Samples")
                                    Else
                                        MsgBox("None of the samples pass the data filters!", vbExclamation, "No Data Samples")
                                    End If
                                End If
                            End If

                            ' Releases the long samples before the short side loads its own.
                            afDataSet = Nothing
                            afProfit = Nothing
                            afAPR = Nothing
                            anBarsInTrade = Nothing
                            afSNR = Nothing
                            afExcursion = Nothing
                            afWildersRisk = Nothing
                            afVBATarget = Nothing
                            adDates = Nothing
                            asSymbols = Nothing
                            anRecord = Nothing

                            nLabel = 6
                        End If
                    End If

                    ' Same early-return check as the long side, against the stored short
                    ' iterations.
                    If bResume Then
                        moGA.GetNoOfIterations(False, dDateLast, nNoOfNodes)
                        If nMaxTotalIterations > 0 Then
                            If nNoOfNodes >= nMaxTotalIterations Then Exit Sub
                        End If
                    Else
                        nNoOfNodes = 0
                    End If

                    ' Shorts also require that the process is not cancelled and mbStop is False;
                    ' the lock test is the long side's condition written out in negated form.
                    If Not goProcess.ProcessIsCanceled AndAlso nNumShortGenes > 0 AndAlso moGA.RunFor <> CGeneticAlgorithm.enuRunFor.enuLongs _
                    AndAlso mbStop = False AndAlso (moGA.Dynamic = False OrElse moGA.DynamicLockTrainedPeriods = False OrElse nNoOfNodes <= 0) Then

                        ReDim abShortRequired(nNumShortGenes - 1)
                        ReDim anShortFrequencyDomainIndexes(nNumShortGenes - 1)
                        ReDim anFDStartShort(0)

                        n = 0
                        nNumFrequencyDomainsShort = 0
                        ' Same compaction as the long side, keeping genes whose type is not Long;
                        ' anFrequencyDomainLong holds the domain of every gene, so the short side
                        ' reads it too.
                        For m = 1 To moGA.Genes
                            If anSigTypes(m) <> enuAISignalType.enuLong Then
                                abShortRequired(n) = abRequired(m)
                                anShortFrequencyDomainIndexes(n) = anFrequencyDomainLong(m)
                                If n = 0 OrElse anShortFrequencyDomainIndexes(n) <> anShortFrequencyDomainIndexes(n - 1) Then
                                    nNumFrequencyDomainsShort += 1
                                    ReDim Preserve anFDStartShort(nNumFrequencyDomainsShort - 1)
                                    anFDStartShort(nNumFrequencyDomainsShort - 1) = m
                                End If
                                n += 1
                            End If
                        Next

                        txtNoGenes.Text = nNumShortGenes

                        nMaxNodes = moGA.Iterations
                        If bResume AndAlso moGA.Dynamic = False AndAlso Not moGA.Manual Then
                            If nNoOfNodes >= nMaxNodes Then
                                nMaxNodes = (nNoOfNodes \ moGA.Iterations + 1) * moGA.Iterations
                            End If
                        End If

                        bContinue = moGA.Manual OrElse nNoOfNodes < nMaxNodes

                        If bContinue Then

                            sMsg = TL("Loading Short Data Samples.")
                            sbMainStatus.Panels(0).Text = sMsg

                            nNumSamples = GetDataSet(anSigTypes, _
                                            afDataSet, _
                                            afProfit, _
                                            afAPR, _
                                            anBarsInTrade, _
                                            afSNR, _
                                            afExcursion, _
                                            afWildersRisk, _
                                            afVBATarget, _
                                            adDates, _
                                            adTargetDates, _
                                            anRecord, _
                                            asSymbols, _
                                            nNumShortGenes, _
                                            False, _
                                            dDateFirst, _
                                            dDateLast, _
                                            nSamplesRemovedByFilter)

                            nLabel = 7

                            sMsg = TL("Rescaling and Discretizing Short Data Samples.")
                            sbMainStatus.Panels(0).Text = sMsg

                            If nNumSamples > 0 Then

                                ReDim afInputError(nNumSamples - 1)

                                If moGA.Dynamic = False Then
                                    dDateFirst = adDates.Min()
                                    dDateLast = adDates.Max()
                                End If

                                If moGA.RescaleDataSet(nNumShortGenes, nNumSamples, bHasSymbolInput, bHasFilterInput, afDataSet, False, anLookup) Then

                                    nLabel = 8

                                    sMsg = TL("Running Genetic Algorithm for Shorts.")
                                    sbMainStatus.Panels(0).Text = sMsg
                                    moGA.SaveGrid(nNumShortGenes, False, dDateLast, False)

                                    If bResume = False Then
                                        ' Short tables are created once per fresh run, on the
                                        ' first increment that gets this far, and nNoOfNodes is
                                        ' reset so training starts from iteration 0.
                                        If Not bShortTablesCreated Then
                                            moGA.CreateInfoTable(False)
                                            moGA.CreateRulesTable(False, nNumShortGenes, True)
                                            If moGA.Dynamic Then
                                                moGA.CreateStatsTable(False)
                                                moGA.CreateDisabledGenesTable(False)
                                            End If

                                            bShortTablesCreated = True
                                        End If
                                        nNoOfNodes = 0
                                    End If

                                    RunGA(dDateFirst, dDateLast, afDataSet, anLookup, afProfit, afAPR, anBarsInTrade, afSNR, afExcursion, afWildersRisk, afVBATarget, adDates, adTargetDates, anRecord, asSymbols, nSamplesRemovedByFilter, False, nNumShortGenes, bResume, bLastDynamicGA, abShortRequired, anShortFrequencyDomainIndexes, anFDStartShort, nNoOfNodes, colGenes)

                                    nLabel = 9

                                    If moGA.Dynamic AndAlso mbStop Then
                                        If MsgBox(TL("Do you want to stop training all increments of this Dynamic GA?"), MsgBoxStyle.YesNo, TL("Stop")) = MsgBoxResult.Yes Then mbQuit = True
                                    End If

                                    ' Report stats are skipped once the user has chosen to quit.
                                    If (moGA.Dynamic OrElse colGenes.Count > 220) AndAlso Not mbQuit Then
                                        sMsg = TL("Calculating Report Statistics for Shorts.")
                                        sbMainStatus.Panels(0).Text = sMsg
                                        moGA.SaveStats(atInputs, False, dDateLast, True)
                                    End If

                                End If

                            Else
                                ' Unlike the long side, the no-data message is shown for dynamic
                                ' runs too.
                                If nSamplesRemovedByFilter = 0 Then
                                    MsgBox("There are no data samples !", vbExclamation, "No Data Samples")
                                Else
                                    MsgBox("None of the samples pass the data filters!", vbExclamation, "No Data Samples")
                                End If

                            End If

                            afDataSet = Nothing
                            afProfit = Nothing
                            afAPR = Nothing
                            anBarsInTrade = Nothing
                            afSNR = Nothing
                            afExcursion = Nothing
                            afWildersRisk = Nothing
                            afVBATarget = Nothing
                            adDates = Nothing
                            adTargetDates = Nothing
                            asSymbols = Nothing
                            anRecord = Nothing

                        End If
                    End If

                    ' Only a quit ends the remaining increments; Stop alone does not.
                    If mbQuit Then Exit For

                Next

                nLabel = 10

                ' Pending messages are processed before the status bar is disposed. mbQuit is set
                ' before Me.Close so the Closing handler sees a finished run and shows no abort
                ' message.
                goProcess.DoEvents(True)
                sbMainStatus.Dispose()

                mbQuit = True

                Me.Close()

                nLabel = 11

            Catch ex As Exception

                ' Logs the progress marker and whether moGA was set, then rethrows to the outer
                ' filtered Catch, which logs it again with native details.
                Log("frmGARun.Run Label: {0}; {1}", nLabel, moGA Is Nothing)
                Throw

            Finally
                goProcess.PauseQueue(False)
            End Try

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sENI)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sENI, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads one side's samples from the Jet database at moGA.Path into parallel arrays indexed by
    ''' sample, and stores gene values in afData(gene)(sample) for that side's genes only. Rows come
    ''' from the Name &amp; "_Data" table ordered by Rec, and gene columns beyond 220 come from
    ''' _Data2, _Data3 and so on, joined on Rec with the same filter and order. Returns the filtered
    ''' row count, and nNumUnfilteredSamples receives the table's total row count. When no row
    ''' matches it returns 0 and leaves the ByRef arrays as passed.
    ''' </summary>
    Private Function GetDataSet(ByVal anSigTypes() As enuAISignalType, _
                            ByRef afData()() As Single, _
                            ByRef afProfit() As Single, _
                            ByRef afAPR() As Single, _
                            ByRef anBarsInTrade() As Integer, _
                            ByRef afSNR() As Single, _
                            ByRef afExcursion() As Single, _
                            ByRef afWildersRisk() As Single, _
                            ByRef afVBATarget() As Single, _
                            ByRef adDates() As Date, _
                            ByRef adTargetDates() As Date, _
                            ByRef anRecord() As Integer, _
                            ByRef asSymbols() As String, _
                            ByVal nNumGenes As Integer, _
                            ByVal bLong As Boolean, _
                            ByVal dStartDate As Date, _
                            ByVal dEndDate As Date, _
                            ByRef nNumUnfilteredSamples As Integer) As Integer

        Dim sTable As String
        Dim sDataTable As String = moGA.Name & "_Data"
        Dim sSQL As String
        Dim sCondition As String
        Dim nNumSamples As Integer
        Dim nCount As Integer
        Dim nCount2Start As Integer
        Dim nCount2 As Integer
        Dim n As Integer


        ' Rows with SignalType 0 are always included, 1 only for longs and 2 only for shorts, and
        ' the side's Filter column must be True. A date window is added only when dEndDate is not
        ' MinValue: Date on or after dStartDate and the side's target date strictly before
        ' dEndDate. Jet date literals go between # signs in US month/day order, hence
        ' DateFormatToUS.
        sCondition = "WHERE ([SignalType] = 0" & _
                        " OR [SignalType] = " & If(bLong, 1, 2) & _
                        ") AND Filter" & If(bLong, "Long", "Short") & " = True " & _
                        If(dEndDate <> Date.MinValue, _
                        "AND DATE >= #" & DateFormatToUS(dStartDate) & "# AND TargetDate" & If(bLong, "Long", "Short") & " < #" & DateFormatToUS(dEndDate) & "# ", "")

        Using dbTemp As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & moGA.Path)

            dbTemp.Open()

            ' This count sizes every array below, so the reader loop relies on the SELECT
            ' returning no more rows than it.
            sSQL = "SELECT Count(*) FROM [" & moGA.Name & "_Data] " & sCondition
            nNumSamples = CInt(dbTemp.ExecuteScalar(sSQL))

            sSQL = "SELECT Count(*) FROM [" & moGA.Name & "_Data] "
            nNumUnfilteredSamples = CInt(dbTemp.ExecuteScalar(sSQL))

            If nNumSamples <= 0 Then Return 0

            ' afData is jagged: one array per side gene, each holding one value per sample.
            ReDim afData(nNumGenes - 1)
            For nGene As Integer = 0 To nNumGenes - 1
                afData(nGene) = New Single(nNumSamples - 1) {}
            Next
            ReDim afProfit(nNumSamples - 1)
            ReDim afAPR(nNumSamples - 1)
            ReDim anBarsInTrade(nNumSamples - 1)
            ReDim afSNR(nNumSamples - 1)
            ReDim afExcursion(nNumSamples - 1)
            ReDim afWildersRisk(nNumSamples - 1)
            ReDim afVBATarget(nNumSamples - 1)
            ReDim adDates(nNumSamples - 1)
            ReDim adTargetDates(nNumSamples - 1)
            ReDim asSymbols(nNumSamples - 1)
            ReDim anRecord(nNumSamples - 1)

            sSQL = "SELECT * FROM [" & moGA.Name & "_Data] " & sCondition & " ORDER By [Rec] ASC"
            Using hDR As System.Data.Common.DbDataReader = dbTemp.GetDataReader(sSQL)
                Do While hDR.Read()

                    ' Each row fills slot nCount of every per-sample array, reading the Long or
                    ' Short column chosen by bLong.
                    afProfit(nCount) = hDR(If(bLong, "ProfitLong", "ProfitShort"))
                    afAPR(nCount) = hDR(If(bLong, "APRLong", "APRShort"))
                    anBarsInTrade(nCount) = hDR(If(bLong, "BarsInTradeLong", "BarsInTradeShort"))
                    afSNR(nCount) = hDR(If(bLong, "SNRLong", "SNRShort"))
                    afExcursion(nCount) = hDR(If(bLong, "ExcursionLong", "ExcursionShort"))
                    afWildersRisk(nCount) = hDR(If(bLong, "WildersRiskLong", "WildersRiskShort"))
                    afVBATarget(nCount) = hDR(If(bLong, "VBATargetLong", "VBATargetShort"))
                    adDates(nCount) = hDR("Date")
                    adTargetDates(nCount) = hDR(If(bLong, "TargetDateLong", "targetDateShort"))
                    asSymbols(nCount) = hDR("Symbol")
                    anRecord(nCount) = hDR("Rec")

                    ' This table holds columns Gene1 to Gene220. A gene is kept if its type is
                    ' Both or this side's type, and nCount2 packs the kept genes densely in gene
                    ' order, matching the compaction in Run.
                    nCount2 = 0
                    For nGene As Integer = 1 To System.Math.Min(moGA.Genes, 220)
                        If anSigTypes(nGene) = enuAISignalType.enuBoth Or anSigTypes(nGene) = If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) Then
                            afData(nCount2)(nCount) = hDR("Gene" & nGene)
                            nCount2 += 1
                        End If
                    Next

                    ' Progress is reported every 250 rows.
                    If nCount Mod 250 = 0 Then
                        sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples (%1%).", Format(nCount / nNumSamples * 100, "#.0"))
                    End If

                    nCount += 1
                Loop
                sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples (%1%).", Format(100, "#.0"))

            End Using

            ' nCount2Start carries the next free afData slot into the extra tables.
            nCount2Start = nCount2

            ' Extra tables are probed as _Data2, _Data3 and so on until one is missing, and table
            ' n holds genes 220 * (n - 1) + 1 through 220 * n. Example: with 300 genes all long,
            ' the main table fills afData(0 to 219) and _Data2 supplies Gene221 to Gene300 into
            ' afData(220 to 299).
            n = 2
            Do While dbTemp.TableExists(moGA.Name & "_Data" & n.ToString)
                sTable = moGA.Name & "_Data" & n.ToString
                sSQL = "SELECT [" & sTable & "].* " & _
                    "FROM [" & sTable & "] INNER JOIN [" & sDataTable & "] ON [" & sDataTable & "].Rec=[" & sTable & "].Rec " & sCondition & " ORDER By [" & sTable & "].[Rec] ASC"
                Using hDR As System.Data.Common.DbDataReader = dbTemp.GetDataReader(sSQL)
                    ' nCount restarts for each table. The shared condition and Rec order make row
                    ' nCount here the same sample as row nCount in the main table.
                    nCount = 0
                    Do While hDR.Read()

                        nCount2 = nCount2Start
                        For nGene As Integer = 220 * (n - 1) + 1 To System.Math.Min(moGA.Genes, n * 220)
                            If anSigTypes(nGene) = enuAISignalType.enuBoth Or anSigTypes(nGene) = If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) Then
                                afData(nCount2)(nCount) = hDR("Gene" & nGene)
                                nCount2 += 1
                            End If
                        Next

                        If nCount Mod 250 = 0 Then
                            sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples " & n & " (%1%).", Format(nCount / nNumSamples * 100, "#.0"))
                        End If

                        nCount += 1
                    Loop
                    sbMainStatus.Panels(0).Text = TL("Loading " & If(bLong, "Long", "Short") & " Data Samples " & n & " (%1%).", Format(100, "#.0"))
                End Using
                nCount2Start = nCount2
                n += 1
            Loop

            dbTemp.Close()

        End Using

        Return nNumSamples

    End Function

    ''' <summary>
    ''' Trains one side for one increment. It wraps the loaded arrays in a CGADataSet, prepares
    ''' validation sets and hit limits, and restores or seeds the population. It then iterates
    ''' evolve, find hits, fitness, ordering, rule selection and saving until mbStop or the
    ''' iteration limit. afAvgFittest, afMaxFittest and anNumRules are indexed by iteration number
    ''' and grown with ReDim Preserve each pass. After the loop it finalises constraints and gene
    ''' stats, and deletes the result tables of both sides if mbQuit was set during the loop.
    ''' </summary>
    Private Sub RunGA(ByVal dStartDate As Date, _
                    ByVal dEndDate As Date, _
                    ByRef afDataSet()() As Single, _
                    ByVal anLookup(,) As List(Of Integer), _
                    ByVal afProfit() As Single, _
                    ByVal afAPR() As Single, _
                    ByVal anBarsInTrade() As Integer, _
                    ByVal afSNR() As Single, _
                    ByVal afExcursion() As Single, _
                    ByVal afWildersRisk() As Single, _
                    ByVal afVBATarget() As Single, _
                    ByVal adDates() As Date, _
                    ByVal adTargetDates() As Date, _
                    ByVal anRecord() As Integer, _
                    ByVal asSymbols() As String, _
                    ByVal nNumUnfilteredSamples As Integer, _
                    ByVal bLong As Boolean, _
                    ByVal nGenes As Integer, _
                    ByVal bResume As Boolean, _
                    ByVal bLastDynamicGA As Boolean, _
                    ByVal abRequired() As Boolean, _
                    ByVal anFrequencyDomain() As Integer, _
                    ByVal anFDStart() As Integer, _
                    ByVal nStartIteration As Integer, _
                    ByVal colGenes As Collection)

        ' Keyed chromosome collection shared by FindHits, CalculateFitness, SelectNewGoodRules and
        ' CalculateFinalGeneStats across iterations; it is cleared when tuning reports a change or
        ' when it grows past 15000 entries.
        Dim oSignalRules As New SortedList(Of String, CChromosome)
        Dim oTrainingData As CGADataSet
        Dim oValidationData As CGADataSet
        Dim oValidationDataSets() As CGADataSet
        Dim oEmptyAtts As New SortedList(Of String, String)
        Dim anHits() As List(Of Integer)
        Dim nGene2 As Integer
        Dim nGene As Integer
        Dim nMaxIter As Integer
        Dim nIteration As Integer
        Dim afAvgFittest() As Single = Nothing
        Dim afMaxFittest() As Single = Nothing
        Dim anNumRules() As Integer = Nothing
        Dim fPrevFitness As Single
        Dim anFrequencyDomainCounts() As Integer
        Dim bFrequencyDomain_UseMulti As Boolean
        Dim dtLastPlot As Date = Now
        Dim dtBegin As Date = Now
        Dim nInputStatsCount As Integer
        Dim nPrevIteration As Integer
        Dim dtStart As Date
        Dim nNumBarsInEpoch As Integer
        Dim nPrevRulesFound As Integer
        Dim nThresholdRules As Integer
        Dim cwTime1 As New Stopwatch
        Dim cwTime2 As New Stopwatch
        Dim cwTime3 As New Stopwatch
        Dim cwTime4 As New Stopwatch
        Dim cwTime5 As New Stopwatch
        Dim cwTime5b As New Stopwatch
        Dim cwTime6 As New Stopwatch
        Dim cwTime6b As New Stopwatch
        Dim cwTime6c As New Stopwatch
        Dim cwTime7 As New Stopwatch
        Dim cwTime4b As New Stopwatch
        Dim nT As Integer

        ' Epoch size handed to the validation data sets: the largest of the discretization, symbol
        ' count and group count.
        nNumBarsInEpoch = System.Math.Max(moGA.Discretization, System.Math.Max(moGA.NumSymbols(), moGA.NumGroups()))

        oTrainingData = New CGADataSet(anLookup, afDataSet, anRecord, asSymbols, adDates, adTargetDates, anBarsInTrade, afProfit, afAPR, afSNR, afExcursion, afWildersRisk, afVBATarget, nNumUnfilteredSamples)

        ' Without validation, both the validation data and the single validation set are the
        ' training set itself.
        oValidationData = oTrainingData
        ReDim oValidationDataSets(0)
        oValidationDataSets(0) = oTrainingData

        ' With validation, oValidationData is part 0 of mnNumValidationDataSets + 1 parts built
        ' from the training data, and parts 1 to N fill oValidationDataSets. Example: 3 validation
        ' sets give part 0 plus parts 1, 2 and 3, each built with a total of 4.
        If moGA.mbTraining_EnableValidation Then
            oValidationData = New CGADataSet(moGA.mnDataSetValidationMethod, 0, moGA.mnNumValidationDataSets + 1, moGA.mnValidationTrainingNumBars, moGA.mnValidateNumBars, oTrainingData, nNumBarsInEpoch, nGenes)
            ReDim oValidationDataSets(moGA.mnNumValidationDataSets - 1)
            For nT = 0 To moGA.mnNumValidationDataSets - 1
                oValidationDataSets(nT) = New CGADataSet(moGA.mnDataSetValidationMethod, nT + 1, moGA.mnNumValidationDataSets + 1, moGA.mnValidationTrainingNumBars, moGA.mnValidateNumBars, oTrainingData, nNumBarsInEpoch, nGenes)
            Next
        End If


        ' Percentage hit limits are turned into absolute counts of all samples and shown in the
        ' boxes. Example: 8000 samples at 0.05 give 400; CInt rounds to the nearest integer, with
        ' halves going to even.
        If moGA.mbConstraintMinHitsAsPercentage Then
            moGA.ConstraintMinHits = CInt(oTrainingData.mnNumSamplesAll * moGA.mfConstraintMinHitsPercentage)
            txtHits.Text = moGA.ConstraintMinHits.ToString
        End If

        If moGA.mbConstraintMaxHitsAsPercentage Then
            moGA.ConstraintMaxHits = CInt(oTrainingData.mnNumSamplesAll * moGA.mfConstraintMaxHitsPercentage)
            txtMaxHits.Text = moGA.ConstraintMaxHits.ToString
        End If

        ' Flags are cleared at the start of each side, so a Stop pressed during the data load does
        ' not end this side.
        mbQuit = False
        mbStop = False

        ' anFrequencyDomainCounts(g) is how many side genes share gene g's domain, and UseMulti is
        ' set if any domain holds two or more genes. Example: domains 1, 2, 2 give counts 1, 2, 2
        ' and UseMulti True. The double loop is quadratic in nGenes.
        ReDim anFrequencyDomainCounts(nGenes - 1)

        For nGene = 0 To nGenes - 1
            For nGene2 = 0 To nGenes - 1
                If anFrequencyDomain(nGene2) = anFrequencyDomain(nGene) Then anFrequencyDomainCounts(nGene) += 1
            Next

            If anFrequencyDomainCounts(nGene) > 1 Then bFrequencyDomain_UseMulti = True
        Next

        ' On resume, stored rules are re-evaluated against the validation data when
        ' ModifiedRulesExist reports modified rules.
        If bResume AndAlso moGA.ModifiedRulesExist(bLong) = True Then
            moGA.RecheckConstraints(bLong, dStartDate, dEndDate, oValidationData, nGenes, colGenes)
        End If      '-- if new constraints, then rules are re-evaluated

        ' Passes True only on a resumed run with automatic constraint tuning.
        moGA.LoadTunedConstraints(bResume AndAlso moGA.AutomaticConstraintTuning)

        moGA.InitializePreTraining(nGenes)

        ' The first argument is True here; the periodic reinitialisation in the loop passes False.
        moGA.InitializePopulation(True, nGenes, bLong, abRequired, anFrequencyDomain, anFrequencyDomainCounts, bFrequencyDomain_UseMulti)

        If bResume = True Then
            sbMainStatus.Panels(0).Text = TL("Loading existing " & If(bLong, "Long", "Short") & " Rules.")
            If nStartIteration > 0 Or moGA.AutoInputs Then

                'in order to findout if the latest rule population has already been saved in the info table, the first condition is enough. However, to handle autoinputs, the first condition alone is not enough. If we are in the middle of the population, we must see whether the current runis restoring the last generation in the infotable
                ReDim afAvgFittest(nStartIteration)
                ReDim afMaxFittest(nStartIteration)
                ReDim anNumRules(nStartIteration)

                moGA.GetInfo(bLong, dEndDate, afAvgFittest, afMaxFittest, anNumRules)

                ' Good rules are reloaded when the last stored iteration found rules or AutoInputs
                ' is on; nPrevIteration then marks that iteration for DoTuning.
                If anNumRules(nStartIteration) > 0 Or moGA.AutoInputs Then moGA.LoadGoodRules(bLong, dEndDate, nGenes)

                nPrevIteration = nStartIteration
            End If
        Else
            ' A fresh dynamic increment first runs FindSurvivingRules on the rules against this
            ' increment's validation data.
            If moGA.Dynamic Then
                sbMainStatus.Panels(0).Text = TL("Finding Surviving " & If(bLong, "Long", "Short") & " Rules.")
                moGA.FindSurvivingRules(bLong, oValidationData, abRequired, nGenes, dStartDate, dEndDate, colGenes)
            End If
        End If

        nIteration = nStartIteration
        nMaxIter = moGA.Iterations

        ' Same next-multiple extension as in Run, so both compute the same target.
        If bResume AndAlso moGA.Dynamic = False AndAlso moGA.Manual = False Then
            If nStartIteration >= nMaxIter Then
                nMaxIter = (nStartIteration \ moGA.Iterations + 1) * moGA.Iterations
            End If
        End If

        ' Draws the stored history before the first new iteration; on a fresh run the arrays are
        ' still Nothing.
        PlotCurve(bLong, nIteration, anNumRules, afAvgFittest, afMaxFittest)

        ' nThresholdRules keeps the rule count at the start for SaveInputStatsToServer after the
        ' loop; nPrevRulesFound is refreshed at each reinitialisation and passed to Evolve.
        nThresholdRules = moGA.NumRulesFound
        nPrevRulesFound = nThresholdRules
        dtStart = Now

        Do

            ' Shows the current constraint targets, which DoTuning may change, beside the
            ' population averages; each label is hidden when its constraint is disabled, except
            ' the hit labels, which are not hidden here.
            lblTuneConstraintAPR.Text = Format(moGA.ConstraintMinAPR, "0.00")
            lblTuneConstraintEC.Text = Format(moGA.ConstraintMinEC, "0.00")
            lblTuneConstraintMinHits.Text = Format(moGA.ConstraintMinHits, "0")
            lblTuneConstraintHR.Text = Format(moGA.ConstraintMinHitRate, "0.0")
            lblTuneConstraintPPT.Text = Format(moGA.ConstraintMinProfit, "0.0")
            lblTuneConstraintUniqueness.Text = Format(moGA.ConstraintMinUniqueness, "0.0")

            lblTuneConstraintAPR.Visible = moGA.ConstraintMinAPREnabled
            lblTuneConstraintEC.Visible = moGA.ConstraintMinECEnabled
            lblTuneConstraintHR.Visible = moGA.ConstraintMinHitRateEnabled
            lblTuneConstraintPPT.Visible = moGA.ConstraintMinProfitEnabled
            lblTuneConstraintUniqueness.Visible = moGA.ConstraintMinUniquenessEnabled

            lblTuneAPR.Text = Format(moGA.AvgPopulationAPR, "0.00")
            lblTuneEC.Text = Format(moGA.AvgPopulationEC, "0.00")
            lblTuneHits.Text = Format(moGA.AvgPopulationHits(oValidationData), "0")
            lblTuneHR.Text = Format(moGA.AvgPopulationHR, "0.0")
            lblTunePPT.Text = Format(moGA.AvgPopulationPPT, "0.0")
            lblTuneUniqueness.Text = Format(moGA.AvgPopulationUniqueness, "0.0")

            lblTuneAPR.Visible = moGA.ConstraintMinAPREnabled
            lblTuneEC.Visible = moGA.ConstraintMinECEnabled
            lblTuneHR.Visible = moGA.ConstraintMinHitRateEnabled
            lblTunePPT.Visible = moGA.ConstraintMinProfitEnabled
            lblTuneUniqueness.Visible = moGA.ConstraintMinUniquenessEnabled


            cwTime1.Start()
            ' nIteration is incremented before use, so the first pass writes index nStartIteration
            ' + 1, and index 0 is never written here.
            nIteration += 1
            ReDim Preserve afAvgFittest(nIteration)
            ReDim Preserve afMaxFittest(nIteration)
            ReDim Preserve anNumRules(nIteration)
            cwTime1.Stop()

            ' When tuning returns True the cached chromosomes are dropped, so later lookups cannot
            ' reuse entries from before the change.
            If moGA.AutomaticConstraintTuning Then
                If moGA.DoTuning(bLong, nIteration, anNumRules, oValidationData, nStartIteration, nMaxIter, nPrevIteration, moGA.Reinitialize) Then
                    oSignalRules.Clear()
                End If
            End If

            ' The hit limits are scaled each iteration by the validation data's sample ratio.
            ' Example: MinHits 400 with ratio 0.25 gives 100.
            moGA.ConstraintMinHitsAdjusted = CInt(moGA.ConstraintMinHits * oValidationData.mfDataSampleRatio)
            moGA.ConstraintMaxHitsAdjusted = CInt(moGA.ConstraintMaxHits * oValidationData.mfDataSampleRatio)

            cwTime2.Start()

            ' Fitness is computed from this generation's hits, and OrderByFitness runs after it;
            ' its return value becomes this iteration's max fitness for SaveInfo and the curve.
            moGA.Evolve(bLong, nGenes, abRequired, anFrequencyDomain, nIteration, anNumRules, nPrevRulesFound)

            cwTime2.Stop()

            cwTime3.Start()
            anHits = moGA.FindHits(oSignalRules, False, oValidationData, nGenes)
            cwTime3.Stop()

            cwTime4.Start()
            moGA.CalculateFitness(oSignalRules, anHits, oValidationData, nGenes, dStartDate, dEndDate)
            cwTime4.Stop()


            cwTime5.Start()
            fPrevFitness = moGA.OrderByFitness

            cwTime5.Stop()

            cwTime5b.Start()
            moGA.SelectNewGoodRules(oSignalRules, nGenes, dEndDate, dStartDate, oValidationData, oValidationDataSets, oTrainingData, abRequired)
            cwTime5b.Stop()

            cwTime6.Start()
            afAvgFittest(nIteration) = moGA.CalculateAverageFitness
            cwTime6.Stop()

            cwTime6b.Start()
            ' The Boolean is True only on the first iteration of this call.
            moGA.SaveNewRules(bLong, nGenes, dEndDate, dStartDate, nIteration = nStartIteration + 1, colGenes)
            cwTime6b.Stop()

            cwTime6c.Start()
            moGA.SaveInfo(bLong, True, False, nIteration, nIteration - nStartIteration, dEndDate, bLastDynamicGA, afAvgFittest(nIteration), fPrevFitness, moGA.NumRulesFound)
            cwTime6c.Stop()

            cwTime7.Start()
            afMaxFittest(nIteration) = fPrevFitness
            anNumRules(nIteration) = moGA.NumRulesFound


            ' Long iterations are mirrored into the form fields so the short pass can draw them
            ' beneath its own curve.
            If bLong Then
                ReDim Preserve mafAvgFittestLong(nIteration)
                mafAvgFittestLong(nIteration) = afAvgFittest(nIteration)
                ReDim Preserve mafMaxFitnessLong(nIteration)
                mafMaxFitnessLong(nIteration) = afMaxFittest(nIteration)
                ReDim Preserve manNumRulesLong(nIteration)
                manNumRulesLong(nIteration) = anNumRules(nIteration)
                mnLongIterations = nIteration
            End If

            ' Status text is written only while the status bar still belongs to a form.
            If sbMainStatus.FindForm IsNot Nothing Then
                sbMainStatus.Panels(0).Text = TL("Running GA for " & If(bLong, "Longs", "Shorts") & " - Iteration: " & nIteration & ". Fitness: " & Math.Round(afAvgFittest(nIteration), 2) & " %.")
                sbMainStatus.Panels(1).Text = TL("%1 rules found (%2).", moGA.NumRulesFound, Format(fPrevFitness, "#.00"))
            End If

            ' Below iteration 100 every iteration is plotted. From 100 on, a plot happens when
            ' more than 2 seconds have passed since the last one or the iteration is a multiple of
            ' 5. Example: iteration 151 one second after a plot is skipped, and 155 is plotted.
            If nIteration > 1 AndAlso (Not (Now.Subtract(dtLastPlot).TotalSeconds <= 2 AndAlso nIteration >= 100) OrElse nIteration Mod 5 = 0) Then
                PlotCurve(bLong, nIteration, anNumRules, afAvgFittest, afMaxFittest)
                dtLastPlot = Now
            End If
            cwTime7.Stop()

            cwTime4b.Start()
            ' Reinitialises the population at exact multiples of Reinitialize; IEEERemainder is 0
            ' only there. Example: with 50, this happens at iterations 50, 100 and so on. With
            ' Reinitialize 0 the remainder is NaN, so this never happens.
            If Math.IEEERemainder(nIteration, moGA.Reinitialize) = 0.0 Then
                moGA.InitializePopulation(False, nGenes, bLong, abRequired, anFrequencyDomain, anFrequencyDomainCounts, bFrequencyDomain_UseMulti)
                nPrevIteration = nIteration
                nPrevRulesFound = moGA.NumRulesFound
            End If

            ' Entries discarded here are no longer in the list that CalculateFinalGeneStats
            ' receives after the loop.
            If oSignalRules.Count > 15000 Then
                oSignalRules.Clear()  'prevent memory space leak
            End If
            cwTime4b.Stop()

            If nIteration Mod 100 = 0 Then
                cwTime1.Reset()
                cwTime2.Reset()
                cwTime3.Reset()
                cwTime4.Reset()
                cwTime5.Reset()
                cwTime5b.Reset()
                cwTime6.Reset()
                cwTime6b.Reset()
                cwTime6c.Reset()
                cwTime7.Reset()
                cwTime4b.Reset()
                dtStart = Now
            End If

            goProcess.DoEvents(True) ''necessary to enable processing other events, such as stops

        Loop Until mbStop = True Or (moGA.Manual = False And nIteration >= nMaxIter)

        ' The loop ends on Stop or Reset, or for non-manual runs at nMaxIter, so a manual run ends
        ' only through mbStop. Tuned constraints are saved before RestoreConstraints runs.
        moGA.SaveTunedConstraints()

        moGA.RestoreConstraints()

        sbMainStatus.Panels(0).Text = "Calculating Final Gene Stats"
        moGA.CalculateFinalGeneStats(oSignalRules, nGenes, dEndDate, dStartDate, oTrainingData, abRequired, bLong, colGenes, moGA.mbGeneReduction_Analyze, moGA.mbGeneReduction_Log)

        sbMainStatus.Panels(0).Text = "Saving Final Gene Stats"
        moGA.MarkAllInputsAsBeenUsed(bLong, colGenes)
        ' A second SaveInfo, with the final flags, after the gene stats, using the last
        ' iteration's values.
        moGA.SaveInfo(bLong, False, True, nIteration, nIteration - nStartIteration, dEndDate, bLastDynamicGA, afAvgFittest(nIteration), fPrevFitness, moGA.NumRulesFound)
        sbMainStatus.Panels(0).Text = ""

        ' Input stats are uploaded only when enabled and at least one rule was found.
        If moGA.UploadInputStatsEnabled AndAlso moGA.NumRulesFound > 0 Then
            moGA.SaveInputStatsToServer(nInputStatsCount, bLong, colGenes, adDates, nIteration, nThresholdRules, nGenes, oTrainingData)
            sbMainStatus.Panels(0).Text = ""
        End If

        ' mbQuit set during this call means Reset or closing the form, and every table of both
        ' sides is deleted, including the other side's. A quit chosen at Run's dynamic prompt
        ' comes after this check and keeps the tables.
        If mbQuit Then

            moGA.DeleteGridTable(True)
            moGA.DeleteGridTable(False)

            moGA.DeleteRulesTable(True, False, True)
            moGA.DeleteRulesTable(False, False, True)

            moGA.DeleteInfoTable(True)
            moGA.DeleteInfoTable(False)

            moGA.DeleteStatsTable(True)
            moGA.DeleteStatsTable(False)
        End If

    End Sub

    ''' <summary>
    ''' Redraws the plot from scratch on each call. For longs only the given series is drawn. For
    ''' shorts the stored long series is drawn first, with mnLongIterations as its length, followed
    ''' by the short series.
    ''' </summary>
    Private Sub PlotCurve(ByVal bLong As Boolean, ByVal nIterations As Integer, ByVal anNumRules() As Integer, ByVal afAvgFitness() As Single, ByVal afMaxFitness() As Single)

        Dim sFitnessType As String
        Dim afNumRulesLong() As Single = Nothing
        Dim afNumRulesShort() As Single = Nothing

        Select Case moGA.FitnessType
            Case CGeneticAlgorithm.enuFitnessType.enuProfit
                sFitnessType = TL("Profit per Trade")
            Case CGeneticAlgorithm.enuFitnessType.enuAPR
                sFitnessType = TL("APR")
            Case CGeneticAlgorithm.enuFitnessType.enuHitRate
                sFitnessType = TL("Hit Rate")
            Case CGeneticAlgorithm.enuFitnessType.enuSignalToNoise
                sFitnessType = TL("Signal To Noise Ratio")
            Case CGeneticAlgorithm.enuFitnessType.enuExcursion
                sFitnessType = TL("Profit vs. Excursion")
            Case CGeneticAlgorithm.enuFitnessType.enuWildersRisk
                sFitnessType = TL("Signal vs. Wilders Risk")
            Case CGeneticAlgorithm.enuFitnessType.enuOmniLanguageFormula
                sFitnessType = TL("OmniLanguage Formula")
            Case CGeneticAlgorithm.enuFitnessType.enuEquityCurve
                sFitnessType = TL("Equity Curve")
            Case Else
                sFitnessType = "?"
        End Select


        If bLong = True Then

            ' A Nothing array stays Nothing, as on a fresh run's first draw.
            If anNumRules IsNot Nothing Then
                ReDim afNumRulesLong(anNumRules.Length - 1)
                anNumRules.CopyTo(afNumRulesLong, 0)
            End If

            ctlCurvePlot1.Initialize(sFitnessType, TL("Rules Found"), TL("Iterations"), 0, False, nIterations, Nothing, afNumRulesLong, afAvgFitness, 0, Nothing, Nothing, False)
        Else

            If manNumRulesLong IsNot Nothing Then
                ReDim afNumRulesLong(manNumRulesLong.Length - 1)
                manNumRulesLong.CopyTo(afNumRulesLong, 0)
            End If

            If anNumRules IsNot Nothing Then
                ReDim afNumRulesShort(anNumRules.Length - 1)
                anNumRules.CopyTo(afNumRulesShort, 0)
            End If

            ctlCurvePlot1.Initialize(sFitnessType, TL("Rules Found"), TL("Iterations"), 0, False, mnLongIterations, Nothing, afNumRulesLong, mafAvgFittestLong, nIterations, afNumRulesShort, afAvgFitness, False)

        End If

        ctlCurvePlot1.Refresh()

    End Sub


End Class
