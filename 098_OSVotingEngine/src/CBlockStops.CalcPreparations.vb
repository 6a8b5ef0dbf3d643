' Prepares a strategy block's stop and entry-execution parameters before calculation, then turns
' entry signals into orders. Each stop or entry setting marked for optimization is either
' optimized over the backtest window or taken from results saved for the same periodicity,
' compression and backtest end date, and newly optimized values are saved back. The optimizer
' callbacks write every candidate straight into shared state: the stop object itself, or
' mtEntryExecution.afOptParam. GetEntryExecutionData, GetEntryExecutionTimeBoundaryData and
' CalcEntryOrder read afOptParam as PrepareEntryExecution leaves it. CalcEntryOrder simulates the
' chosen entry style, rewrites the signal mask and fills the order.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

Partial Public Class CBlockStops
	Inherits CStrategyBlockBase
#Region "Standard Methods for Calculations"
#Region "Preparations for Calculations"
	'**************************************************************************
	' Name:        PrepareStops
	' Description: Optimizes stop parameters if necessary.
	'**************************************************************************
	Private Function PrepareStops(ByVal oDP As CNSDPBase, _
								  ByVal oSymbol As INSSymbol, _
								  ByVal oResult As CVotingResultBase, _
								  ByVal tSettings As TypeAnalyzeSettings, _
								  ByVal bOptimize As Boolean, _
								  ByVal nPass As enuNeuralNetworkPass, _
								  ByVal anSig() As Integer, _
								  ByVal anLongScore() As Short, _
								  ByVal anShortScore() As Short, _
								  ByVal nNumSig As Integer, _
								  ByVal nBegBT As Integer, _
								  ByVal nLenBT As Integer, _
								  ByVal nBegFT As Integer, _
								  ByVal nLenFT As Integer, _
								  ByRef bDisable As Boolean, _
								  ByVal oSignals As CVotingSignalsBase) As Boolean
		Dim sPeriod As String = ""
		Dim bChanged, bAnyChanged As Boolean
		Dim i, nPctComplete, nLastPct As Integer
		Dim tStopInfo As TypeStopInfo
		Dim oStop As CStopBase
		Dim afParams() As Single
		Dim colResults As SortedList
		Dim afChangedParams() As Single
		Dim bLicensedAdvanced As Boolean
		Dim colOptParams As SortedList
		Dim bNeedsOptimization As Boolean

		' The advanced-strategy authorization is read once here and checked later only for stops
		' that would need optimizing.
		bLicensedAdvanced = goSecurity.AuthorizedRunAdvancedStrategies

        ' This first pass only decides whether stored results must be loaded, and it stops at the
        ' first enabled, optimizable stop that has parameters.
        With mcolStops
            For Each tStopInfo In mcolStops.Values
                If tStopInfo.bEnabled Then
                    If tStopInfo.bOptimize Then
                        If CType(tStopInfo.oStop, CPlottableBase).NumParameters > 0 Then
                            bNeedsOptimization = True
                            Exit For
                        End If
                    End If
                End If
            Next tStopInfo
        End With

        If bNeedsOptimization Then
            sPeriod = oDP.Period.DescriptionTL
            ' colResults is loaded only when such a stop exists and otherwise stays Nothing. The
            ' second loop reads it only under the same three conditions, so it is never read while
            ' unloaded.
            CStrategyBlockUtils.LoadResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, colResults)
        End If

        ' Holds every parameter set to be saved, keyed by stop name. Two optimized stops with the
        ' same Name would make SortedList.Add throw ArgumentException.
        colOptParams = New SortedList(mcolStops.Count)

        ' Index order is the SortedList key order, and the progress percentage below is based on
        ' this index.
        For i = 0 To mcolStops.Count - 1
            tStopInfo = CType(mcolStops.GetByIndex(i), TypeStopInfo)
            If tStopInfo.bEnabled Then
                oStop = tStopInfo.oStop
                ' Enabled stops start from their defaults, and stops that are not marked for
                ' optimization keep them.
                afParams = tStopInfo.afDefParam
                If tStopInfo.bOptimize Then
                    If CType(oStop, CPlottableBase).NumParameters > 0 Then
                        ' Without authorization the function leaves at once and returns False with
                        ' bDisable set. Nothing is saved, and stops later in the list do not get
                        ' new parameters.
                        If Not bLicensedAdvanced Then
                            bDisable = True
                            Exit Function
                        End If

                        If colResults.Contains(CType(oStop, CPlottableBase).Name) Then
                            afChangedParams = CType(colResults.Item(CType(oStop, CPlottableBase).Name), Single())
                            ' A stored set is used only if its length equals the current parameter
                            ' count. A count mismatch counts as "no stored result" and forces
                            ' optimization.
                            If afChangedParams.Length = CType(oStop, CPlottableBase).NumParameters Then
                                afParams = afChangedParams
                            Else
                                afParams = Nothing
                            End If
                        Else
                            afParams = Nothing
                        End If

                        ' After this block afParams always holds the optimized, default or stored
                        ' set, so SetStopParams never gets the Nothing assigned above unless
                        ' afDefParam is itself Nothing.
                        If bOptimize Or afParams Is Nothing Then
                            If nLenBT > 0 Then
                                ' VB's Or does not short-circuit, so OptimizeStop runs even when
                                ' bChanged is already True. bChanged reports only whether some
                                ' optimizer call returned True.
                                bChanged = bChanged Or OptimizeStop(tStopInfo, oDP, oSymbol, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                                colOptParams.Add(CType(oStop, CPlottableBase).Name, tStopInfo.afOptParam)
                                ' bAnyChanged is set whether or not the optimizer reported
                                ' success, so any optimization attempt triggers a save.
                                bAnyChanged = True
                                afParams = tStopInfo.afOptParam
                            Else
                                ' With an empty backtest window nothing can be optimized, so
                                ' defaults are used and nothing is added for saving.
                                afParams = tStopInfo.afDefParam
                            End If
                        Else
                            ' Stored sets are re-added so that the save writes the complete
                            ' current set, not only the stops optimized in this run.
                            colOptParams.Add(CType(oStop, CPlottableBase).Name, afParams)
                        End If
                    Else
                        afParams = tStopInfo.afDefParam
                    End If
                End If

                ' Disabled stops skip this and keep whatever parameters they already had.
                SetStopParams(oStop, afParams)
            End If

            If bChanged Then
                ' Example: with 3 stops, i=0 gives CInt(33.33)=33. Since 33 > 0 the message
                ' updates and nLastPct becomes 38. i=1 gives 67, which is greater than 38, so it
                ' updates again.
                nPctComplete = CInt((i + 1) / mcolStops.Count * 100)
                If nPctComplete Mod 5 = 0 Or nPctComplete > nLastPct Then
                    If nPass <> enuNeuralNetworkPass.enuAnalyze Then
                        goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                    Else
                        goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing {2} {3} ({4})%...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sPeriod, nPctComplete)
                    End If

                    nLastPct = nPctComplete + 5
                End If
            End If

            ' Runs for every stop, enabled or not, so the process keeps responding during long
            ' optimization runs.
            goProcess.DoEvents(False)
        Next i

        If bAnyChanged Then
            ' Saves colOptParams, which holds both freshly optimized and reused stored sets.
            CStrategyBlockUtils.SaveResults(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Stops", tSettings, colOptParams, oSignals, msStrategyDisplayName, goSecurity.AuthorizedDalrizaInternal)
        End If

        ' The caller learns only whether an optimization returned True, not whether stored values
        ' were applied.
        PrepareStops = bChanged
    End Function

    Private Function OptimizeStop(ByRef tStopInfo As TypeStopInfo, _
								  ByVal oDP As CNSDPBase, _
								  ByVal oSymbol As INSSymbol, _
								  ByVal anSig() As Integer, _
								  ByVal anLongScore() As Short, _
								  ByVal anShortScore() As Short, _
								  ByVal nStartRec As Integer, _
								  ByVal nNumRec As Integer) As Boolean
        Dim i As Integer
        Dim colOptimizeParams As New SortedList
        ' A scratch block holding just this stop lets the optimizer score the stop alone. Its
        ' exits are not cached and its entries are not used.
        Dim oStopBlock As New CBlockStops

        Try
            OptimizeStop = False

            Dim nEndRec As Integer = nStartRec + nNumRec
            ' The data is copied only through nEndRec (start plus length), so the optimization
            ' sees nothing past the backtest window.
            Dim oDPOT As COTDPBase = CType(CType(oDP, CDP).Copy(nEndRec), COTDPBase) 'Create a copy of the data

            oStopBlock.CacheExits = False
            oStopBlock.UseEntries = False

            ' The "Stop" entry is what StopOptimizator reads. It is the same object added to the
            ' scratch block, so each candidate written to it changes the stop under test.
            colOptimizeParams.Add("Stop", tStopInfo.oStop)
            oStopBlock.AddStop(tStopInfo.oStop)
            ' afOptParam is seeded with the defaults and must already be at least as long as
            ' afDefParam, or CopyTo throws.
            tStopInfo.afDefParam.CopyTo(tStopInfo.afOptParam, 0)

            If gtsOptimize.TraceInfo Then
                Trace.WriteLine(oSymbol.Symbol & " - " & msUniqueID & "(" & CInt(oDP.Periodicity).ToString & ", " & CInt(oDP.Compression).ToString & "): " & CType(tStopInfo.oStop, CPlottableBase).Name & ": Default parameters:")
                For i = 0 To CType(tStopInfo.oStop, CPlottableBase).NumParameters - 1
                    Trace.WriteLine("Param-" & i & " = " & tStopInfo.afDefParam(i))
                Next i
            End If

            ' Exhaustive search over afMinParam to afMaxParam in afIncParam steps, for the
            ' parameters flagged in abOptimize, scored by the exit execution's mnOptimizeBy. The
            ' result is read from afOptParam and the Boolean is returned.
            OptimizeStop = COptimizator.OptimizeMultiParamsExhaustive(oStopBlock, True, oDPOT, oSymbol, anSig, anLongScore, anShortScore, nEndRec, True, nStartRec, nNumRec, _
                mtExitExecution.mnOptimizeBy, tStopInfo.abOptimize, tStopInfo.afMinParam, tStopInfo.afMaxParam, _
                tStopInfo.afIncParam, tStopInfo.afDefParam, tStopInfo.afOptParam, CType(tStopInfo.oStop, CPlottableBase).NumParameters, _
                AddressOf StopOptimizator, colOptimizeParams)

            If gtsOptimize.TraceInfo Then
                Trace.WriteLine(CType(tStopInfo.oStop, CPlottableBase).Name & ": Optimized parameters (" & OptimizeStop.ToString() & "):")
                For i = 0 To CType(tStopInfo.oStop, CPlottableBase).NumParameters - 1
                    Trace.WriteLine("Param-" & i & " = " & tStopInfo.afOptParam(i))
                Next i
            End If
        Catch ex As Exception
            ' Exceptions are passed on to PrepareStops unchanged in type. No partial result is
            ' saved, because the save runs only after the loop completes.
            Throw ex
        End Try
    End Function

    Private Function StopOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        Dim i As Integer
        ' Optimizer callback: writes each candidate straight into the shared stop object, skipping
        ' list and Boolean parameters (no numeric range), and always reports success.
        Dim oStop As CStopBase = CType(oListArgs("Stop"), CStopBase)

        ' afParams is indexed by parameter position, so the optimizer's array must have at least
        ' NumParameters elements in the stop's own parameter order.
        For i = 0 To CType(oStop, CPlottableBase).NumParameters - 1
            If CType(oStop, CPlottableBase).ParameterType(i) <> enuParamType.enuParamTypeEnum And CType(oStop, CPlottableBase).ParameterType(i) <> enuParamType.enuParamTypeBoolean Then
                CType(oStop, CPlottableBase).ParameterValue(i) = afParams(i)
            End If
        Next i

        StopOptimizator = True
    End Function

    ''' <summary>
    ''' Same rule as StopOptimizator: list and Boolean parameters are never overwritten.
    ''' </summary>
    Private Sub SetStopParams(ByVal oStop As CStopBase, ByVal afParam() As Single)
        Dim i As Integer

        ' afParam must have at least NumParameters elements. PrepareStops guarantees this for
        ' stored sets through its length check.
        For i = 0 To CType(oStop, CPlottableBase).NumParameters - 1
            If CType(oStop, CPlottableBase).ParameterType(i) <> enuParamType.enuParamTypeEnum And CType(oStop, CPlottableBase).ParameterType(i) <> enuParamType.enuParamTypeBoolean Then
                CType(oStop, CPlottableBase).ParameterValue(i) = afParam(i)
            End If
        Next i
    End Sub

    '**************************************************************************
	' Name:        PrepareEntryExecution
	' Description: Optimizes entry execution parameters if necessary.
	'**************************************************************************
	Private Function PrepareEntryExecution(ByVal oDP As CNSDPBase, _
										   ByVal oSymbol As INSSymbol, _
										   ByVal oResult As CVotingResultBase, _
                                           ByVal tSettings As TypeAnalyzeSettings, _
                                           ByVal oProfitData As IProfitData, _
										   ByVal bOptimize As Boolean, _
										   ByVal nPass As enuNeuralNetworkPass, _
										   ByVal anSig() As Integer, _
										   ByVal anLongScore() As Short, _
										   ByVal anShortScore() As Short, _
										   ByVal nNumSig As Integer, _
										   ByVal nBegBT As Integer, _
										   ByVal nLenBT As Integer, _
										   ByVal nBegFT As Integer, _
										   ByVal nLenFT As Integer, _
										   ByVal oSignals As CVotingSignalsBase) As Boolean
        ' When entry execution is not marked for optimization, the defaults are always used,
        ' whatever bOptimize says.
        If mtEntryExecution.bOptimize Then
            Dim sPeriod As String = oDP.Period.DescriptionTL

            ' A forced run (bOptimize) or a failed load leads to optimization. When LoadResult
            ' succeeds, afOptParam is left as LoadResult set it and nothing is saved.
            If bOptimize Or Not CStrategyBlockUtils.LoadResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam) Then
                If nLenBT > 0 Then
                    If nPass <> enuNeuralNetworkPass.enuAnalyze Then
                        goProcess.ProcessMajor = String.Format("{0}: Collecting Samples...", oDP.Symbol)
                    Else
                        goProcess.ProcessMajor = String.Format("{0}: {1}: Optimizing entry execution {2} {3}...", oDP.Symbol, msStrategyDisplayName, msUniqueID, sPeriod)
                    End If

                    ' The function's result becomes True when optimization was forced or the
                    ' optimizer reported success.
                    bOptimize = bOptimize Or OptimizeEntry(oDP, oSymbol, oProfitData, anSig, anLongScore, anShortScore, nBegBT, nLenBT)
                    ' The result is saved even when the optimizer returned False, so the next run
                    ' will load it instead of optimizing again.
                    CStrategyBlockUtils.SaveResult(oResult, oDP.Periodicity, oDP.Compression, tSettings.dBTEndDate, "Entry", mtEntryExecution.msName, tSettings, mtEntryExecution.afOptParam)
                Else
                    ' With no backtest bars, defaults are copied in and nothing is saved, so the
                    ' next run will try loading or optimizing again.
                    mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
                End If
            End If
        Else
            mtEntryExecution.afDefParam.CopyTo(mtEntryExecution.afOptParam, 0)
        End If

        ' With bOptimize passed as True this returns True even if no optimization ran because
        ' nothing was marked for it.
        PrepareEntryExecution = bOptimize
    End Function

    Private Function OptimizeEntry(ByVal oDP As CNSDPBase, _
                                   ByVal oSymbol As INSSymbol, _
                                   ByVal oProfitData As IProfitData, _
								   ByVal anSig() As Integer, _
								   ByVal anLongScore() As Short, _
								   ByVal anShortScore() As Short, _
								   ByVal nStartRec As Integer, _
								   ByVal nNumRec As Integer) As Boolean
        Dim i As Integer
        Dim colOptimizeParams As New SortedList

        Try
            OptimizeEntry = False

            Dim nEndRec As Integer = nStartRec + nNumRec
            ' As with stops, the copy ends at nStartRec + nNumRec so that later bars cannot affect
            ' the score.
            Dim oDPOT As COTDPBase = CType(CType(oDP, CDP).Copy(nEndRec), COTDPBase) 'Create a copy of the data

            ' The optimizer's best set goes into this local array, kept apart from .afOptParam,
            ' which the callback overwrites with every candidate.
            Dim afOptParams(mtEntryExecution.mnNumParam - 1) As Single

            With mtEntryExecution
                If gtsOptimize.TraceInfo Then
                    Trace.WriteLine(oSymbol.Symbol & " - " & msUniqueID & "(" & CInt(oDP.Periodicity).ToString & ", " & CInt(oDP.Compression).ToString & "): " & .msName & ". Default parameters:")
                    For i = 0 To .mnNumParam - 1
                        Trace.WriteLine("Param-" & i & " = " & .afDefParam(i))
                    Next i
                End If

                ' Unlike OptimizeStop, the whole block (Me) is evaluated, because entry execution
                ' acts through this block's own mtEntryExecution.
                OptimizeEntry = COptimizator.OptimizeMultiParamsExhaustive(Me, True, oDPOT, oSymbol, anSig, anLongScore, anShortScore, nEndRec, True, nStartRec, nNumRec, _
                                                                           .mnOptimizeBy, .abOptimize, .afMinParam, .afMaxParam, _
                                                                           .afIncParam, .afDefParam, afOptParams, .mnNumParam, _
                                                                           AddressOf EntryOptimizator, colOptimizeParams)
                ' Copying after the search replaces the last candidate left by EntryOptimizator
                ' with the best set. Without this, afOptParam would keep whatever was tried last.
                afOptParams.CopyTo(.afOptParam, 0)

                If gtsOptimize.TraceInfo Then
                    Trace.WriteLine(.msName & " : Optimized parameters (" & OptimizeEntry.ToString() & "):")
                    For i = 0 To .mnNumParam - 1
                        Trace.WriteLine("Param-" & i & " = " & .afOptParam(i))
                    Next i
                End If
            End With
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Private Function EntryOptimizator(ByRef anSig() As Integer, ByRef nNumSig As Integer, ByVal oDP As CNSDPBase, _
									  ByVal nStartRec As Integer, ByVal nNumRec As Integer, _
									  ByVal oListArgs As SortedList, ByVal afParams() As Single) As Boolean
        Dim i As Integer

        With mtEntryExecution
            ' Unlike StopOptimizator, every position is copied, including list and Boolean
            ' parameters. .afOptParam must hold at least mnNumParam entries.
            For i = 0 To .mnNumParam - 1
                .afOptParam(i) = afParams(i)
            Next i
        End With

        EntryOptimizator = True
    End Function

    Private Function GetEntryExecutionData(ByVal oDP As CNSDPBase, _
                                           ByRef afHighHigh() As Single, _
										   ByRef afLowLow() As Single, ByRef nTimeLimit As Integer) As Boolean
        Dim afFilterParams() As Single
        Dim bByVal As Boolean
        Dim nNumBars As Integer

        ' Positions 2 and 3 of afOptParam are the lookback bar count and the time limit, so
        ' afOptParam needs at least four entries here. CInt rounds half to even: 2.5 becomes 2.
        nNumBars = CInt(mtEntryExecution.afOptParam(2))
        nTimeLimit = CInt(mtEntryExecution.afOptParam(3))

        ' Both indicators get the same lookback. The highest high feeds long stop entries and
        ' short limit entries, and the lowest low the reverse, in CalcEntryOrder.
        Dim oEnt As CIndicatorBase = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators("Highest High Price")))
        CType(oEnt, CPlottableBase).ParameterValue(0) = nNumBars

        ' A failure or an empty result on either indicator returns False. nTimeLimit is set
        ' anyway, and afHighHigh may already be filled when the lowest low fails.
        If Not oEnt.GetEntryFilterData(oDP, goIndiLib, afHighHigh, afFilterParams, bByVal) Then
            GetEntryExecutionData = False
        ElseIf afHighHigh Is Nothing Then
            GetEntryExecutionData = False
        Else
            Dim oExit As CIndicatorBase = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators("Lowest Low Price")))
            CType(oExit, CPlottableBase).ParameterValue(0) = nNumBars
            If Not oExit.GetEntryFilterData(oDP, goIndiLib, afLowLow, afFilterParams, bByVal) Then
                GetEntryExecutionData = False
            ElseIf afLowLow Is Nothing Then
                GetEntryExecutionData = False
            Else
                GetEntryExecutionData = True
            End If
        End If
    End Function

    Private Sub GetEntryExecutionTimeBoundaryData(ByVal oDP As CNSDPBase, _
                                                  ByRef adDate() As Date, _
                                                  ByRef oTP As INSTradePeriodPC, _
												  ByRef nMinsAfterOpen As Integer, ByRef nMinsBeforeClose As Integer)
        adDate = oDP.ArrDate
        oTP = CType(oDP, COTDPBase).TradePeriodPC

        ' An empty parameter array means no time boundary: 0 minutes after the open and 0 before
        ' the close. Otherwise positions 0 and 1 are used.
        If mtEntryExecution.afOptParam.Length = 0 Then
            nMinsAfterOpen = 0
            nMinsBeforeClose = 0
        Else
            nMinsAfterOpen = CInt(mtEntryExecution.afOptParam(0))
            nMinsBeforeClose = CInt(mtEntryExecution.afOptParam(1))
        End If
    End Sub

    ''' <summary>
    ''' Works out one entry for the signal at nSigRec as of bar nRec within a range ending at nEnd.
    ''' It returns True when the entry filled or was forced out, and fills oOrder, nEntryRec and
    ''' nOrderType, and it rewrites anSig.
    ''' </summary>
    Private Function CalcEntryOrder(ByVal bLong As Boolean, _
									ByVal oDP As CNSDPBase, _
									ByVal afHighHigh() As Single, _
									ByVal afLowLow() As Single, _
									ByVal nTimeLimit As Integer, _
									ByVal anScore() As Short, _
									ByVal anSig() As Integer, _
									ByVal nRec As Integer, ByVal nOrigRec As Integer, _
									ByVal nEnd As Integer, ByVal nOrigEnd As Integer, _
									ByVal nSigRec As Integer, ByVal nOrigSigRec As Integer, _
									ByVal bMechanicalExits As Boolean, _
                                    ByVal nEntryExecution As enumEntryExecution, _
                                    ByVal bSetEntryPriceOnly As Boolean, _
									ByRef nEntryRec As Integer, ByRef bExecuted As Boolean, ByRef nOrderType As Integer, ByRef oOrder As COrderStrategy) As Boolean

        Dim fFillValue As Single
        Dim bExited As Boolean
        Dim oDataProvider As CNSDPBase
        Dim oDPOT As COTDPBase
        Dim nRecValue As Integer
        Dim fStopValue As Single
        Dim i As Integer
        Dim nStartRec, nEndRec, nEntryLie, nPriceRec As Integer
        Dim adDate1, adDate2 As Date
        Dim axTemp(0) As Single
        Dim nExecution As enumEntryExecution

        ' bExecuted starts False, so any early return below reports "not executed" to the caller.
        bExecuted = False

        ' For a calculated period the prices come from the base-period provider. Records are
        ' mapped across by close date, and the Base variables (nStartRec, nEndRec, nEntryLie) are
        ' base-provider indexes.
        If oDP.Period.Calculated Then
            oDPOT = CType(oDP, COTDPBase)
            ' Until nRec is the last record of its date the order is not worked out: returns
            ' False.
            nRecValue = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPOT, nRec)
            If nRec < nRecValue Then
                CalcEntryOrder = False
                Exit Function
            End If

            ' The base periodicity and compression provider. Without it no prices can be looked
            ' up.
            oDataProvider = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oDataProvider Is Nothing Then
                CalcEntryOrder = False
                Exit Function
            End If

            nRecValue = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPOT, nSigRec)
            If nRecValue < 0 Then
                CalcEntryOrder = False
                Exit Function
            Else
                adDate1 = oDP.CloseDate(nRecValue)
                ' nEntryLie is the base record that holds the signal's close date. It must exist
                ' and lie inside the base data.
                nEntryLie = oDataProvider.FindRecordByDate(adDate1)
                If nEntryLie < 0 Then
                    CalcEntryOrder = False
                    Exit Function
                ElseIf nEntryLie > oDataProvider.NumRec - 1 Then
                    CalcEntryOrder = False
                    Exit Function
                End If
            End If

            adDate2 = oDP.CloseDate(nRec)
            ' nStartRec and nEndRec map the current bar and the range end onto base records. A
            ' date the base data lacks aborts with False.
            nStartRec = oDataProvider.FindRecordByDate(adDate2)
            If nStartRec < 0 Then
                CalcEntryOrder = False
                Exit Function
            End If

            nEndRec = oDataProvider.FindRecordByDate(oDP.CloseDate(nEnd))
            If nEndRec < 0 Then
                CalcEntryOrder = False
                Exit Function
            End If

            ' With scores present a calculated period always takes the market-on-open branch. The
            ' requested style is then applied only for the price, through the recursive call in
            ' that branch.
            If anScore Is Nothing Then
                nExecution = nEntryExecution
            Else
                nExecution = enumEntryExecution.enuMarketOnOpen
            End If
        Else
            ' On a native period all indexes refer to oDP directly, and nEntryLie is simply the
            ' signal bar.
            oDataProvider = oDP
            nStartRec = nRec
            nEntryLie = nSigRec
            nExecution = nEntryExecution
            nEndRec = nEnd
        End If

        Select Case nExecution
            Case enumEntryExecution.enuMarketOnClose
                ' If no bar follows the signal in range, or the signal is at the last base record,
                ' the trade is opened and closed at the range end at the close of nEndRec.
                If nSigRec + 1 > nEnd OrElse nEntryLie >= oDataProvider.NumRec - 1 Then
                    nEntryRec = nEnd
                    oOrder.dEntryDate = oDataProvider.Date(nEndRec)
                    oOrder.dExitDate = oDataProvider.Date(nEndRec)
                    oOrder.fExitValue = oDataProvider.Close(nEndRec)
                    nOrderType = modSignals.SIG_ORDER_MARKETONOPEN

                    bExited = True
                Else
                    ' Otherwise the fill is on the next bar. The price is still the close of the
                    ' signal bar (nEntryLie) set below, and the date is the next base record.
                    nEntryRec = nSigRec + 1
                    oOrder.dEntryDate = oDataProvider.Date(nEntryLie + 1)
                    nOrderType = modSignals.SIG_ORDER_MARKETONCLOSE
                    bExecuted = True
                End If

                oOrder.fEntryValue = oDataProvider.Close(nEntryLie)
                oOrder.fEntryPairPrice1 = oDataProvider.PairPrice1(enuPrice.enuClose, oDataProvider.Date(nEntryLie))
                oOrder.fEntryPairPrice2 = oDataProvider.PairPrice2(enuPrice.enuClose, oDataProvider.Date(nEntryLie))

            Case enumEntryExecution.enuMarketOnOpen
                ' If there is no bar after nRec, entry and exit both fall on nEnd. Otherwise entry
                ' is the bar after the current one.
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = modSignals.SIG_ORDER_MARKETONOPEN

                    bExited = True
                Else
                    nEntryRec = nRec + 1
                    nOrderType = modSignals.SIG_ORDER_MARKETONOPEN
                    bExecuted = True
                End If

                If oDP.Period.Calculated Then
                    ' The price comes from the base bar after the signal's base bar (nEntryLie+1).
                    ' If that is past nEndRec it is clamped there, and the trade counts as exited,
                    ' not executed.
                    If nEntryExecution = enumEntryExecution.enuMarketOnOpen OrElse nEntryExecution = enumEntryExecution.enuMarketOnClose Then
                        nPriceRec = nEntryLie + 1
                        If nPriceRec < 0 Then
                            CalcEntryOrder = False
                            Exit Function
                        End If
                        If nPriceRec > nEndRec Then
                            nPriceRec = nEndRec
                            bExecuted = False
                            bExited = True
                        End If
                        If nEntryExecution = enumEntryExecution.enuMarketOnOpen Then
                            oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                        Else
                            oOrder.fEntryValue = oDataProvider.Close(nPriceRec)
                        End If
                        oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                        If bExited Then
                            oOrder.dExitDate = oDataProvider.Date(nEndRec)
                            oOrder.fExitValue = oDataProvider.Close(nEndRec)
                        End If
                        ' The pair prices are taken at the open even when the requested style was
                        ' market-on-close.
                        oOrder.fEntryPairPrice1 = oDataProvider.PairPrice1(enuPrice.enuOpen, oDataProvider.Date(nPriceRec))
                        oOrder.fEntryPairPrice2 = oDataProvider.PairPrice2(enuPrice.enuOpen, oDataProvider.Date(nPriceRec))
                    Else
                        ' Other styles are priced by calling this function again with no scores
                        ' and bSetEntryPriceOnly=True. That call changes only oOrder's price and
                        ' date, and this call keeps its own entry record and order type.
                        CalcEntryOrder(bLong, oDP, afHighHigh, afLowLow, nTimeLimit, Nothing, anSig, _
                            nRec, nOrigRec, nEnd, nOrigEnd, _
                            nSigRec, nOrigSigRec, _
                            bMechanicalExits, nEntryExecution, True, Nothing, Nothing, Nothing, oOrder)
                    End If
                Else
                    ' On a native period the entry price is the open of nEntryRec. When exited,
                    ' nEntryRec is nEnd.
                    nPriceRec = nEntryRec
                    oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                    oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                    If bExited Then
                        oOrder.dExitDate = oDataProvider.Date(nEndRec)
                        oOrder.fExitValue = oDataProvider.Close(nEndRec)
                    End If
                    oOrder.fEntryPairPrice1 = oDataProvider.PairPrice1(enuPrice.enuOpen, oDataProvider.Date(nPriceRec))
                    oOrder.fEntryPairPrice2 = oDataProvider.PairPrice2(enuPrice.enuOpen, oDataProvider.Date(nPriceRec))
                End If

            Case enumEntryExecution.enuMarketRange
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = modSignals.SIG_ORDER_MARKETONOPEN

                    bExited = True
                ElseIf (anSig(nOrigRec) And (modSignals.SIG_ORDER_EXIT_LONG Or modSignals.SIG_ORDER_EXIT_SHORT)) = 0 Then
                    ' nRec and nStartRec are ByVal copies, so moving them forward affects only
                    ' this call. Each call tests just the one following bar.
                    nRec += 1
                    nStartRec += 1
                    If nStartRec > nEndRec Then
                        nStartRec = nEndRec
                    End If
                    If bLong Then
                        ' The stop level is fixed at the signal: the N-bar highest high for longs
                        ' and the lowest low for shorts.
                        fStopValue = afHighHigh(nOrigSigRec)
                    Else
                        fStopValue = afLowLow(nOrigSigRec)
                    End If
                    ' CheckStopMarketOrder gives the execution flag and fFillValue from the bar's
                    ' open, high and low.
                    bExecuted = CheckStopMarketOrder(bLong, fStopValue, oDataProvider.Open(nStartRec), oDataProvider.High(nStartRec), oDataProvider.Low(nStartRec), fFillValue)
                    If bExecuted Then
                        nEntryRec = nRec
                        nOrderType = modSignals.SIG_ORDER_STOPMARKET
                        ' On a calculated period the fill price is the open of the following base
                        ' record, not the stop fill value.
                        If oDP.Period.Calculated Then
                            nPriceRec = nStartRec + 1
                            If nPriceRec < 0 OrElse nPriceRec >= oDataProvider.NumRec Then
                                CalcEntryOrder = False
                                Exit Function
                            End If
                            oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                            oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                        Else
                            oOrder.fEntryValue = fFillValue
                            oOrder.dEntryDate = oDataProvider.Date(nEntryRec)
                        End If
                    ElseIf nRec >= nEnd Or nRec - nSigRec >= nTimeLimit Then
                        nEntryRec = nRec
                        bExited = True
                    End If
                Else
                    bExecuted = False
                End If

            Case enumEntryExecution.enuLimitRange
                If nRec + 1 > nEnd Then
                    nEntryRec = nEnd
                    nOrderType = modSignals.SIG_ORDER_MARKETONOPEN

                    bExited = True
                Else
                    ' Unlike market range, the bar is advanced before the exit-flag check, though
                    ' the advanced values matter only when the limit is tested.
                    nRec += 1
                    nStartRec += 1
                    If nStartRec > nEndRec Then
                        nStartRec = nEndRec
                    End If
                    If (anSig(nOrigRec) And (modSignals.SIG_ORDER_EXIT_LONG Or modSignals.SIG_ORDER_EXIT_SHORT)) = 0 Then
                        If bLong Then
                            ' The limit is the reverse of the stop case: buy at the lowest low,
                            ' sell at the highest high.
                            fStopValue = afLowLow(nOrigSigRec)
                        Else
                            fStopValue = afHighHigh(nOrigSigRec)
                        End If
                        bExecuted = CheckLimitOrder(bLong, fStopValue, oDataProvider.Open(nStartRec), oDataProvider.High(nStartRec), oDataProvider.Low(nStartRec), fFillValue)
                        If bExecuted Then
                            nEntryRec = nRec
                            nOrderType = modSignals.SIG_ORDER_LIMITRANGE
                            If oDP.Period.Calculated Then
                                nPriceRec = nStartRec + 1
                                If nPriceRec < 0 OrElse nPriceRec >= oDataProvider.NumRec Then
                                    CalcEntryOrder = False
                                    Exit Function
                                End If
                                oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                                oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                            Else
                                oOrder.fEntryValue = fFillValue
                                oOrder.dEntryDate = oDataProvider.Date(nEntryRec)
                            End If
                        ElseIf nRec >= nEnd Or nRec - nSigRec >= nTimeLimit Then
                            nEntryRec = nRec
                            bExited = True
                        End If
                    Else
                        bExecuted = False
                    End If
                End If

            Case enumEntryExecution.enuSWLevel
                Dim anSWChangeUp(), anSWChangeDn() As Integer
                Dim afSWHighValue(), afSWLowValue() As Single
                Dim oCalculations As CCalculationsBase

                ' Long-term pivot-point data: index 0 is the up-change flags, 1 the swing highs, 2
                ' the down-change flags and 3 the swing lows.
                oCalculations = CType(oDataProvider, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, enuTerm.enuTermLong, axTemp)
                anSWChangeUp = oCalculations.ArrayIntegerData(0)
                afSWHighValue = oCalculations.ArraySingleData(1)
                anSWChangeDn = oCalculations.ArrayIntegerData(2)
                afSWLowValue = oCalculations.ArraySingleData(3)

                If bLong Then
                    ' Long: fills at the swing high only when a swing change is flagged at nSigRec
                    ' and that level lies inside the high-low range of bar nEntryLie. Otherwise it
                    ' fills at that bar's close.
                    If anSWChangeUp(nSigRec) = 1 And afSWHighValue(nSigRec) <= oDataProvider.High(nEntryLie) And afSWHighValue(nSigRec) >= oDataProvider.Low(nEntryLie) Then
                        If oDP.Period.Calculated Then
                            nPriceRec = nStartRec + 1
                            If nPriceRec < 0 OrElse nPriceRec >= oDataProvider.NumRec Then
                                CalcEntryOrder = False
                                Exit Function
                            End If
                            oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                            oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                        Else
                            oOrder.fEntryValue = afSWHighValue(nSigRec)
                            oOrder.dEntryDate = oDataProvider.Date(nSigRec)
                        End If
                    Else
                        oOrder.fEntryValue = oDataProvider.Close(nEntryLie)
                        oOrder.dEntryDate = oDataProvider.Date(nEntryLie)
                    End If
                Else
                    If anSWChangeDn(nSigRec) = 1 And afSWLowValue(nSigRec) <= oDataProvider.High(nEntryLie) And afSWLowValue(nSigRec) >= oDataProvider.Low(nEntryLie) Then
                        If oDP.Period.Calculated Then
                            nPriceRec = nStartRec + 1
                            If nPriceRec < 0 OrElse nPriceRec >= oDataProvider.NumRec Then
                                CalcEntryOrder = False
                                Exit Function
                            End If
                            oOrder.fEntryValue = oDataProvider.Open(nPriceRec)
                            oOrder.dEntryDate = oDataProvider.Date(nPriceRec)
                        Else
                            oOrder.fEntryValue = afSWLowValue(nSigRec)
                            oOrder.dEntryDate = oDataProvider.Date(nSigRec)
                        End If
                    Else
                        oOrder.fEntryValue = oDataProvider.Close(nEntryLie)
                        oOrder.dEntryDate = oDataProvider.Date(nEntryLie)
                    End If
                End If

                ' Swing-level entries always execute, on the signal bar itself, labelled as
                ' market-on-close.
                nOrderType = modSignals.SIG_ORDER_MARKETONCLOSE
                nEntryRec = nSigRec
                bExecuted = True

            Case Else
                ' Any other execution value produces no order and leaves anSig and oOrder
                ' unchanged.
                Return False
        End Select

        ' Used by the recursive call above, which must not edit signals or order fields beyond the
        ' price.
        If bSetEntryPriceOnly Then
            Return bExecuted
        End If

        ' stop was not executed within the range, we got to the end of range
        If Not bExecuted And nRec >= nEnd Then
            nEntryRec = nEnd
            nOrderType = modSignals.SIG_ORDER_MARKETONOPEN
            ' The forced entry at the range end is priced at the close of nStartRec, which by then
            ' may have been clamped to nEndRec.
            oOrder.fEntryValue = oDataProvider.Close(nStartRec)
            oOrder.dEntryDate = oDataProvider.Date(nStartRec)
            oOrder.fEntryPairPrice1 = oDataProvider.PairPrice1(enuPrice.enuClose, oDataProvider.Date(nStartRec))
            oOrder.fEntryPairPrice2 = oDataProvider.PairPrice2(enuPrice.enuClose, oDataProvider.Date(nStartRec))
        End If

        If bExecuted Or bExited Then
            ' Signals between the signal bar and the fill are erased. Example: nSigRec=10 and
            ' nEntryRec=13 clears 11 through 13. With nEntryRec=nSigRec the loop is empty.
            For i = nSigRec + 1 To nEntryRec
                anSig(i) = 0
            Next i
            ' The entry flag and order type are added only if the entry bar has no enter or exit
            ' flag. After the clearing above this can fail only when nEntryRec equals nSigRec.
            If (anSig(nEntryRec) And (modSignals.SIG_ORDER_ENTER_LONG Or modSignals.SIG_ORDER_ENTER_SHORT Or modSignals.SIG_ORDER_EXIT_LONG Or modSignals.SIG_ORDER_EXIT_SHORT)) = 0 Then
                If bLong Then
                    anSig(nEntryRec) = anSig(nEntryRec) Or modSignals.SIG_ORDER_ENTER_LONG Or nOrderType
                Else
                    anSig(nEntryRec) = anSig(nEntryRec) Or modSignals.SIG_ORDER_ENTER_SHORT Or nOrderType
                End If
            End If

            ' nADV is filled only if the score array reaches the signal bar.
            If Not anScore Is Nothing Then
                If anScore.Length > nSigRec Then
                    oOrder.nADV = anScore(nSigRec)
                End If
            End If
            oOrder.sSource = msUniqueID
            oOrder.bLong = bLong
            oOrder.nSigEntryRec = nSigRec
            oOrder.dSigEntryDate = oDP.Date(nSigRec)
            oOrder.nSigEntryMask = anSig(nSigRec)
            oOrder.nEntryRec = nEntryRec
            ' A market-on-close order keeps that label even when it was forced to a market-on-open
            ' entry at the range end.
            If nExecution = enumEntryExecution.enuMarketOnClose Then
                oOrder.nEntryExecution = modSignals.SIG_ORDER_MARKETONCLOSE
            Else
                oOrder.nEntryExecution = nOrderType
            End If

            ' A trade that exited in the same step gets the matching exit flag plus the
            ' not-triggered flag on its entry bar. nEntryMask is read after these flags are added.
            If bExited AndAlso (anSig(nEntryRec) And (modSignals.SIG_ORDER_ENTER_LONG Or modSignals.SIG_ORDER_ENTER_SHORT)) <> 0 Then
                If bLong Then
                    anSig(nEntryRec) = anSig(nEntryRec) Or modSignals.SIG_XLONG
                Else
                    anSig(nEntryRec) = anSig(nEntryRec) Or modSignals.SIG_XSHORT
                End If
                anSig(nEntryRec) = anSig(nEntryRec) Or modSignals.SIG_NONETRIGGERED
            End If
            oOrder.nEntryMask = anSig(nEntryRec)

            ' Margin and exchange rate are computed at the signal's base record on calculated
            ' periods and at the entry record otherwise. Pair-trader providers skip this step.
            If Not oDataProvider.IsPairTrader Then
                If oDP.Period.Calculated Then
                    nPriceRec = nEntryLie
                    If nPriceRec < 0 Then
                        CalcEntryOrder = False
                        Exit Function
                    End If
                Else
                    nPriceRec = nEntryRec
                End If
                oDataProvider.ProfitData.Calculate(nPriceRec, oOrder.fEntryValue, nPriceRec, oOrder.fEntryValue)
                oOrder.fMargin = CSng(oDataProvider.ProfitData.Margin)
                oOrder.fEntryExchangeRate = CSng(oDataProvider.ProfitData.ExchangeRate)
            End If
        End If

        ' bMechanical is set even when nothing was executed or exited, for every path except early
        ' returns and the unknown-style branch.
        oOrder.bMechanical = MechanicalExits()

        Return bExecuted Or bExited
    End Function

#End Region
#End Region
End Class
