' Turns a strategy's entry signals into trade-plan orders and draws stop plots for finished
' trades. PlotEx finds the signal set whose UniqueID matches the strategy file name and reads its
' voted scores and orders. For each order that exits inside the visible window, it builds a
' CTradePlanData and passes it through ProcessPlan, then ResetPlan. GetStops and the short
' ApplyPlan overload supply defaults and forward to the full ApplyPlan. That overload scans signal
' bars with a two-step state machine, calls the per-bar ApplyPlan for each accepted entry, trims
' the order arrays and hands them to CalculateTradePlanOrders.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSGraphs
Imports MiviVio
Imports OSDataStoreAPI
Imports OSUtility.OSExceptions
Imports OSStops
Imports WelmeLor
Imports VotingSign = OSStops.CStopInfo.enuVotingSign
Imports System.Runtime.Serialization
Imports System.Runtime.InteropServices
Imports C1.Win.C1Chart
Imports OSEditor
Imports System.Windows.Forms
Imports System.Linq
Imports Microsoft.VisualBasic.CompilerServices
Imports System.IO
Imports OSUtility
Imports OSVotingEngineResource


Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

    ''' <summary>
    ''' Plots stops for completed orders only. Results from every qualifying order collect in the
    ''' ByRef oStopsPlotInfo, which ProcessPlan receives once per order.
    ''' </summary>
    Public Sub PlotEx(sUniqueID As String, sName As String, _
                      oDP As CNSDPBase, nPeriodicity As enuPeriodicity, nCompression As Short, _
                      nStartRec As Integer, nNumRec As Integer, _
                      oSymbol As INSSymbol, _
                      oResult As CVotingResultBase, oSignals As CVotingSignalsBase, _
                      oPlot As CSystemPlotExBase, oDisplaySettings As INSDisplaySettings, _
                      ByRef oStopsPlotInfo As CStopsPlotInfo, _
                      ByRef tSettings As TypeAnalyzeSettings)

        Dim sStrategyName As String
        Dim oTradePlanData As CTradePlanData
        Dim oSignals2 As CVotingSignalsBase
        Dim oOTDP As COTDPBase
        Dim aoOrders() As COrderStrategy
        Dim oOrder As COrderStrategy
        Dim tComm As TypeTradeCommissions
        Dim sError As String = String.Empty
        Try

            ' Assigned before any early exit, so the caller gets an empty CStopsPlotInfo rather
            ' than Nothing when the template is invalid or nothing qualifies.
            oStopsPlotInfo = New CStopsPlotInfo()
            If mbTemplateValid = False Then Exit Sub

            ' A Nothing plot is let through, while a plot of any other type ends the call. Only
            ' stops plots, or no plot at all, go on to processing.
            If Not oPlot Is Nothing AndAlso Not oPlot.PlotType = enuPlotType.enuPlotTypeStops Then Exit Sub

            Dim nStrategyIndex As Integer
            ' Strips folder and extension, so a path such as "C:\Plans\Trend.str" gives "Trend".
            ' Child signal sets are matched against this name.
            sStrategyName = Path.GetFileNameWithoutExtension(Me.msStrategyPath)

            'Get Signals Matrix that corresponds to our strategy path
            If oSignals.NumChildSignals > 1 Then

                ' When several children carry the same UniqueID, the last match wins. When none
                ' match, oSignals2 stays Nothing and the check below ends the call.
                For nStrategyIndex = 0 To oSignals.NumChildSignals - 1
                    If oSignals.ChildSignals(nStrategyIndex).UniqueID = sStrategyName Then
                        oSignals2 = oSignals.ChildSignals(nStrategyIndex).GetSignals(sUniqueID)
                    End If
                Next
            Else
                ' With zero or one child signal set, the top-level signals object is queried
                ' directly and no name match is attempted.
                oSignals2 = oSignals.GetSignals(sUniqueID)
            End If

            If oSignals2 Is Nothing Then Exit Sub 'Member will handle error logging.
            Dim anLongSig() As Integer, anShortSig() As Integer
            Dim anLongScore() As Short, anShortScore() As Short
            ' Only the long and short score arrays from this call go on to the trade plan data.
            ' They are shared by reference with every order built below.
            oSignals2.VotedSignals(nPeriodicity, nCompression, anLongSig, anShortSig, _
                          Nothing, anLongScore, anShortScore)

            oSignals2.GetOrders(nPeriodicity, nCompression, aoOrders)

            If aoOrders Is Nothing Then Exit Sub 'Member will handle error logging.

            ' Under Option Strict Off this is an implicit narrowing conversion. It throws
            ' InvalidCastException at run time if oDP is not a COTDPBase.
            oOTDP = oDP

            For Each oOrder In aoOrders

                ' The exit bar must lie in the window nStartRec to nStartRec + nNumRec - 1, so
                ' nStartRec = 100 and nNumRec = 50 accept exits on bars 100 to 149. Both
                ' executions must also be nonzero, which limits plotting to trades that were
                ' entered and exited.
                If oOrder.nExitRec >= nStartRec And oOrder.nExitRec <= nStartRec + nNumRec - 1 _
                    AndAlso oOrder.nEntryExecution <> 0 And oOrder.nExitExecution <> 0 Then

                    oTradePlanData = New CTradePlanData

                    If oOrder.bLong Then
                        oTradePlanData.oBasePlan = moBaseTemplate.LongPlan
                    Else
                        oTradePlanData.oBasePlan = moBaseTemplate.ShortPlan
                    End If
                    ' A missing base plan for either side ends the whole plot, not just the
                    ' current order. Orders already processed stay in oStopsPlotInfo.
                    If oTradePlanData.oBasePlan Is Nothing Then Exit Sub

                    If oTradePlanData.oBasePlan.TemplateTarget = ITradePlanTemplate.enuTemplateTarget.enuOptions _
                        AndAlso oTradePlanData.oBasePlan.OptionSearchSettings.SearchOptionSpace Then

                        ' Options templates with option-space search select a plan anchored on the
                        ' order's signal entry bar instead of reusing the template plan.
                        oTradePlanData.oTradePlan = moTradePlanMgr.FindOptionPlan(moBaseTemplate, oOTDP, oOrder.nSigEntryRec, _
                                                                                  oOrder.bLong, 100, False, False)
                    Else
                        If oOrder.bLong Then
                            ' The template's own plan object is reused by every order of this
                            ' side. After processing it goes back to ResetPlan together with the
                            ' base plan before the next order uses it.
                            oTradePlanData.oTradePlan = moTemplate.LongPlan
                        Else
                            oTradePlanData.oTradePlan = moTemplate.ShortPlan
                        End If
                    End If

                    'Apply spread settings
                    If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuSpreads Then
                        ' The spread plan is created first, then scaled by the pair weight read at
                        ' the signal entry bar. The ratio therefore follows the weighting in force
                        ' when the signal fired.
                        moTradePlanMgr.CreateSpreadPlan(oTradePlanData.oTradePlan, False)
                        oTradePlanData.oTradePlan.ApplySpreadRatio(oDP.PairWeight2(oOrder.nSigEntryRec))
                    End If

                    ' Each plotted order is sized at one unit, so the plot shows stop levels
                    ' rather than position size.
                    oTradePlanData.oTradePlan.InitialQuantity = 1

                    oTradePlanData.oStrategyOrder = New COrderStrategy
                    oTradePlanData.colPositions = New SortedList(Of Integer, CTradePlanPosition)
                    oTradePlanData.colOptionData = New SortedList(Of Integer, IOptionContract)

                    'Entering Data about the Trade
                    oTradePlanData.oDP = oDP
                    oTradePlanData.oOTDP = oOTDP
                    oTradePlanData.nSigRec = oOrder.nSigEntryRec
                    oTradePlanData.nStartRec = oOrder.nSigEntryRec
                    ' The working cursor nRec starts on the signal entry bar, the same bar as
                    ' nSigRec and nStartRec. nEndRec marks the order's exit bar.
                    oTradePlanData.nRec = oTradePlanData.nStartRec
                    oTradePlanData.nEndRec = oOrder.nExitRec

                    oTradePlanData.anLongScore = anLongScore
                    oTradePlanData.anShortScore = anShortScore
                    ' tComm takes the commissions configured in the analyze settings.
                    tComm = tSettings.tCommissions
                    oTradePlanData.tCommissions = tComm

                    oTradePlanData.nNumBarsPerYear = oOTDP.TradePeriodPC.NumBarsPerYear()

                    oTradePlanData.sStrategyName = sStrategyName
                    oTradePlanData.sUniqueID = sUniqueID

                    oTradePlanData.nUnderlyerLegID = oTradePlanData.oTradePlan.UnderlyerLegID()

                    ' Pre-sizes the per-order trade plan array to 11 slots, indices 0 to 10.
                    ReDim oTradePlanData.oStrategyOrder.aoOrderTradePlan(10)

                    ProcessPlan(oTradePlanData, True, oPlot, oStopsPlotInfo, oDisplaySettings)
                    ResetPlan(oTradePlanData.oTradePlan, oTradePlanData.oBasePlan)

                    ' Clearing the reference makes each loop pass build a fresh CTradePlanData. No
                    ' state carries over except the shared template plans.
                    oTradePlanData = Nothing

                End If
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' The filter lets FilterNativeException fill sError, which is appended to the logged
            ' stack. Exceptions the filter rejects propagate to the caller.
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Sub


    'Disabled
    Public Overrides Sub GetCurrentStops(sUniqueId As String, oDP As CNSDPBase, oSignals As CVotingSignalsBase, oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, oStopInfo As CStopInfoBase)

        'Disabled because this EXE needs to be async from UI components
        Dim sError As String = String.Empty

    End Sub

    'Disabled
    Public Overrides Sub ClickTrack(nButton As Short, nShift As Short, sUniqueID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, nPeriodicity As enuPeriodicity, nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, sName As String, nType As enuTrackType)

        'Disabled since the EXE is independent.
        Dim sError As String = String.Empty

    End Sub


    ''' <summary>
    ''' A plain left click, shift 0, opens the assistant dialog. A shift-left click, shift 1, goes
    ''' to DoVoteProbe, whose body is empty. Any other button or shift combination does nothing.
    ''' </summary>
    Public Overrides Sub ClickVote(nButton As Short, nShift As Short, sStrategyID As String, sBlockID As String, oDP As CNSDPBase, oResult As CVotingResultBase, oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, oSymbol As INSSymbol, nPeriodicity As enuPeriodicity, nCompression As Short, lRec As Integer, sStrategyPath As String)

        Dim sError As String = String.Empty
        Try

            If nButton = 1 And nShift = 0 Then
                DoAssistant(oDP, oResult)
            ElseIf nButton = 1 And nShift = 1 Then
                DoVoteProbe(oDP, oSignals, lRec)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Sub


    ''' <summary>
    ''' Returns False as soon as any condition in any step of the long or short base plan uses a
    ''' CStops_NextPivotPoint stop. Otherwise it returns True, including when no base template is
    ''' set. If a filtered exception is logged, the function ends without a Return and yields the
    ''' Boolean default, False.
    ''' </summary>
    Public Overrides Function MechanicalExits() As Boolean

        'Real trades:
        'If PRI, then mechanicalExits = False
        'Otherwise true

        Dim sError As String = String.Empty
        Try

            If moBaseTemplate Is Nothing = False Then
                Dim tp As ITradeStep
                Dim c As ITradeCondition
                For Each tp In moBaseTemplate.LongPlan.Steps
                    For Each c In tp.Conditions
                        If c.Stop Is Nothing = False AndAlso TypeOf c.Stop Is CStops_NextPivotPoint Then Return False
                    Next
                Next
                For Each tp In moBaseTemplate.ShortPlan.Steps
                    For Each c In tp.Conditions
                        If c.Stop Is Nothing = False AndAlso TypeOf c.Stop Is CStops_NextPivotPoint Then Return False
                    Next
                Next
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Function

    Friend Shared Function BlockName() As String
        Return BLOCK_NAME
    End Function

    ''' <summary>
    ''' The short ApplyPlan overload and GetStops pass True for bOneOrderOnly directly and do not
    ''' read this property.
    ''' </summary>
    Public Property OneOrderOnly() As Boolean
        Get
            Dim sError As String = String.Empty
            Try

                OneOrderOnly = mbOneOrderOnly

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
                LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbOneOrderOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the entry type under TradePlanExecution, plus the settings date and a fixed strategy
    ''' version string under General.
    ''' </summary>
    Friend Sub SaveINISettings(oIni As CIni)

        oIni.SaveData("TradePlanExecution", "EnterTrades", mnEntryType)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
        oIni.SaveData("General", "StrategyVersion", "2018 PR2S2")

    End Sub

    Friend Property BaseTemplate() As ITradePlanTemplate
        Get
            Return moBaseTemplate
        End Get
        Set(value As ITradePlanTemplate)
            moBaseTemplate = value
        End Set
    End Property

    ''' <summary>
    ''' Opens a modal assistant titled and keyed by this block's unique ID. Dispose is called
    ''' explicitly because a form shown with ShowDialog is not disposed when it closes.
    ''' </summary>
    Public Sub DoAssistant(oDP As CNSDPBase, oResult As CVotingResultBase)

        Dim sError As String = String.Empty
        Try

            Dim sTitle As String = "Assistant for " & Me.msUniqueID
            Dim sKey As String = Me.msUniqueID

            Dim oAsst As New FrmSystemAssistant(sTitle, Nothing, sKey, "", _
                                                "", "", "", False, enuSystemClass.enuSystemClassTrend)
            oAsst.ShowDialog()
            oAsst.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            LogError(ex, Err.Number, Err.Description, _
                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sError, False)
        End Try
    End Sub

    'Disabled in Strategy; no signal engine.
    Public Sub DoVoteProbe(oDP As CNSDPBase, oSignals As CVotingSignalsBase, nRec As Integer)
        Dim sError As String = String.Empty
    End Sub

    ''' <summary>
    ''' Builds orders from nRec through the last record using one signal array and no scores. It
    ''' allows only one order and takes the exit mode from MechanicalExits. Empty data returns at
    ''' once and leaves aoOrders untouched.
    ''' </summary>
    Friend Sub GetStops(oDP As CNSDPBase, anSig() As Integer, nRec As Integer, _
                                oSymbol As INSSymbol, tSettings As TypeAnalyzeSettings, _
                                sUniqueID As String, sStrategyName As String, _
                                nEntryType As ITradePlan.enuEntryType, _
                                ByRef aoOrders() As COrderStrategy)

        Dim oOTDP As COTDPBase

        If oDP.NumRec = 0 Then Exit Sub

        oOTDP = oDP

        ApplyPlan(oDP, oOTDP, oOTDP.ArrTBO, oOTDP.ArrClose, oOTDP.TradePeriodPC.NumBarsPerYear(), tSettings.tCommissions, _
                     Nothing, Nothing, anSig, Nothing, 1, _
                     aoOrders, nRec, oDP.NumRec - 1, Me.MechanicalExits, _
                     True, _
                     moTemplate, sUniqueID, sStrategyName, nEntryType)

    End Sub

    ''' <summary>
    ''' Forwards to the full overload with the block's own template, unique ID, display name and
    ''' entry type. This overload always passes True for bOneOrderOnly.
    ''' </summary>
    Friend Function ApplyPlan(oDP As CNSDPBase, oOTDP As COTDPBase, _
                    anTBO() As Integer, afClose() As Single, _
                    nNumBarsPerYear As Integer, tCommissions As TypeTradeCommissions, _
                    anLongScore() As Short, anShortScore() As Short, _
                    ByRef anSig() As Integer, anExitSig() As Integer, nNumSig As Integer, _
                    ByRef aoOrders() As COrderStrategy, _
                    nBeg As Integer, nEnd As Integer, bMechanicalExits As Boolean) As Integer

        Return ApplyPlan(oDP, oOTDP, anTBO, afClose, nNumBarsPerYear, tCommissions, _
                        anLongScore, anShortScore, _
                        anSig, anExitSig, nNumSig, _
                        aoOrders, _
                        nBeg, nEnd, bMechanicalExits, True, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

    End Function

    ''' <summary>
    ''' Returns the number of accepted orders and leaves aoOrders sized to exactly that count.
    ''' nNumSig sets the starting capacity of the order and extra-order arrays.
    ''' </summary>
    Friend Function ApplyPlan(oDP As CNSDPBase, oOTDP As COTDPBase, _
                    anTBO() As Integer, afClose() As Single, _
                    nNumBarsPerYear As Integer, _
                    tCommissions As TypeTradeCommissions, _
                    anLongScore() As Short, anShortScore() As Short, _
                    ByRef anSig() As Integer, anExitSig() As Integer, nNumSig As Integer, _
                    ByRef aoOrders() As COrderStrategy, _
                    nBeg As Integer, nEnd As Integer, bMechanicalExits As Boolean, bOneOrderOnly As Boolean, _
                    oTemplate As ITradePlanTemplate, sUniqueID As String, _
                    sStrategyName As String, nEntryType As ITradePlan.enuEntryType) As Integer

        Dim nOrders As Integer = 0

        ReDim aoOrders(nNumSig - 1)
        Dim aoExtraOrdersLong(nNumSig - 1) As Single
        Dim aoExtraOrdersShort(nNumSig - 1) As Single

        Dim bAdd As Boolean

        'Breaks any first order if signal is not in history.
        If oTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions Then
            Dim lRec As Integer
            For lRec = nBeg To nEnd
                If oDP.Date(lRec) >= oDP.OptionData.HistoryStartDate Then
                    Exit For
                Else
                    anSig(lRec) = 0
                    nBeg = lRec + 1
                End If
            Next
        End If

        'Check if LowerPeriodicy is set to use calculated values. Patterns, bars, etc.
        Dim oLowerDP As CNSDPBase
        ' A calculated period is built from finer base data. Bars dated before the first base-data
        ' record have their signals cleared and are skipped the same way as above.
        If oDP.Period.Calculated Then
            oLowerDP = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oDP.Period.BasePeriodicity, oDP.Period.BaseCompression)
            If oLowerDP Is Nothing = False AndAlso oLowerDP.NumRec > 0 Then
                Dim lRec As Integer
                For lRec = nBeg To nEnd
                    If oDP.Date(lRec) >= oLowerDP.Date(0) Then
                        Exit For
                    Else
                        anSig(lRec) = 0
                        nBeg = lRec + 1
                    End If
                Next
            End If
        End If

        'See if a trade plan can be generated for the signal; if so, create the order
        Dim enuSignalState As enuSignalState = enuSignalState.None
        Dim lRec2 As Integer
        ' In state None, bit 1 marks a long signal and bit 2 a short one. Long is tested first, so
        ' a bar with value 3 goes long. A rejected bit is cleared, and the other bit on that bar
        ' is not examined in the same pass.
        For lRec2 = nBeg To nEnd

            Select Case enuSignalState
                Case enuSignalState.None
                    If anSig(lRec2) And 1 Then
                        If IsValidEntry(True, anSig(lRec2), nEntryType) Then
                            enuSignalState = enuSignalState.PendingLong
                            ' For a long signal on bar 10, the state becomes PendingLong and lRec2
                            ' drops to 9. Next then returns to bar 10, where the pending branch
                            ' builds the order.
                            lRec2 = lRec2 - 1 'Apply strategy against the bar that matched condition, not the confirmation bar.
                            aoOrders(nOrders) = New COrderStrategy
                        Else
                            anSig(lRec2) = anSig(lRec2) And Not 1
                        End If
                    ElseIf anSig(lRec2) And 2 Then
                        If IsValidEntry(False, anSig(lRec2), nEntryType) Then
                            enuSignalState = enuSignalState.PendingShort
                            lRec2 = lRec2 - 1 'Apply strategy against the bar that matched condition, not the confirmation bar.
                            aoOrders(nOrders) = New COrderStrategy
                        Else
                            anSig(lRec2) = anSig(lRec2) And Not 2
                        End If
                    End If

                Case enuSignalState.PendingLong
                    ' The per-bar overload fills the current order slot and its extra-order
                    ' values, and returns whether a trade resulted. A failed attempt leaves the
                    ' slot allocated, and the next valid entry overwrites it.
                    If ApplyPlan(True, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, lRec2, nEnd, _
                                    lRec2, sStrategyName, tCommissions, aoOrders(nOrders), nNumBarsPerYear, _
                                    bMechanicalExits, oTemplate, sUniqueID, aoExtraOrdersLong(nOrders), aoExtraOrdersShort(nOrders)) Then
                        bAdd = True
                        'Check if LowerPeriodicy is set to use calculated values. Patters, bars, etc.
                        'Lower periodicity orders cannot extend over higher periodicity orders. They must end before or at the same time.
                        If oDP.Period.Calculated = True Then
                            If nOrders >= 0 Then
                                ' For calculated periods, an order is dropped if its first
                                ' trade-plan date is later than its last. It is also dropped if it
                                ' starts on or before the previous accepted order's final date, so
                                ' a start that equals the previous end is rejected.
                                If aoOrders(nOrders).aoOrderTradePlan Is Nothing = False AndAlso aoOrders(nOrders).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nOrders).fEntryValue <> 0 Then
                                    If aoOrders(nOrders).aoOrderTradePlan(0).dDate > aoOrders(nOrders).aoOrderTradePlan(aoOrders(nOrders).aoOrderTradePlan.Length - 1).dDate Then
                                        'Ignore order if first bar is higher periodicity
                                        bAdd = False
                                    ElseIf nOrders > 0 AndAlso aoOrders(nOrders - 1).aoOrderTradePlan Is Nothing = False AndAlso aoOrders(nOrders - 1).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nOrders).aoOrderTradePlan(0).dDate <= aoOrders(nOrders - 1).aoOrderTradePlan(aoOrders(nOrders - 1).aoOrderTradePlan.Length - 1).dDate Then
                                        'Ignore order if it begins before order before ends.
                                        bAdd = False
                                    End If
                                End If
                            End If
                        End If

                        ' Only accepted orders advance nOrders, so rejected orders reuse the same
                        ' slot. With bOneOrderOnly the scan stops after the first accepted order.
                        If bAdd Then
                            nOrders = nOrders + 1
                            If bOneOrderOnly Then Exit For
                        End If

                    End If
                    ' The state always returns to None, so scanning resumes on the bar after the
                    ' pending one whether or not an order was made.
                    enuSignalState = enuSignalState.None

                Case enuSignalState.PendingShort
                    ' Mirrors the long branch with the direction flag False, and applies the same
                    ' date checks.
                    If ApplyPlan(False, oDP, oOTDP, anTBO, anLongScore, anShortScore, anSig, lRec2, nEnd, _
                                    lRec2, sStrategyName, tCommissions, aoOrders(nOrders), nNumBarsPerYear, _
                                    bMechanicalExits, oTemplate, sUniqueID, aoExtraOrdersLong(nOrders), aoExtraOrdersShort(nOrders)) Then
                        bAdd = True
                        'Check if LowerPeriodicy is set to use calculated values. Patters, bars, etc.
                        'Lower periodicity orders cannot extend over higher periodicity orders. They must end before or at the same time.
                        If oDP.Period.Calculated = True Then
                            If nOrders >= 0 Then
                                If aoOrders(nOrders).aoOrderTradePlan Is Nothing = False AndAlso aoOrders(nOrders).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nOrders).fEntryValue <> 0 Then
                                    If aoOrders(nOrders).aoOrderTradePlan(0).dDate > aoOrders(nOrders).aoOrderTradePlan(aoOrders(nOrders).aoOrderTradePlan.Length - 1).dDate Then
                                        'Ignore order if first bar is higher periodicity
                                        bAdd = False
                                    ElseIf nOrders > 0 AndAlso aoOrders(nOrders - 1).aoOrderTradePlan Is Nothing = False AndAlso aoOrders(nOrders - 1).aoOrderTradePlan.Length > 1 AndAlso aoOrders(nOrders).aoOrderTradePlan(0).dDate <= aoOrders(nOrders - 1).aoOrderTradePlan(aoOrders(nOrders - 1).aoOrderTradePlan.Length - 1).dDate Then
                                        'Ignore order if it begins before order before ends.
                                        bAdd = False
                                    End If
                                End If
                            End If
                        End If

                        If bAdd Then
                            nOrders = nOrders + 1
                            If bOneOrderOnly Then Exit For
                        End If

                    End If
                    enuSignalState = enuSignalState.None

            End Select

        Next

        ' Shrinks the three arrays to the accepted count. When nOrders is 0, the upper bound
        ' becomes -1, which leaves empty arrays rather than Nothing.
        If nOrders <> nNumSig Then
            ReDim Preserve aoOrders(nOrders - 1), aoExtraOrdersLong(nOrders - 1), _
                aoExtraOrdersShort(nOrders - 1)
        End If

        'Calculate trade plan data (such as num shares) for every order.
        If nOrders > 0 Then
            ' Per-order values such as share counts are worked out only when at least one order
            ' exists, using the data's profit settings and the extra-order arrays.
            CalculateTradePlanOrders(oDP, anTBO, nNumBarsPerYear, _
                oDP.ProfitData, aoOrders, aoExtraOrdersLong, aoExtraOrdersShort, nOrders)
        End If

        ' The count returned here matches the length of aoOrders after the trim above.
        ApplyPlan = nOrders

    End Function

End Class
