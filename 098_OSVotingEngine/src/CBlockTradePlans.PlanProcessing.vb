' Runs a long or short trade plan over price records for one signal and writes the outcome back as
' signal bits, order details and APR figures. ApplyPlan picks the plan, fills a CTradePlanData
' with its inputs and calls ProcessPlan. ProcessPlan walks the plan's steps recursively: each pass
' uses ProcessConditions to find the first virtual or order condition that fires, advances the
' step and resumes from the bar where it fired. When nothing fires or the records run out,
' ProcessPlan liquidates open positions or records pending orders, and computes trade statistics
' per position. ApplyPlan then turns the collected orders, positions and exit codes into flags in
' anSig and fields of oOrder, and ResetPlan returns the plan objects to their unstarted state. All
' per-run state travels in the one CTradePlanData instance shared by these methods.
Imports EldeLin
Imports EldeLin.Base
Imports OSUtility
Imports OSUtility.TradeStats
Imports MiviVio
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Partial Public Class CBlockTradePlans
    Inherits EldeLin.CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Returns False when nStartRec is not positive, when no base plan exists for the direction, or
    ''' when no trade plan could be obtained. A cancellation found later, while processing, still
    ''' returns True, because the result reads the local flag set before ProcessPlan runs. fAPRNet
    ''' and fAPRGross are written only when positions were processed and their weighted exposure is
    ''' nonzero; otherwise they keep the caller's values.
    ''' </summary>
    Private Function ApplyPlan(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oOTDP As COTDPBase, ByVal anTBO As Int32(), ByVal anLongScore As Int16(), ByVal anShortScore As Int16(), ByVal anSig As Int32(), ByVal nStartRec As Int32, ByVal nEndRec As Int32, ByVal nSigRec As Int32, ByVal sStrategyName As String, ByVal tCommissions As TypeTradeCommissions, ByRef oOrder As COrderStrategy, ByVal nNumBarsPerYear As Integer, ByVal bMechanicalExits As Boolean, ByVal oTemplate As ITradePlanTemplate, ByVal sUniqueID As String, ByRef fAPRNet As Single, ByRef fAPRGross As Single) As Boolean

        Dim oData As New CTradePlanData
        Dim bHasPositionsProcessed As Boolean
        Dim nExecution As Int32
        Dim nExitSig As Int32

        Dim fExposure As Single
        Dim fPositionExposure As Single
        Dim fTotalExposure As Single
        Dim fTotalAPR_N As Single
        Dim fTotalAPR_G As Single
        Dim bAnyPosition As Boolean
        Dim bCancelledEntry As Boolean

        ' Records at 0 and below are rejected before any plan is touched, so oOrder and anSig stay
        ' unchanged.
        If nStartRec <= 0 Then
            Return False
        End If

        If bLong Then
            oData.oBasePlan = moBaseTemplate.LongPlan
        Else
            oData.oBasePlan = moBaseTemplate.ShortPlan
        End If

        ' Without a base plan there is nothing to run or reset, so the method leaves oOrder and
        ' anSig untouched.
        If oData.oBasePlan Is Nothing Then
            Return False
        Else
            ' Option plans with option-space search get a plan built by the manager for the start
            ' record; every other target uses the direction's plan from oTemplate directly.
            If oData.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions AndAlso oData.oBasePlan.OptionSearchSettings.SearchOptionSpace Then
                oData.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, nStartRec, bLong, 100.0F, False, False)
            Else
                If bLong Then
                    oData.oTradePlan = oTemplate.LongPlan
                Else
                    oData.oTradePlan = oTemplate.ShortPlan
                End If
            End If
            ' A missing plan marks the entry as cancelled. oStrategyOrder is then never created,
            ' so the cancellation branch below skips its signal marking, and ResetPlan returns at
            ' once on the Nothing plan.
            bCancelledEntry = oData.oTradePlan Is Nothing

            If bCancelledEntry Then
                oData.bCancelledEntry = True
            Else
                ' Spread plans are prepared by the manager and scaled by the second pair weight at
                ' the start record before processing begins.
                If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
                    moTradePlanMgr.CreateSpreadPlan(oData.oTradePlan, False)
                    oData.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(nStartRec))
                End If
                oData.oTradePlan.InitialQuantity = 1
                oData.oStrategyOrder = New COrderStrategy
                oData.colPositions = New SortedList(Of Integer, CTradePlanPosition)
                oData.colOptionData = New SortedList(Of Integer, EldeLin.IOptionContract)

                ' Every input that ProcessPlan and its helpers need is copied into oData; nRec
                ' starts equal to nStartRec, and both move forward as steps fire.
                oData.oDP = oDP
                oData.oOTDP = oOTDP
                oData.nSigRec = nSigRec
                oData.nStartRec = nStartRec
                oData.nRec = nStartRec
                oData.nEndRec = nEndRec
                oData.anLongScore = anLongScore
                oData.anShortScore = anShortScore
                oData.tCommissions = tCommissions
                oData.nNumBarsPerYear = nNumBarsPerYear
                oData.sStrategyName = sStrategyName
                oData.sUniqueID = sUniqueID
                oData.nUnderlyerLegID = oData.oTradePlan.UnderlyerLegID
                ' fExposure is taken before processing, and each invested amount is divided by it
                ' in the APR loop below.
                fExposure = LargestExposure(oData.oTradePlan)
                ' Room for eleven plan orders is reserved up front. After ProcessPlan the array is
                ' trimmed to nNumPlanOrders, or set to Nothing when no order was added; the
                ' Nothing checks on aoOrderTradePlan below rely on this.
                ReDim oData.oStrategyOrder.aoOrderTradePlan(10)

                ProcessPlan(oData, False, Nothing, Nothing, Nothing)

                If oData.nNumPlanOrders > 0 Then
                    ReDim Preserve oData.oStrategyOrder.aoOrderTradePlan(oData.nNumPlanOrders - 1)
                Else
                    oData.oStrategyOrder.aoOrderTradePlan = Nothing
                End If

                ' Signal-side fields are filled even when ProcessPlan cancelled the entry; the
                ' entry record is copied only for a live entry.
                oOrder.bLong = bLong
                oOrder.sSource = sUniqueID
                oOrder.nSigEntryRec = nSigRec
                oOrder.dSigEntryDate = oDP.Date(nSigRec)
                If Not oData.bCancelledEntry Then
                    oOrder.nEntryRec = oData.oStrategyOrder.nEntryRec
                End If
                oOrder.aoOrderTradePlan = oData.oStrategyOrder.aoOrderTradePlan
                If oOrder.aoOrderTradePlan IsNot Nothing Then
                    ' The entry date comes from the first recorded plan order; the exit date is
                    ' later taken from the last one.
                    oOrder.dEntryDate = oData.oStrategyOrder.aoOrderTradePlan(0).dDate
                End If

            End If

            If Not oData.bCancelledEntry Then

                ' A non-Nothing sSource on the strategy order is what marks that positions were
                ' processed.
                bHasPositionsProcessed = oData.oStrategyOrder.sSource IsNot Nothing
                If bHasPositionsProcessed Then
                    ' Expose APR_N starts
                    For Each oPos As CTradePlanPosition In oData.colPositions.Values
                        ' Each exit weighs its return by its share of the largest exposure and by
                        ' its time width, and the result is the weighted average as a percentage.
                        ' Example: invested 50 and 100 with exposure 100, widths 10 and 20, and
                        ' net returns 0.02 and 0.01 give (0.5*10*0.02 + 1*20*0.01) / (0.5*10 +
                        ' 1*20) * 100 = 0.3 / 25 * 100 = 1.2.
                        For p As Int32 = 0 To oPos.nNumPlanExits - 1
                            fPositionExposure = oPos.afAmountInvested(p) / fExposure
                            fTotalAPR_N += fPositionExposure * oPos.afTimeWidth(p) * oPos.afReturnNet(p)
                            fTotalAPR_G += fPositionExposure * oPos.afTimeWidth(p) * oPos.afReturnGross(p)
                            fTotalExposure += fPositionExposure * oPos.afTimeWidth(p)
                        Next
                    Next
                    ' With zero total exposure the division is skipped, and the APR outputs keep
                    ' their incoming values.
                    If fTotalExposure <> 0 Then
                        fAPRNet = fTotalAPR_N / fTotalExposure * 100
                        fAPRGross = fTotalAPR_G / fTotalExposure * 100
                    End If
                    ' Expose APR_N ends

                End If

                ' With no positions processed, the entry is flagged as a strategy entry plus the
                ' direction's execution error; otherwise it is marked as a partial execution.
                If Not bHasPositionsProcessed Then
                    nExecution = EldeLin.eSignalBits.sbStratEntry
                    If bLong Then
                        nExecution = nExecution Or EldeLin.eSignalBits.sbLongExecutionError
                    Else
                        nExecution = nExecution Or EldeLin.eSignalBits.sbShortExecutionError
                    End If
                Else
                    nExecution = EldeLin.eSignalBits.sbPartialExecution
                End If
                ' A position counts as still open when the order's exit lies at or past the last
                ' record, the plan has not completed and positions were processed; plain And
                ' evaluates all three terms.
                bAnyPosition = oData.oStrategyOrder.nExitRec >= nEndRec And Not oData.oTradePlan.Completed And bHasPositionsProcessed
                If bAnyPosition And oData.oStrategyOrder.nEntryRec <= nEndRec Then
                    For Each oPos As CTradePlanPosition In oData.colPositions.Values
                        ' Any position with a closable quantity above MIN_QUANTITY takes the final
                        ' exit code, or sbNotExecuted when none was set. If no position qualifies,
                        ' nExitSig keeps its initial 0.
                        If Math.Abs(oPos.fClosableQuantity) > MIN_QUANTITY Then
                            If oData.nFinalExitCode = 0 Then
                                nExitSig = EldeLin.eSignalBits.sbNotExecuted
                            Else
                                nExitSig = oData.nFinalExitCode
                            End If
                        End If
                    Next
                Else
                    ' A completed plan without an earlier exit code records sbTradePlanCompleted
                    ' at the order's exit record, so the final exit marking below has a code and a
                    ' record.
                    If oData.oTradePlan.Completed Then
                        nExitSig = EldeLin.eSignalBits.sbStratExit
                        If oData.nFinalExitCode = 0 Then
                            oData.nFinalExitCode = EldeLin.eSignalBits.sbTradePlanCompleted
                            oData.nFinalExitRec = oData.oStrategyOrder.nExitRec
                        End If
                    Else
                        nExitSig = EldeLin.eSignalBits.sbNotExecuted
                    End If
                End If
                oOrder.asStops = oData.oStrategyOrder.asStops
                oOrder.afStopLevels = oData.oStrategyOrder.afStopLevels
                oOrder.abStopActive = oData.oStrategyOrder.abStopActive

                ' Raw signals strictly between the signal bar and the exit bar are cleared; when
                ' the exit is at or before nSigRec + 1, the loop does nothing.
                For i = nSigRec + 1 To oData.oStrategyOrder.nExitRec - 1
                    anSig(i) = eSignalBits.sbNone
                Next
                With oData.oStrategyOrder

                    ' A raw long or short signal on the exit bar is erased when the plan entered
                    ' before that bar (or entered on the last record, other than the signal
                    ' record) while a position is open or none was processed. It is always erased
                    ' when no positions were processed.
                    If (((anSig(.nExitRec) = EldeLin.eSignalBits.sbLongSignal) OrElse (anSig(.nExitRec) = EldeLin.eSignalBits.sbShortSignal)) _
                       AndAlso (((.nEntryRec < .nExitRec) OrElse ((.nEntryRec = nEndRec) AndAlso (.nEntryRec <> nSigRec))) AndAlso ((bAnyPosition = True) Or (bHasPositionsProcessed = False)))) _
                        OrElse (bHasPositionsProcessed = False) Then

                        anSig(oData.oStrategyOrder.nExitRec) = EldeLin.eSignalBits.sbNone

                    End If

                    If bLong Then
                        ' Entry bits are added only when the entry bar carries no order-type bits
                        ' yet. A real exit code (neither sbNotExecuted nor sbNone) is OR'ed in
                        ' with the liquidation flag regardless; otherwise nExitSig is added only
                        ' to an exit bar without order-type bits.
                        If (anSig(.nEntryRec) And EldeLin.eSignalBits.sbOrderTypeMask) = 0 Then
                            anSig(.nEntryRec) = anSig(.nEntryRec) _
                                                        Or EldeLin.eSignalBits.sbLongEntry _
                                                        Or nExecution
                        End If
                        If (nExitSig <> EldeLin.eSignalBits.sbNotExecuted) And (nExitSig <> EldeLin.eSignalBits.sbNone) Then
                            anSig(.nExitRec) = anSig(.nExitRec) _
                                        Or EldeLin.eSignalBits.sbLongLiquidation _
                                        Or nExitSig
                        Else
                            If (anSig(.nExitRec) And EldeLin.eSignalBits.sbOrderTypeMask) = 0 Then
                                anSig(.nExitRec) = anSig(.nExitRec) Or nExitSig
                            End If
                        End If
                    Else
                        ' The short side mirrors the long side, using sbShortEntry and
                        ' sbShortCover.
                        If (anSig(.nEntryRec) And EldeLin.eSignalBits.sbOrderTypeMask) = 0 Then
                            anSig(.nEntryRec) = anSig(.nEntryRec) _
                                        Or EldeLin.eSignalBits.sbShortEntry _
                                        Or nExecution
                        End If
                        If (nExitSig <> EldeLin.eSignalBits.sbNotExecuted) And (nExitSig <> EldeLin.eSignalBits.sbNone) Then
                            anSig(.nExitRec) = anSig(.nExitRec) _
                                        Or EldeLin.eSignalBits.sbShortCover _
                                        Or nExitSig
                        Else
                            If (anSig(.nExitRec) And EldeLin.eSignalBits.sbOrderTypeMask) = 0 Then
                                anSig(.nExitRec) = anSig(.nExitRec) _
                                    Or nExitSig
                            End If
                        End If

                    End If
                End With
                ' The final exit code is also OR'ed at its own record, which may differ from the
                ' order's exit record; a zero code leaves that bar unchanged.
                anSig(oData.nFinalExitRec) = anSig(oData.nFinalExitRec) Or oData.nFinalExitCode
                If bLong Then
                    ' nADV takes the direction's score at the signal record when a score array is
                    ' supplied.
                    If anLongScore IsNot Nothing Then
                        oOrder.nADV = anLongScore(oOrder.nSigEntryRec)
                    End If
                ElseIf anShortScore IsNot Nothing Then
                    oOrder.nADV = anShortScore(oOrder.nSigEntryRec)
                End If
                If bHasPositionsProcessed Then
                    ' The signal exit uses the final exit record only when it falls within the
                    ' order's entry-to-exit span. For example, entry 40, exit 55 and final exit 60
                    ' give 55.
                    If (oData.nFinalExitRec >= oData.oStrategyOrder.nEntryRec) And (oData.nFinalExitRec <= oData.oStrategyOrder.nExitRec) Then
                        oOrder.nSigExitRec = oData.nFinalExitRec
                    Else
                        oOrder.nSigExitRec = oData.oStrategyOrder.nExitRec
                    End If
                Else
                    oOrder.nSigExitRec = oData.oStrategyOrder.nExitRec
                End If

                oOrder.dSigExitDate = oDP.Date(oOrder.nSigExitRec)
                If oOrder.aoOrderTradePlan IsNot Nothing Then
                    oOrder.dExitDate = oData.oStrategyOrder.aoOrderTradePlan(oData.oStrategyOrder.aoOrderTradePlan.Length - 1).dDate
                End If
                ' Entry and exit values for the whole position are derived from the order list
                ' just assigned to oOrder.
                COrders.CalcEntryExitPriceForWholePosition(oOrder, oOrder.fEntryValue, oOrder.fExitValue)
                With oData.oStrategyOrder
                    oOrder.fEntryExchangeRate = .fEntryExchangeRate
                    oOrder.nEntryExecution = nExecution
                    oOrder.nExitRec = .nExitRec
                    If oData.oStrategyOrder.nExitRec <> 0 Then   ' actually the order was created, update "final" exit records
                        oOrder.nExitRec = oData.oStrategyOrder.nExitRec
                    End If
                    oOrder.fExitExchangeRate = .fExitExchangeRate
                    ' The exit execution is copied only when positions were processed; otherwise
                    ' oOrder keeps its previous value.
                    If bHasPositionsProcessed Then
                        oOrder.nExitExecution = nExitSig
                    End If
                    oOrder.fMargin = .fMargin
                End With
            Else
                ' For cancelled entries the signal bar is cleared. If a strategy order exists, the
                ' bars up to its entry record are also cleared, and the entry record gets the
                ' direction's entry and execution-error bits.
                oOrder.nEntryExecution = eSignalBits.sbDirectionMoneymaker
                anSig(nSigRec) = eSignalBits.sbNone
                If oData.oStrategyOrder IsNot Nothing Then
                    With oData.oStrategyOrder
                        For i = nSigRec + 1 To .nEntryRec - 1
                            anSig(i) = eSignalBits.sbNone
                        Next
                        If bLong Then
                            anSig(.nEntryRec) = anSig(.nEntryRec) _
                                    Or EldeLin.eSignalBits.sbLongEntry _
                                    Or EldeLin.eSignalBits.sbLongExecutionError
                        Else
                            anSig(.nEntryRec) = anSig(.nEntryRec) _
                                    Or EldeLin.eSignalBits.sbShortEntry _
                                    Or EldeLin.eSignalBits.sbShortExecutionError
                        End If
                    End With
                End If
            End If

            ' Entries that failed or were cancelled get sbExecutionMultiplier on the entry bar,
            ' but only if that bar carries a long or short entry bit.
            If oData.oStrategyOrder IsNot Nothing Then
                If Not bHasPositionsProcessed OrElse oData.bCancelledEntry Then
                    If (anSig(oData.oStrategyOrder.nEntryRec) And (eSignalBits.sbLongEntry Or eSignalBits.sbShortEntry)) <> 0 Then
                        anSig(oData.oStrategyOrder.nEntryRec) = anSig(oData.oStrategyOrder.nEntryRec) Or eSignalBits.sbExecutionMultiplier
                    End If
                End If
            End If

            oOrder.bMechanical = bMechanicalExits
            ' The plan objects can come straight from oTemplate, so their run-time state is
            ' cleared here; option settings are restored from oData.oBasePlan.
            ResetPlan(oData.oTradePlan, oData.oBasePlan)

            Return Not bCancelledEntry

        End If

    End Function

    ''' <summary>
    ''' Clears a plan's run-time state step by step, condition by condition and order by order.
    ''' oBasePlan must have the same step, condition and order layout, because option orders are
    ''' restored from it by the same indices. A Nothing plan is ignored.
    ''' </summary>
    Public Sub ResetPlan(ByVal oTradePlan As EldeLin.ITradePlan, ByVal oBasePlan As EldeLin.ITradePlan)
        Dim nStep As Integer
        Dim nCondition As Integer
        Dim nOrder As Integer
        Dim oOrder As EldeLin.ITradePlanOrder
        Dim sNativeExceptionInfo As String = String.Empty
        Try

            If oTradePlan Is Nothing Then
                Exit Sub
            End If

            ' The plan flags and CurrentStep/PreviousStep go back to 0, which is where ProcessPlan
            ' starts on the next run.
            oTradePlan.Started = False
            oTradePlan.Completed = False

            'Trade Plan part
            oTradePlan.CurrentStep = 0     'Start with the first state
            oTradePlan.PreviousStep = 0    'Start with the first state
            For nStep = 0 To oTradePlan.Steps.Count - 1
                With oTradePlan.Steps(nStep)
                    .Completed = False     'Cycle has not been completed
                    .Started = False       'Cycle has not been started
                    .StartDate = Nothing
                    .CompletedDate = Nothing
                    For nCondition = 0 To .Conditions.Count - 1
                        With .Conditions(nCondition)
                            .ConditionMet = False    'Condition has not been met yet
                            .Satisfied = False       'Condition has not been satisfied yet
                            .DateSatisfied = Nothing 'I don't know the date yet
                            .DateModified = Nothing  'Condition has never been modified

                            For nOrder = 0 To .Orders.Count - 1
                                oOrder = .Orders(nOrder)
                                With oOrder
                                    .OrderSubmitted = False
                                    .OrderFilled = False
                                    .SubmittedPrice = 0
                                    .ExecutedPrice = 0
                                    ' Orders return to the not-submitted event, with zero prices
                                    ' and quantity and empty identifiers.
                                    .OrderEvent = EldeLin.IOrder.enuOrderEvent.enuOrderNotSubmitted
                                    .Quantity = 0
                                    .OrderNumber = ""
                                    .OrderToken = ""
                                    .DateSubmitted = Nothing
                                    .DateExecuted = Nothing

                                    'Only reset offsets if they are already initialized
                                    'Some orders have positive and negative stops at the same time
                                    If .OrderType = IOrder.enuOrderType.enuCondOrdMarket OrElse COrderUtils.IsVirtualDependent(oOrder) Then
                                        .StopOffset = 0
                                        .LimitOffset = 0
                                    End If

                                    .StopTriggered = False      'Stop has not been triggered yet

                                    ' Call and put orders drop their chosen contract and take
                                    ' OptionExpiration, OptionITM, OptionOffset,
                                    ' OptionOffsetAmount and OptionRoll back from the base plan.
                                    If .OrderClass = IOrder.enuOrderClass.enuCall OrElse .OrderClass = IOrder.enuOrderClass.enuPut Then
                                        With oBasePlan.Steps(nStep).Conditions(nCondition).Orders(nOrder)
                                            oOrder.OptionContract = Nothing
                                            oOrder.OptionExpiration = .OptionExpiration
                                            oOrder.OptionITM = .OptionITM
                                            oOrder.OptionOffset = .OptionOffset
                                            oOrder.OptionOffsetAmount = .OptionOffsetAmount
                                            oOrder.OptionRoll = .OptionRoll
                                        End With
                                    End If

                                End With
                            Next
                        End With
                    Next
                End With
            Next

        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeExceptionInfo)

            ' The filter runs before the stack unwinds and receives the native exception pointers.
            ' Only exceptions it accepts reach this log, with the native info appended to the
            ' stack trace; others propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeExceptionInfo, False)

        End Try

    End Sub

    ''' <summary>
    ''' Runs one step of the plan and calls itself again while conditions keep firing, one level per
    ''' fired condition that neither completes the plan nor moves past nEndRec. The last pass closes
    ''' out: it liquidates open positions at nEndRec, records a timeout cancellation, or records the
    ''' first step's orders as pending.
    ''' </summary>
    Friend Sub ProcessPlan(ByVal oData As CTradePlanData, ByVal bPlot As Boolean, ByVal oSystemPlot As CSystemPlotBase, ByVal oStopsPlotInfo As EldeLin.CStopsPlotInfo, ByVal oDisplaySettings As EldeLin.INSDisplaySettings)

        Dim sReason As String
        Dim nExecutionPrice As Single

        With oData
            ' An empty or already completed plan leaves oData untouched.
            If .oTradePlan.Steps.Count = 0 OrElse .oTradePlan.Completed Then
                Exit Sub
            End If

            .oCurrentStep = .oTradePlan.Steps(.oTradePlan.CurrentStep)
            ' A step's start date is stamped only on its first visit, from the record where
            ' evaluation resumes.
            If .oCurrentStep.Started = False Then
                .oCurrentStep.StartDate = .oDP.Date(.nStartRec)
                .oCurrentStep.Started = True
            End If

            ' The entry value is computed from the orders gathered so far. While on step 0 it is
            ' computed again after the conditions ran, so orders appended in this pass are
            ' included.
            COrders.CalcEntryExitPriceForWholePosition(.oStrategyOrder, .fEntryValue, Nothing)

            .aoPositions = GetPositionInfo(oData)
            Dim bConditionMet As Boolean = ProcessConditions(oData)
            If oData.oTradePlan.CurrentStep = 0 Then
                COrders.CalcEntryExitPriceForWholePosition(.oStrategyOrder, .fEntryValue, Nothing)
            End If

            If bConditionMet Then
                .nPrevStep = .oTradePlan.CurrentStep
                .oCurrentStep.Completed = True
                .oCurrentStep.CompletedDate = .oDP.Date(.nRec)
                ' A next step of 0 marks the plan as completed. Only forward jumps move
                ' CurrentStep; a condition pointing at an earlier step leaves the step unchanged,
                ' so the same step is evaluated again from the new start record.
                .oTradePlan.Completed = (.nNextStep = 0)
                If (Not .oTradePlan.Completed) And (.nNextStep > .oTradePlan.CurrentStep) Then
                    .oTradePlan.PreviousStep = .oTradePlan.CurrentStep
                    .oTradePlan.CurrentStep = .nNextStep
                End If

                If bPlot Then
                    PlotTradeStep(oData, oSystemPlot, oStopsPlotInfo, oDisplaySettings)
                End If

                ' Evaluation continues from the bar where this condition fired.
                .nStartRec = .nRec

            End If

            ' Closeout runs when nothing fired or the start record passed nEndRec; otherwise, if
            ' the plan is not completed, the next step is processed recursively.
            If Not bConditionMet Or .nStartRec > .nEndRec Then

                If bPlot Then
                    PlotTradeStep(oData, oSystemPlot, oStopsPlotInfo, oDisplaySettings)
                End If
                If .oStrategyOrder.sSource IsNot Nothing Then
                    ' Positions that still have no exit record or no exit value are liquidated at
                    ' nEndRec. The exit price is the close at nEndRec or, for a calculated period,
                    ' the last close of the base-periodicity series. If that series is missing,
                    ' the method returns without trade statistics and without clearing Completed.
                    If (.oStrategyOrder.nExitRec <= 0) Or (.oStrategyOrder.fExitValue <= 0) Then
                        'Time to liquidate
                        If .nFinalExitCode = 0 Then
                            .nFinalExitCode = eSignalBits.sbNotExecuted
                            .nFinalExitRec = .nEndRec
                        End If
                        .oStrategyOrder.nExitRec = .nEndRec
                        If .oDP.Period.Calculated Then
                            Dim oMother As CNSDPBase = .oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, .oDP.Period.BasePeriodicity, .oDP.Period.BaseCompression)
                            If oMother Is Nothing Then
                                Exit Sub
                            End If
                            .oStrategyOrder.fExitValue = oMother.Close(oMother.NumRec - 1)
                        Else
                            .oStrategyOrder.fExitValue = .oDP.Close(.nEndRec)
                        End If

                        ' The reason text gets the pending-order suffix for any existing exit code
                        ' other than sbNotExecuted.
                        If .nFinalExitCode <> eSignalBits.sbNotExecuted Then
                            sReason = modSignals.SigExitName(CLng(.nFinalExitCode)) & TL(" - Order Pending")
                        Else
                            sReason = modSignals.SigExitName(CLng(.nFinalExitCode))
                        End If
                        ' Each position is closed by an order for the negative of its closable
                        ' quantity, priced by GetPositionValue at nEndRec.
                        For Each oPos As CTradePlanPosition In .colPositions.Values
                            nExecutionPrice = GetPositionValue(oPos, .oDP, .nEndRec, .colOptionData)
                            AppendOrder(.oStrategyOrder, oPos, .oCurrentCondition, -oPos.fClosableQuantity, .dStopPrice, .dLimitPrice, nExecutionPrice, .oStrategyOrder.nExitRec, .oDP.Date(.oStrategyOrder.nExitRec), .oOTDP.ArrTBO(.oStrategyOrder.nExitRec), .oTradePlan.CurrentStep, oPos.nLegID, sReason, .tCommissions, False, .oDP.Close(.oStrategyOrder.nExitRec), .nNumPlanOrders)
                        Next
                    End If                 'If there is a postion left
                    ' Trade statistics are computed for every position from nStartRec to the exit
                    ' record, with the ArrTBO difference between those two records passed in.
                    For Each oPos As CTradePlanPosition In .colPositions.Values
                        CalculateTradeStats(oPos, .nStartRec, .oStrategyOrder.nExitRec, oPos.fLastOrderPrice, GetPositionValue(oPos, .oDP, .nEndRec, .colOptionData), .oOTDP.ArrTBO, .oDP.ProfitData, .tCommissions, .oOTDP.ArrTBO(.oStrategyOrder.nExitRec) - .oOTDP.ArrTBO(.nStartRec), .nNumBarsPerYear)
                    Next
                ' A cancelled entry collapses entry, exit and final exit onto nTimeoutRec.
                ElseIf .bCancelledEntry Then
                    .nFinalExitRec = .nTimeoutRec
                    .oStrategyOrder.nEntryRec = .nTimeoutRec
                    .oStrategyOrder.nExitRec = .nTimeoutRec
                Else
                    ' A plan that never entered gets all records set to nEndRec. The orders of its
                    ' first step's first condition are appended as pending, and the margin is
                    ' computed from them with a factor of 1.0.
                    .nFinalExitRec = .nEndRec
                    .oStrategyOrder.nEntryRec = .nEndRec
                    .oStrategyOrder.nExitRec = .nEndRec

                    For Each oOrder As ITradePlanOrder In .oTradePlan.Steps(0).Conditions(0).Orders
                        AppendOrder(.oStrategyOrder, oOrder, .oDP, .oTradePlan.CurrentStep, .oTradePlan.Steps(0).Conditions(0), .nNumPlanOrders)
                    Next

                    .oStrategyOrder.fMargin = CTradeStats.Margin(oData.oStrategyOrder.aoOrderTradePlan, 1.0F, .oDP.Symbol, .oDP.Country, .oDP.Exchange)
                End If
                ' Completed is cleared after every closeout, so ApplyPlan sees it True only when
                ' the final condition finished the plan without reaching closeout.
                .oTradePlan.Completed = False 'reset completion flag for other command executions
            ElseIf Not .oTradePlan.Completed Then
                ProcessPlan(oData, bPlot, oSystemPlot, oStopsPlotInfo, oDisplaySettings)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Values a position at record nRec. Option legs use their contract's historical close, and
    ''' stock futures use the close, mapped to the base series on calculated periods. Spread legs
    ''' use the pair price at that date; any other order class returns the default 0.
    ''' </summary>
    Private Function GetPositionValue(ByVal oPosition As CTradePlanPosition, ByVal oDP As CNSDPBase, ByVal nRec As Integer, ByVal colOptionData As SortedList(Of Integer, EldeLin.IOptionContract)) As Single
        If oPosition.oSymbolX IsNot Nothing Then
            Return colOptionData(oPosition.nLegID).HistClose(oDP, nRec)
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuStockFuture Then
            'optimise for daily and intraday periods
            If oDP.Period.Calculated Then
                Dim oDPOTDP As COTDPBase = oDP
                Dim nNewRec As Integer = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPOTDP, nRec)
                If nRec < nNewRec Then
                    Return 0
                End If
                Dim nLastValidRecordBefore As Integer = CStrategyBlockUtils.MoveRecordToLastOfSameDate(oDPOTDP, nRec)
                If nLastValidRecordBefore < 0 Then
                    Return 0
                Else
                    Dim dt As DateTime = oDP.CloseDate(nLastValidRecordBefore)
                    Dim oMotherDP As CNSDPBase = oDP.GetDP(EldeLin.enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
                    Dim nSearchRec As Integer
                    If oMotherDP Is Nothing Then
                        Return 0
                    End If
                    If nNewRec = oDP.NumRec - 1 Then
                        nSearchRec = oMotherDP.NumRec - 1
                    Else
                        nSearchRec = oMotherDP.FindRecordByDate(dt)
                    End If
                    If nSearchRec < 0 Then
                        Return 0
                    End If
                    Return oMotherDP.Close(nSearchRec)
                End If
            Else
                Return oDP.Close(nRec)
            End If
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuSpreadA Then
            Return oDP.PairPrice1(enuPrice.enuClose, oDP.Date(nRec))
        ElseIf oPosition.nOrderClass = IOrder.enuOrderClass.enuSpreadB Then
            Return oDP.PairPrice2(enuPrice.enuClose, oDP.Date(nRec))
        End If
    End Function

    ''' <summary>
    ''' Sums, over all positions, each leg's change in closable quantity from step nStep-1 to nStep
    ''' times the leg's last order price, and returns the absolute value. Example: leg 0 with
    ''' closable 2 at step 0, 5 at step 1 and last price 10 gives 30 for step 1. afClosable needs a
    ''' row for nStep and an entry for every leg ID.
    ''' </summary>
    Private Function GetPositionValueOfLastFilledOrder(ByVal colPositions As SortedList(Of Integer, CTradePlanPosition), ByVal oOrder As COrderStrategy, ByVal nStep As Integer) As Double
        Dim nLeg As Integer
        Dim dStepValue As Double = 0
        Dim afClosable As Single()() = Nothing

        COrders.GetClosableQuantityForEachLegPerStep(oOrder.aoOrderTradePlan, afClosable)

        For Each oPosition As CTradePlanPosition In colPositions.Values
            nLeg = oPosition.nLegID
            If nStep = 0 Then
                dStepValue += afClosable(nStep)(nLeg) * oPosition.fLastOrderPrice
            Else
                dStepValue += (afClosable(nStep)(nLeg) - afClosable(nStep - 1)(nLeg)) * oPosition.fLastOrderPrice
            End If
        Next

        Return Math.Abs(dStepValue)
    End Function

    ''' <summary>
    ''' Picks the condition that fires first from the current start record, applies it through
    ''' ProcessOrders, and returns True only if it is satisfied. It also sets nRec, nPlotEndRec and
    ''' the final exit fields that ProcessPlan and ApplyPlan read.
    ''' </summary>
    Private Function ProcessConditions(ByVal oData As CTradePlanData) As Boolean
        oData.oCurrentCondition = Nothing

        ' Per-pass exit results are cleared before testing; bAnyOpenPosition is only ever set to
        ' True here.
        oData.nVirtualExecutedRec = 0
        oData.nVirtualExitCode = 0
        oData.nFinalExitRec = 0
        oData.nFinalExitCode = 0
        For Each oPos As CTradePlanPosition In oData.colPositions.Values
            If Math.Abs(oPos.fClosableQuantity) > 0 Then
                oData.bAnyOpenPosition = True
                Exit For
            End If
        Next

        Dim oVirtualCondition As ITradeCondition = TestVirtualConditions(oData)
        Dim oOrderCondition As ITradeCondition = TestOrderConditions(oData)

        ' When both kinds fire, the earlier record wins. On the same record with positive levels,
        ' the one nearer that bar's open wins: open 100, virtual level 98 and order level 103 keep
        ' the virtual condition, and equal distances keep the order. On the same record with a
        ' non-positive level, the order condition is kept.
        If oVirtualCondition IsNot Nothing And oOrderCondition IsNot Nothing Then
            If (oData.nVirtualExecutedRec = oData.nOrderExecutedRec) And (oData.dCurrentVirtualLevel > 0.0) And (oData.dCurrentOrderLevel > 0.0) Then
                Dim dOpen As Double = oData.oDP.Open(oData.nVirtualExecutedRec)
                If Math.Abs(oData.dCurrentVirtualLevel - dOpen) < Math.Abs(oData.dCurrentOrderLevel - dOpen) Then
                    oOrderCondition = Nothing
                Else
                    oVirtualCondition = Nothing
                End If
            ElseIf oData.nVirtualExecutedRec < oData.nOrderExecutedRec Then
                oOrderCondition = Nothing
            Else
                oVirtualCondition = Nothing
            End If
        End If

        ' A virtual winner moves nRec to its execution record and supplies the final exit. An
        ' order winner keeps nRec at nStartRec and reuses nVirtualExecutedRec for its own record.
        ' With neither, plotting extends to nEndRec.
        If oVirtualCondition IsNot Nothing Then
            oData.oCurrentCondition = oVirtualCondition
            oData.dMarketStopPrice = oData.dCurrentVirtualLevel
            oData.nFinalExitRec = oData.nVirtualExecutedRec
            oData.nFinalExitCode = oData.nVirtualExitCode
            oData.nRec = oData.nVirtualExecutedRec
            oData.nPlotEndRec = oData.nVirtualExecutedRec
        ElseIf oOrderCondition IsNot Nothing Then
            oData.oCurrentCondition = oOrderCondition
            oData.nRec = oData.nStartRec
            oData.nVirtualExecutedRec = oData.nOrderExecutedRec
            oData.nPlotEndRec = oData.nVirtualExecutedRec
        Else
            oData.nPlotEndRec = oData.nEndRec
        End If


        If oData.oCurrentCondition IsNot Nothing Then

            ' A stop order condition with no plan orders recorded yet has nothing to exit, so its
            ' final exit code is dropped.
            If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder AndAlso oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                If oData.oStrategyOrder.aoOrderTradePlan Is Nothing OrElse oData.nNumPlanOrders <= 0 Then
                    oData.nFinalExitCode = 0
                End If
            End If

            ' sCondition gets the stop's short name for stop conditions or the literal VBA; other
            ' virtual types keep the previous text.
            If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuOrder OrElse oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then
                If oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.enuStop Then
                    oData.sCondition = CType(oData.oCurrentCondition.Stop, CPlottableBase).ShortName
                ElseIf oData.oCurrentCondition.VirtualType = ITradeCondition.enuVirtualType.enuVBA Then
                    oData.sCondition = "VBA"
                End If
            End If
            ProcessOrders(oData)


            If oData.oCurrentCondition.Satisfied Then
                oData.nNextStep = oData.oCurrentCondition.NextStep
                ' A condition that ends the plan before any position was opened is treated as a
                ' cancelled entry at nRec.
                If oData.nNextStep = 0 And oData.oStrategyOrder.sSource Is Nothing Then
                    oData.oStrategyOrder.nEntryRec = oData.nRec
                    oData.bCancelledEntry = True
                Else
                    ' Virtual conditions also set the exit record when they end the plan.
                    If oData.oCurrentCondition.ConditionType = ITradeCondition.enuConditionType.enuVirtual Then ' we reset the counter only on market stops
                        oData.nRec = oData.nVirtualExecutedRec
                        If oData.nNextStep = 0 Then
                            oData.oStrategyOrder.nExitRec = oData.nVirtualExecutedRec
                        End If
                    End If
                End If
                Return True
            End If
        End If
        Return False
    End Function



End Class
