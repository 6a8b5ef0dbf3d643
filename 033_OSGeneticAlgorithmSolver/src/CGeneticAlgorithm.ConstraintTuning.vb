' Tunes the optimizer's minimum-value constraints while a run is in progress, and records
' statistics about the run. DoTuning is called once per iteration and picks a strategy. Each
' strategy compares recent growth in the rule count with a threshold, then lowers or raises the
' working constraints using chromosomes at fixed depths of matPopulation, bounded by the prior
' values. LoadTunedConstraints must run before tuning because it copies the working constraints
' into the prior and actual fields that serve as floors. RestoreConstraints puts those copies
' back, and SaveTunedConstraints writes the tuned values to the INI keys that LoadTunedConstraints
' reads. SaveInputStatsToServer merges per-gene statistics from the Jet database into the gene
' list, sends them to the server and to local tracking, and may upload qualifying rules for
' validation.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSUtility.modDBUtils
Imports OSUtility.modUtilityMain
Imports OSUtility.modAITypes
Imports OSUtility.CDateUtils
Imports OSUtility.modEnumerations
Imports EldeLin.modOTError
Imports EldeLin.modGlobals

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable
    '---------------------------------------------------------------------------------------
    'PARTIAL CLASS FOR THE GENETIC OPTIMIZER FUNCTIONS THAT HANDLE TUNING CONSTRAINTS, ETC
    '---------------------------------------------------------------------------------------

    Public Sub SaveInputStatsToServer(ByRef nRunID As Integer, bLong As Boolean, colGenes As Collection, adDates() As Date, nNumIterations As Integer, nNumRulesStart As Integer, nNumGenes As Integer, ByVal oDataSetAll As CGADataSet)
        ' Merges database statistics into the gene list, reports them to the server and to local
        ' tracking, then may re-evaluate and upload the rules found since nNumRulesStart.
        ' sNativeStack is filled by the exception filter and is only used in the log text.
        Dim sNativeStack As String = String.Empty

        Try
            Dim i As Integer
            Dim oGeneMapping As SortedList(Of Integer, Integer)

            Dim dtStartDate As Date
            Dim dtEndDate As Date
            Dim veInputsAll() As TypeInput
            Dim sSQL As String
            Dim sTable As String

            ' 1/1/1970 stays as the start and end date when adDates is Nothing or empty. Both
            ' dates are later sent to the server and to the validation upload.
            dtStartDate = #1/1/1970#
            dtEndDate = #1/1/1970#

            ' colGenes is a 1-based Collection, so element i+1 fills slot i of the 0-based array.
            ' An empty collection gives ReDim (0 To -1), which is an empty array.
            ReDim veInputsAll(0 To colGenes.Count - 1)
            For i = 0 To colGenes.Count - 1
                veInputsAll(i) = colGenes(i + 1)
            Next i

            'MERGE STATS FROM DB INTO VEINPUTSALL
            sTable = SQLFixup(msName & GENES_TABLE)
            ' Reads rows with Signal 0 for both directions, plus rows with Signal 1 for long or
            ' Signal 2 for short.
            sSQL = "SELECT * FROM [" & sTable & "] WHERE [Signal]=0 Or [Signal]=" & If(bLong, 1, 2)

            ' msPath is the Jet data source. The Using block disposes the connection even when the
            ' Sub exits early below.
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                ' The gene mapping is read while the connection is open and kept until the
                ' validation upload at the end.
                oGeneMapping = GetGeneMapping(oConn, bLong)
                Using oRs As DataTable = oConn.GetDataTable(sSQL, sTable)
                    ' A missing result leaves the whole Sub at once. Nothing is then sent to the
                    ' server, no tracking stats are saved and no rules are uploaded.
                    If oRs Is Nothing Then Exit Sub
                    ' Rows are matched to genes by position only: row i fills veInputsAll(i). The
                    ' row order of the query must therefore follow the order of colGenes, and the
                    ' row count must not exceed the gene count.
                    For i = 0 To oRs.Rows.Count - 1
                        ' Column values arrive untyped. With Option Strict Off, each one is
                        ' converted implicitly to the type of its field.
                        veInputsAll(i).nIterationsLong = oRs.Rows(i)("IterationsLong")
                        veInputsAll(i).nIterationsShort = oRs.Rows(i)("IterationsShort")
                        veInputsAll(i).nUsedLong = oRs.Rows(i)("UsedLong")
                        veInputsAll(i).nUsedShort = oRs.Rows(i)("UsedShort")
                        veInputsAll(i).nRemovedLong = oRs.Rows(i)("RemovedLong")
                        veInputsAll(i).nRemovedShort = oRs.Rows(i)("RemovedShort")
                        veInputsAll(i).dDeltaFitnessLong = oRs.Rows(i)("DeltaFitnessLong")
                        veInputsAll(i).dDeltaFitnessShort = oRs.Rows(i)("DeltaFitnessShort")
                        veInputsAll(i).dDFStDevLong = oRs.Rows(i)("StDevLong")
                        veInputsAll(i).dDFStDevShort = oRs.Rows(i)("StDevShort")
                        veInputsAll(i).dDeltaPPTLong = oRs.Rows(i)("DeltaPPTLong")
                        veInputsAll(i).dDeltaPPTShort = oRs.Rows(i)("DeltaPPTShort")
                        veInputsAll(i).dStDevPPTLong = oRs.Rows(i)("StdevPPTLong")
                        veInputsAll(i).dStDevPPTShort = oRs.Rows(i)("StdevPPTShort")
                        veInputsAll(i).dDeltaHRLong = oRs.Rows(i)("DeltaHRLong")
                        veInputsAll(i).dDeltaHRShort = oRs.Rows(i)("DeltaHRShort")
                        veInputsAll(i).dStDevHRLong = oRs.Rows(i)("StdevHRLong")
                        veInputsAll(i).dStDevHRShort = oRs.Rows(i)("StdevHRShort")
                        veInputsAll(i).dDeltaECLong = oRs.Rows(i)("DeltaECLong")
                        veInputsAll(i).dDeltaECShort = oRs.Rows(i)("DeltaECShort")
                        veInputsAll(i).dStDevECLong = oRs.Rows(i)("StdevECLong")
                        veInputsAll(i).dStDevECShort = oRs.Rows(i)("StdevECShort")
                    Next i
                End Using
                oConn.Close()
            End Using

            'gather miscellaneous inputs
            Dim sPeriody As String = goVote.Period(goGlobals.MainPeriodicity, goGlobals.MainCompression).DescriptionNiceCase
            ' The first and last entries of adDates become the reported date range.
            If adDates IsNot Nothing AndAlso adDates.Count > 0 Then
                dtStartDate = adDates(0)
                dtEndDate = adDates(adDates.Count - 1)
            End If
            ' Counts every rule in matGoodRules, including those that existed before
            ' nNumRulesStart. Nothing counts as 0.
            Dim nNumRules As Integer = If(matGoodRules Is Nothing, 0, matGoodRules.Length)

            ' Any exception from the server call is swallowed here, so local tracking and the
            ' validation upload still run.
            Try
                ' DisplayStatus is passed as the progress callback, so server messages surface as
                ' UpdateStatus events. The database file name without its extension identifies the
                ' source.
                CGAServer.SaveInputStatsToServer(mnAutoInputs_SaveToTable, nRunID, veInputsAll, bLong, IO.Path.GetFileNameWithoutExtension(msPath), sPeriody, mnFitnessType.ToString, "", mnConstraintMinHits, mfConstraintMinProfit,
                                                 mfConstraintMinHitRate, dtStartDate, dtEndDate, mlistSymbols.Count, nNumIterations, If(adDates Is Nothing, 0, adDates.Count), nNumRules, AddressOf Me.DisplayStatus)
            Catch ex As Exception
            End Try

            'NOW ALSO CAPTURES VEINPUTSALL AND SAVE TO CTRACKEDINPUTMODS LOCALLY
            Call CInputTracking.SaveTrackingStats(msPath, msName, veInputsAll, bLong)

            'save rule(s) to server for validation, if enabled
            Try
                ' Validation uploads need validation enabled, at least one validation data set and
                ' at least 25 symbols.
                If Me.mbTraining_EnableValidation AndAlso Me.mnNumValidationDataSets >= 1 AndAlso mlistSymbols.Count >= 25 Then
                    Dim oChrom As CChromosome
                    ' Only rules appended since nNumRulesStart are examined. If nNumRulesStart is
                    ' at or above nNumRules, the loop does nothing.
                    Dim nIndexFive = nNumRulesStart
                    For i = nIndexFive To nNumRules - 1
                        ' In combined-hits-up-to-exit mode the stored rule is used as it is, with
                        ' no re-evaluation.
                        If Me.mbCombineHits AndAlso Me.mbCombineUpToExit Then
                            oChrom = matGoodRules(i)
                        ElseIf matGoodRules(i).Hits >= 200 AndAlso matGoodRules(i).HitRate >= 80 AndAlso matGoodRules(i).Hits >= oDataSetAll.adDates.Length / 400 Then
                            ' Re-evaluation works on a new CChromosome built from the stored rule.
                            ' It is Reset and then scored against the full data set instead of the
                            ' training data.
                            oChrom = New CChromosome(matGoodRules(i))
                            oChrom.Reset()
                            ' The hit count from FindHits feeds CalculateFitnessByIndividual,
                            ' which uses the run's own date range.
                            Dim nRevisedFailedHits = FindHits(oChrom, Nothing, mbFilterInTrade,
                                                              True, oDataSetAll, nNumGenes, mbDontCare,
                                                              mnConstraintMinNumActiveGenes, mnDiscretization)

                            Call CalculateFitnessByIndividual(oChrom, Nothing, False, True, False, nRevisedFailedHits,
                                                             oDataSetAll, nNumGenes, mnECMaxPositions, True, dtStartDate,
                                                             dtEndDate)
                        Else
                            oChrom = Nothing
                        End If

                        ' Hits and hit rate are checked again on the chromosome that will be
                        ' uploaded, but the density test still uses the stored rule's hit count.
                        If oChrom IsNot Nothing AndAlso oChrom.Hits >= 200 AndAlso
                            oChrom.HitRate >= 80 AndAlso matGoodRules(i).Hits >= oDataSetAll.adDates.Length / 400 Then
                            ' The grid matching the direction goes with the rule, together with
                            ' the gene mapping and the merged gene statistics.
                            CGAServer.UploadHighQualityRuleToServer(bLong, oChrom, msPath, msName, sPeriody, mnFitnessType.ToString(),
                                                                    mnDataSetValidationMethod, mnNumValidationDataSets, mnValidationTrainingNumBars,
                                                                    mnValidateNumBars, dtStartDate, dtEndDate, mlistSymbols.Count, oDataSetAll.adDates.Length, mnDiscretization, oGeneMapping, veInputsAll,
                                                                    If(bLong, mafGridLong, mafGridShort))
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' Only exceptions accepted by the filter reach this point. Their managed and native
            ' stacks are logged together.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Matches the status-callback signature expected by the server call and re-raises each message
    ''' as the UpdateStatus event.
    ''' </summary>
    Private Sub DisplayStatus(ByVal sStatus As String)
        RaiseEvent UpdateStatus(sStatus)
    End Sub


    ''' <summary>
    ''' Runs one tuning step for this iteration and returns True when any working constraint
    ''' changed. The hit-rate modes step the HR minimum across either nStartIteration..nEndIteration
    ''' or the span since nLastReIter of length nReInitialize.
    ''' </summary>
    Public Function DoTuning(ByVal bLong As Boolean, ByVal nIteration As Integer, ByVal anNumRules() As Integer, ByVal oDataSetTrain As CGADataSet,
                             ByVal nStartIteration As Integer,
                             ByVal nEndIteration As Integer,
                             ByVal nLastReIter As Integer,
                             ByVal nReInitialize As Integer) As Boolean
        Dim sNativeStack As String = String.Empty

        Try
            Dim nTuningMode As enuTuningMode = enuTuningMode.enuRegular
            Dim bReSort As Boolean

            'IF THE TUNING ALGORITHM IS TUNING A SECOND CONSTRAINT, USE A DIFFERENT ALGORITHM
            If mbTuning_TuneHits AndAlso mbTuning_TuneHR Then
                nTuningMode = mnTuningMethod_HitsHR
            End If

            ' Any other mode value leaves bReSort False and changes nothing.
            Select Case nTuningMode
                Case enuTuningMode.enuRegular
                    bReSort = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)
                Case enuTuningMode.enuHitsHR
                    bReSort = DoTuning_HitsHR(bLong, nIteration, anNumRules, oDataSetTrain, nStartIteration, nEndIteration, nLastReIter, nReInitialize)
                Case enuTuningMode.enuHitsHRRatchet
                    bReSort = DoTuning_HitsHRRatchet(bLong, nIteration, anNumRules, oDataSetTrain, nStartIteration, nEndIteration, nLastReIter, nReInitialize)
            End Select

            ' After any constraint change, every chromosome in the population is Reset before the
            ' caller acts on the True result.
            If bReSort Then
                For Each oChrom In Me.matPopulation
                    oChrom.Reset()
                Next
            End If

            Return bReSort

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            ' When a logged exception occurs, the function ends with its default result, False.
            GoTo ExitProc
        End Try

ExitProc:
        Exit Function

    End Function

    ''' <summary>
    ''' Decides from rule-count growth whether to relax or tighten each enabled, tunable constraint.
    ''' Returns True if any constraint moved. Lowering reads the chromosome at twice
    ''' mnTuning_PopulationIndex; raising reads the chromosome at mnTuning_PopulationIndex.
    ''' </summary>
    Private Function DoTuning_Regular(ByVal bLong As Boolean,
                                      ByVal nIteration As Integer,
                                      ByVal anNumRules() As Integer,
                                      ByVal nLastReIter As Integer,
                                      ByVal oDataSetTrain As CGADataSet) As Boolean
        Static nCurrentIteration As Integer
        Dim fNewConstraint As Single
        Dim nNewConstraint As Integer
        Dim bReSort As Boolean

        'only want to start tuning after a certain number of iterations
        If nIteration < mnTuning_DeltaIterations Then Exit Function

        'exit if population isn't large enough (must be larger than 2 * PopulationIndex)
        If matPopulation.Length <= 2 * mnTuning_PopulationIndex Then Exit Function

        ' Worked example: with mnTuning_DeltaIterations 10 and nIteration 25, growth is
        ' anNumRules(24) - anNumRules(15). The guard above keeps the older index at 0 or more. The
        ' ElseIf branch below is taken whenever the growth is at least mnTuning_DeltaRules.
        If nIteration > 0 AndAlso anNumRules(nIteration - 1) > mnTuning_MinRulesFoundToEnableTuning Then
            'if # Rules found over the 'last X iterations' is below the delta, lower all constraints

            If anNumRules(nIteration - 1) - anNumRules(nIteration - mnTuning_DeltaIterations) < mnTuning_DeltaRules Then
                'lower constraint values
                nCurrentIteration = nIteration
                ' Each lowering is floored at the prior value and may drop by at most 1% per step.
                ' For example, current HR 60, candidate 50, prior 40 gives 60*0.99 = 59.4, not 50.
                If LowerTuningConstraint(nIteration, nLastReIter, "PPT", mbConstraintMinProfitEnabled, mbTuning_TunePPT,
                                         CSng(matPopulation(mnTuning_PopulationIndex * 2).Profit),
                                         mfPriorConstraintMinProfit,
                                         mfConstraintMinProfit * 0.99F, mfConstraintMinProfit) Then _
                   bReSort = True
                If LowerTuningConstraint(nIteration, nLastReIter, "HR", mbConstraintMinHitRateEnabled, mbTuning_TuneHR,
                                         matPopulation(mnTuning_PopulationIndex * 2).HitRate,
                                         mfPriorConstraintMinHitRate,
                                         mfConstraintMinHitRate * 0.99F, mfConstraintMinHitRate) Then _
                   bReSort = True
                If LowerTuningConstraint(nIteration, nLastReIter, "APR", mbConstraintMinAPREnabled, mbTuning_TuneAPR,
                                         CSng(matPopulation(mnTuning_PopulationIndex * 2).APR),
                                         mfPriorConstraintMinAPR,
                                         mfConstraintMinAPR * 0.99F, mfConstraintMinAPR) Then _
                   bReSort = True
                If LowerTuningConstraint(nIteration, nLastReIter, "EC", mbConstraintMinECEnabled, mbTuning_TuneEC,
                                         CSng(matPopulation(mnTuning_PopulationIndex * 2).EC),
                                         mfPriorConstraintMinEC,
                                         mfConstraintMinEC * 0.99F, mfConstraintMinEC) Then _
                   bReSort = True
                If LowerTuningConstraint(nIteration, nLastReIter, "Uniqueness", mbConstraintMinUniquenessEnabled, mbTuning_TuneUniqueness,
                                         matPopulation(mnTuning_PopulationIndex * 2).Uniqueness,
                                         mfPriorConstraintMinUniqueness,
                                         mfConstraintMinUniqueness * 0.99F, mfConstraintMinUniqueness) Then _
                   bReSort = True

                ' The candidate is the lowest hit count among the top 2*mnTuning_PopulationIndex
                ' chromosomes, scaled to full data by TuningCalcTopHits.
                If mbTuning_TuneHits Then
                    'Me must loop through the entire population to find the individual with the lowest # hits!
                    If TuningCalcTopHits(matPopulation, mnTuning_PopulationIndex * 2, oDataSetTrain, nNewConstraint) Then
                        ' Any candidate above 99% of the current minimum is pulled down to that
                        ' 99% value. Together with the same drop limit inside
                        ' LowerTuningConstraint, hits therefore fall by roughly 1% per step,
                        ' unless the prior floor stops them.
                        If CInt(Fix(mnConstraintMinHits * 0.99)) < nNewConstraint Then _
                          nNewConstraint = Fix(mnConstraintMinHits * 0.99) 'limit drop
                        ' fNewConstraint is a Single holder because the helper's ByRef parameter
                        ' is Single. It starts at the current value so that it is unchanged when
                        ' no drop happens.
                        fNewConstraint = mnConstraintMinHits
                        If LowerTuningConstraint(nIteration, nLastReIter, "Hits", mbConstraintMinHitsEnabled, mbTuning_TuneHits,
                                                 nNewConstraint, mnPriorConstraintMinHits,
                                                 CInt(Fix(mnConstraintMinHits * 0.99)), fNewConstraint) Then _
                         bReSort = True
                        ' Writes the result back to the Integer field through an implicit
                        ' conversion.
                        mnConstraintMinHits = fNewConstraint
                    End If
                End If

            ElseIf nIteration > 0 AndAlso anNumRules(nIteration - 1) > mnTuning_MinRulesFoundToEnableTuning AndAlso
                anNumRules(nIteration - 1) - anNumRules(nIteration - mnTuning_DeltaIterations) >= mnTuning_DeltaRules Then
                'if # Rules found over the 'last X iterations' is >= the delta, increase all the pop value constraints
                'to the values found in the population
                'raise constraint values

                If IncreaseTuningConstraint(nIteration, "PPT", mbConstraintMinProfitEnabled,
                                            mbTuning_TunePPT, matPopulation(mnTuning_PopulationIndex).Profit, mfConstraintMinProfit) Then
                    ' Raising has no step limit. Each working value jumps straight to the
                    ' chromosome's value whenever that value is higher.
                    bReSort = True
                End If
                If IncreaseTuningConstraint(nIteration, "HR", mbConstraintMinHitRateEnabled, mbTuning_TuneHR,
                                            matPopulation(mnTuning_PopulationIndex).HitRate, mfConstraintMinHitRate) Then
                    bReSort = True
                End If
                If IncreaseTuningConstraint(nIteration, "APR", mbConstraintMinAPREnabled, mbTuning_TuneAPR,
                                            matPopulation(mnTuning_PopulationIndex).APR, mfConstraintMinAPR) Then
                    bReSort = True
                End If
                If IncreaseTuningConstraint(nIteration, "EC", mbConstraintMinECEnabled, mbTuning_TuneEC,
                                            matPopulation(mnTuning_PopulationIndex).EC, mfConstraintMinEC) Then
                    bReSort = True
                End If
                If IncreaseTuningConstraint(nIteration, "Uniqueness", mbConstraintMinUniquenessEnabled, mbTuning_TuneUniqueness,
                                            matPopulation(mnTuning_PopulationIndex).Uniqueness,
                                            mfConstraintMinUniqueness) Then
                    bReSort = True
                End If
                If mbTuning_TuneHits Then
                    ' Only the top mnTuning_PopulationIndex chromosomes are scanned here, and any
                    ' increase in the candidate is accepted.
                    If TuningCalcTopHits(matPopulation, mnTuning_PopulationIndex, oDataSetTrain, nNewConstraint) Then
                        fNewConstraint = mnConstraintMinHits
                        If IncreaseTuningConstraint(nIteration, "Hits", mbConstraintMinHitsEnabled, mbTuning_TuneHits,
                                                    nNewConstraint,
                                                    fNewConstraint) Then
                            bReSort = True
                        End If
                        ' Same Single-to-Integer write-back as in the lowering branch.
                        mnConstraintMinHits = fNewConstraint
                    End If
                End If
            End If
        End If

        ' False whenever nothing moved, including the early exits for too few iterations or too
        ' small a population.
        Return bReSort

    End Function

    ''' <summary>
    ''' Lets the regular step handle every constraint except HR, then moves the HR minimum from its
    ''' prior value toward mnTuning_HRMax in equal increments as the iteration window progresses.
    ''' </summary>
    Private Function DoTuning_HitsHR(ByVal bLong As Boolean,
                                     ByVal nIteration As Integer,
                                     ByVal anNumRules() As Integer,
                                     ByVal oDataSetTrain As CGADataSet,
                                     ByVal nStartIteration As Integer,
                                     ByVal nEndIteration As Integer,
                                     ByVal nLastReIter As Integer,
                                     ByVal nReInitialize As Integer) As Boolean
        Dim bChanged As Boolean

        Try
            ' With HR tuning switched off, DoTuning_Regular leaves HR alone. Finally sets it back
            ' to True even if the regular step throws; DoTuning only chooses this mode when it was
            ' True.
            mbTuning_TuneHR = False
            bChanged = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)
        Finally
            mbTuning_TuneHR = True
        End Try

        ' No stepping takes place when the ceiling is already below the starting HR.
        If mnTuning_HRMax < mfPriorConstraintMinHitRate Then Return bChanged

        Dim fPctHRMinRange As Single
        If mbTuning_BasedOnReset Then
            ' The divisor reduces to nReInitialize, so progress is measured from the last
            ' re-initialization over one re-initialization period. A zero or negative length skips
            ' stepping.
            If nLastReIter + nReInitialize - nLastReIter <= 0 Then Return bChanged
            fPctHRMinRange = (nIteration - nLastReIter) / (nLastReIter + nReInitialize - nLastReIter)
        Else
            If nEndIteration - nStartIteration <= 0 Then Return bChanged
            fPctHRMinRange = (nIteration - nStartIteration) / (nEndIteration - nStartIteration)
        End If

        'calculate new hit rate min
        Dim fNewHRMin As Single = CInt(mfPriorConstraintMinHitRate + mnTuning_HRIncrement * Math.Floor(fPctHRMinRange * (1 + (mnTuning_HRMax - mfPriorConstraintMinHitRate) / mnTuning_HRIncrement)))
        ' The result is clamped between the prior value and 100.
        If fNewHRMin > 100 Then fNewHRMin = 100
        If fNewHRMin < mfPriorConstraintMinHitRate Then fNewHRMin = mfPriorConstraintMinHitRate

        'finally . . 
        If Not fNewHRMin = mfConstraintMinHitRate Then
            mfConstraintMinHitRate = fNewHRMin
            bChanged = True
        End If

        Return bChanged

    End Function

    ''' <summary>
    ''' Ratchet variant: the regular step may still lower HR. This method raises the floor that the
    ''' lowering respects (mfPriorConstraintMinHitRate), stepping it from
    ''' mfActualConstraintMinHitRate toward mnTuning_HRMax.
    ''' </summary>
    Private Function DoTuning_HitsHRRatchet(ByVal bLong As Boolean,
                                     ByVal nIteration As Integer,
                                     ByVal anNumRules() As Integer,
                                     ByVal oDataSetTrain As CGADataSet,
                                     ByVal nStartIteration As Integer,
                                     ByVal nEndIteration As Integer,
                                     ByVal nLastReIter As Integer,
                                     ByVal nReInitialize As Integer) As Boolean

        Dim bChanged As Boolean = DoTuning_Regular(bLong, nIteration, anNumRules, nLastReIter, oDataSetTrain)

        ' Uses the HR captured at load time as the fixed base, so repeated calls do not compound.
        If mnTuning_HRMax < mfActualConstraintMinHitRate Then Return bChanged

        Dim fPctHRMinRange As Single
        If mbTuning_BasedOnReset Then
            If nLastReIter + nReInitialize - nLastReIter <= 0 Then Return bChanged
            fPctHRMinRange = (nIteration - nLastReIter) / (nLastReIter + nReInitialize - nLastReIter)
        Else
            If nEndIteration - nStartIteration <= 0 Then Return bChanged
            fPctHRMinRange = (nIteration - nStartIteration) / (nEndIteration - nStartIteration)
        End If

        'calculate new hit rate min
        Dim fNewHRMin As Single = CInt(mfActualConstraintMinHitRate + mnTuning_HRIncrement * Math.Floor(fPctHRMinRange * (1 + (mnTuning_HRMax - mfActualConstraintMinHitRate) / mnTuning_HRIncrement)))
        If fNewHRMin > 100 Then fNewHRMin = 100
        If fNewHRMin < mfActualConstraintMinHitRate Then fNewHRMin = mfActualConstraintMinHitRate

        'finally . . 
        If Not fNewHRMin = mfPriorConstraintMinHitRate Then
            mfPriorConstraintMinHitRate = fNewHRMin
            If mfConstraintMinHitRate < fNewHRMin Then
                mfConstraintMinHitRate = fNewHRMin
            End If
            bChanged = True
        End If

        Return bChanged

    End Function

    ''' <summary>
    ''' Raises fCurrentConstraint to fNewConstraint when the constraint is enabled, tunable and the
    ''' new value is higher. There is no step size or upper limit.
    ''' </summary>
    Private Function IncreaseTuningConstraint(ByVal nIteration As Integer, ByVal sConstraint As String, ByVal bConstraintEnabled As Boolean,
                                             ByVal bTune As Boolean, ByVal fNewConstraint As Single, ByRef fCurrentConstraint As Single) _
                                                                                            As Boolean

        If bConstraintEnabled = False Then Return False
        If bTune = False Then Return False

        If fNewConstraint > fCurrentConstraint Then
            fCurrentConstraint = fNewConstraint
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Lowers fCurrentConstraint toward fNewConstraint, bounded below by fMinConstraint (the floor)
    ''' and by fLowestAllowedAdjustment (the largest permitted drop). Returns True only when the
    ''' value actually fell.
    ''' </summary>
    Private Function LowerTuningConstraint(ByVal nIteration As Integer, ByVal nLastReiter As Integer, ByVal sConstraint As String, ByVal bConstraintEnabled As Boolean,
                                            ByVal bTune As Boolean, ByVal fNewConstraint As Single,
                                            ByVal fMinConstraint As Single, ByVal fLowestAllowedAdjustment As Single,
                                            ByRef fCurrentConstraint As Single) _
                                                                                           As Boolean

        If bConstraintEnabled = False Then Return False
        If bTune = False Then Return False
        'If we change 100 to 0 when we're raising PPT (ie. things are working ok),
        'the 100 will end up returning into 0. Also, we can reset a couple others.
        'So, let's just never consider a 0 value OK
        If fNewConstraint <= 0 Then Return False

        ' The floor is applied first. A floor at or above the current value means no change.
        If fNewConstraint < fMinConstraint Then fNewConstraint = fMinConstraint
        If fNewConstraint > 0 AndAlso fNewConstraint < fCurrentConstraint Then
            'limit the size of the drop
            If fNewConstraint < fLowestAllowedAdjustment Then fNewConstraint = fLowestAllowedAdjustment
            fCurrentConstraint = fNewConstraint
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Finds a hit-count candidate from the first nIndex chromosomes and returns it through
    ''' nNumHits. The result is False when nIndex is 0 or the candidate ends up at 0.
    ''' </summary>
    Private Function TuningCalcTopHits(ByVal matPopulation() As CChromosome, ByVal nIndex As Integer,
                                       ByVal oDataSetTrain As CGADataSet, ByRef nNumHits As Integer) As Boolean
        nNumHits = 0
        'get min hits from the top of the population, starting with the first rule
        'that has valid constraints
        For i As Integer = 0 To nIndex - 1
            ' The first ConstraintsOK chromosome seeds the minimum. After that, any chromosome
            ' with fewer hits lowers it, whether or not it passes its constraints. Chromosomes
            ' before the first valid one are ignored.
            If (matPopulation(i).ConstraintsOK AndAlso nNumHits = 0) OrElse matPopulation(i).Hits < nNumHits Then
                nNumHits = matPopulation(i).Hits
            End If
        Next i
        ' Scales from sampled to full data by dividing by a positive sample ratio. For example,
        ' 120 hits at ratio 0.5 gives 240. Assigning to the Integer rounds the quotient.
        nNumHits = nNumHits / (If(oDataSetTrain.mfDataSampleRatio > 0, oDataSetTrain.mfDataSampleRatio, 1))
        ' An enabled maximum-hits constraint caps the candidate.
        If mbConstraintMaxHitsEnabled AndAlso nNumHits > mnConstraintMaxHits Then
            nNumHits = mnConstraintMaxHits
        End If

        Return nNumHits > 0
    End Function

    ''' <summary>
    ''' Puts back the values captured by LoadTunedConstraints. HR comes from
    ''' mfActualConstraintMinHitRate because the ratchet mode moves mfPriorConstraintMinHitRate
    ''' during a run.
    ''' </summary>
    Public Sub RestoreConstraints()
        Dim sNativeStack As String = String.Empty

        Try
            mfConstraintMinProfit = mfPriorConstraintMinProfit
            mfConstraintMinHitRate = mfActualConstraintMinHitRate
            mfConstraintMinEC = mfPriorConstraintMinEC
            mfConstraintMinAPR = mfPriorConstraintMinAPR
            mfConstraintMinUniqueness = mfPriorConstraintMinUniqueness
            mnConstraintMinHits = mnPriorConstraintMinHits
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Must run before tuning. It records the configured constraints as floors and, if requested,
    ''' replaces the working constraints with the values saved by SaveTunedConstraints.
    ''' </summary>
    Public Sub LoadTunedConstraints(ByVal bLoadPriorTunedValues As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            'Save current constraints into prior constraint values
            mfPriorConstraintMinProfit = mfConstraintMinProfit
            mfPriorConstraintMinHitRate = mfConstraintMinHitRate
            mfPriorConstraintMinEC = mfConstraintMinEC
            mfPriorConstraintMinAPR = mfConstraintMinAPR
            mfPriorConstraintMinUniqueness = mfConstraintMinUniqueness
            mnPriorConstraintMinHits = mnConstraintMinHits
            ' The actual HR is recorded once here and read by the ratchet mode and
            ' RestoreConstraints; none of the tuning methods changes it.
            mfActualConstraintMinHitRate = mfConstraintMinHitRate

            ' The prior values were recorded before this read, so the floors keep the configured
            ' values while tuning starts from the previously tuned ones.
            If bLoadPriorTunedValues Then
                'Load tuned constraint values (existing values tuned in a prior run)
                Using oIni As New CIni(Me.msPath, Me.msName)
                    mfConstraintMinProfit = oIni.LoadData("GASettings", "Tuning_Profit", mfConstraintMinProfit)
                    mfConstraintMinHitRate = oIni.LoadData("GASettings", "Tuning_HR", mfConstraintMinHitRate)
                    mfConstraintMinEC = oIni.LoadData("GASettings", "Tuning_EC", mfConstraintMinEC)
                    mfConstraintMinAPR = oIni.LoadData("GASettings", "Tuning_APR", mfConstraintMinAPR)
                    mfConstraintMinUniqueness = oIni.LoadData("GASettings", "Tuning_Uniqueness", mfConstraintMinUniqueness)
                    mnConstraintMinHits = oIni.LoadData("GASettings", "Tuning_Hits", mnConstraintMinHits)
                End Using
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the current working constraints under the same GASettings keys that
    ''' LoadTunedConstraints reads.
    ''' </summary>
    Public Sub SaveTunedConstraints()
        Dim sNativeStack As String = String.Empty

        Try
            'Save current constraint values (tuning them)
            Using oIni As New CIni(Me.msPath, Me.msName)
                oIni.SaveData("GASettings", "Tuning_Profit", mfConstraintMinProfit)
                oIni.SaveData("GASettings", "Tuning_HR", mfConstraintMinHitRate)
                oIni.SaveData("GASettings", "Tuning_EC", mfConstraintMinEC)
                oIni.SaveData("GASettings", "Tuning_APR", mfConstraintMinAPR)
                oIni.SaveData("GASettings", "Tuning_Uniqueness", mfConstraintMinUniqueness)
                oIni.SaveData("GASettings", "Tuning_Hits", mnConstraintMinHits)
            End Using
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Exponential moving average of the APR of the chromosome at mnTuning_PopulationIndex. The
    ''' Static accumulator keeps its value between calls on the same instance.
    ''' </summary>
    Public Function AvgPopulationAPR() As Single
        Static fAvgAPR As Single 'average APR locally here

        'calculate smoothed APR for the top of the population
        Dim fAPR As Single
        Dim sNativeStack As String = String.Empty

        Try
            fAPR = matPopulation(mnTuning_PopulationIndex).APR
            ' A zero average is treated as a first call and seeded with the current value, so the
            ' first result equals that value.
            If fAvgAPR = 0 Then fAvgAPR = fAPR 'first calling
            ' Worked example: with weight 0.95, an average of 10 and a new APR of 20 give 10*0.95
            ' + 20*0.05 = 10.5.
            fAvgAPR = fAvgAPR * 0.95F + fAPR * (1 - 0.95F)
            AvgPopulationAPR = fAvgAPR
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            GoTo ExitProc
        End Try

ExitProc:
        Exit Function
    End Function

    ''' <summary>
    ''' Same smoothing as AvgPopulationAPR, applied to the EC of the chromosome at
    ''' mnTuning_PopulationIndex, with its own Static accumulator.
    ''' </summary>
    Public Function AvgPopulationEC() As Single
        Static fAvgEC As Single 'average EC locally here

        'calculate smoothed EC for the top of the population
        Dim fEC As Single
        Dim sNativeStack As String = String.Empty

        Try
            fEC = matPopulation(mnTuning_PopulationIndex).EC
            If fAvgEC = 0 Then fAvgEC = fEC 'first calling
            fAvgEC = fAvgEC * 0.95F + fEC * (1 - 0.95F)
            AvgPopulationEC = fAvgEC
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            GoTo ExitProc
        End Try

ExitProc:
        Exit Function
    End Function

    ''' <summary>
    ''' Same smoothing applied to hit rate. An average that reaches exactly 0 is re-seeded on the
    ''' next call.
    ''' </summary>
    Public Function AvgPopulationHR() As Single
        Static fAvgHR As Single 'average HR locally here

        Dim fHR As Single
        Dim sNativeStack As String = String.Empty

        Try
            fHR = matPopulation(mnTuning_PopulationIndex).HitRate
            If fAvgHR = 0 Then fAvgHR = fHR 'first calling
            fAvgHR = fAvgHR * 0.95F + fHR * (1 - 0.95F)
            AvgPopulationHR = fAvgHR
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            GoTo ExitProc
        End Try

ExitProc:
        Exit Function
    End Function

End Class
