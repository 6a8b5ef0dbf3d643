Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization
Imports EldeLin
Imports EldeLin.StaticSimulationService
Imports EldeLin.OSDP.OSDP
Imports EldeLin.OSDP.OSDP.CNSDP
Imports OSUtility
Imports OSUtility.modUtilityMain
Imports OSUtility.modVBUtilities
Imports OSUtility.modAppUtils
Imports System.Runtime.CompilerServices

Partial Public Class CBlockTradePlans
    Inherits CStrategyBlockBase
    Implements ISerializable

#Region " Aug 14   Block Voting Base Functions "

    Public Overrides Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

        Dim sError As String = String.Empty
        Try

            'we know how many periods we will have, set them up
            mcolTimeframes = New SortedList(New CPeriod, nNumPCs)

            Dim oPeriod As CPeriod
            Dim nPeriod As Integer

            For nPeriod = 0 To nNumPCs - 1
                ' Both arrays must hold at least nNumPCs elements.
                oPeriod = New CPeriod(CType(anPeriodicity.GetValue(nPeriod), enuPeriodicity), CType(anCompression.GetValue(nPeriod), Short))
                ' SortedList.Add throws ArgumentException when the same periodicity and
                ' compression appear twice.
                mcolTimeframes.Add(oPeriod, oPeriod)
            Next nPeriod

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            ' The When filter runs before the stack unwinds, so the native exception pointers can
            ' still be read. Exceptions the filter rejects are not caught here and go on to the
            ' caller.
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try
    End Sub

    Public Overrides Sub GetParameterList(ByVal colList As SortedList)

        Dim sError As String = String.Empty
        Try
            Dim oTradePlanBase As ITradePlan
            Dim colPrimary As SortedList
            Dim colPrimaryParams As SortedList
            Dim colSecondary As SortedList
            Dim colSecondaryParams As SortedList

            Dim oTradeStep As ITradeStep
            Dim oTradeCondition As ITradeCondition
            Dim oPlottable As INSPlottable
            Dim nStep As Integer, nCondition As Integer, nOrder As Integer, nStop As Integer
            Dim nParam As Integer
            Dim bLong As Boolean

            oTradePlanBase = moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan) 'flips short plan, no worries

            oTradePlanBase.SetPlanDirection(IOrder.enuOrderAction.enuBuy)

            ' With CopyLong, one "Both" group is built from the long plan and the loop ends after
            ' the first pass. Otherwise "Long" and "Short" groups are built in turn.
            bLong = moBaseTemplate.CopyLong

            'do this at least once, for both only or long
            For nStop = 0 To 1
                'nStop = 0 indicates copy long or both plans
                'nStop = 1 indicates copy short plan only

                'level one (top, First level) indicates plan direction, long or short

                'create the level one collection
                colPrimary = New SortedList(New CaseInsensitiveComparer)
                ' These group keys must match the ones SetParameters looks up.
                If (bLong = True) Then
                    colList.Add("Both", colPrimary) 'insert step collection into list
                    oTradePlanBase = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
                ElseIf (nStop = 0) Then
                    colList.Add("Long", colPrimary)
                    oTradePlanBase = moTradePlanMgr.CloneTradePlan(moBaseTemplate.LongPlan)
                End If

                If (nStop = 1) Then
                    colList.Add("Short", colPrimary)
                    oTradePlanBase = moTradePlanMgr.CloneTradePlan(moBaseTemplate.ShortPlan)
                End If

                'if we have no base, then just return an empty collection
                If (oTradePlanBase Is Nothing) Then Exit Sub

                'Add tradeplan related inputs, for each step
                'For each step, add conditions and sl/tr
                'For each condition, add orders
                For nStep = 0 To oTradePlanBase.Steps.Count - 1
                    'create the second level collection, for the step
                    colSecondary = New SortedList(New CaseInsensitiveComparer)
                    ' Labels are 1-based ("Step 1" for index 0), and SetParameters rebuilds the
                    ' same strings to find them.
                    colPrimary.Add("Step " & (nStep + 1), colSecondary) 'insert step collection into list
                    oTradeStep = oTradePlanBase.Steps(nStep)

                    colSecondary.Add("QuantityPercent", enuParamType.enuParamTypeFloat)

                    'create third level collection, for the condition
                    For nCondition = 0 To oTradeStep.Conditions.Count - 1
                        oTradeCondition = oTradeStep.Conditions(nCondition)
                        colSecondaryParams = New SortedList(New CaseInsensitiveComparer)
                        colSecondary.Add("Condition " & (nCondition + 1), colSecondaryParams)

                        'for each order, see if the user defined SL/TR values
                        For nOrder = 0 To oTradeCondition.Orders.Count - 1
                            colPrimaryParams = New SortedList(New CaseInsensitiveComparer)

                            colSecondaryParams.Add("Order " & (nOrder + 1), colPrimaryParams)
                            colPrimaryParams.Add("QuantityPercent", enuParamType.enuParamTypeFloat) 'next phase, after feature is working, because we plan on having more than one order
                            colPrimaryParams.Add("StopLevel", enuParamType.enuParamTypeFloat)
                            colPrimaryParams.Add("LimitLevel", enuParamType.enuParamTypeFloat)
                            colPrimaryParams.Add("TimeLimit", enuParamType.enuParamTypeInteger)
                            colPrimaryParams.Add("ATRPeriods", enuParamType.enuParamTypeInteger)
                        Next nOrder

                        ' A fresh collection is made for every condition but is attached only when
                        ' the condition has a stop.
                        colPrimaryParams = New SortedList(New CaseInsensitiveComparer)
                        'add stop related inputs, for each condition
                        If (oTradeCondition.Stop Is Nothing = False) Then
                            ' The stop group is keyed by the stop's name, so values reach
                            ' SetParameters only if the name is the same there.
                            colSecondaryParams.Add(oTradeCondition.Stop.Name, colPrimaryParams)
                            oPlottable = oTradeCondition.Stop

                            colPrimaryParams.Add("UseClosePrice", enuParamType.enuParamTypeBoolean)
                            colPrimaryParams.Add("Unit", enuParamType.enuParamTypeInteger)

                            For nParam = 0 To oPlottable.NumParameters - 1
                                colPrimaryParams.Add(CType(oPlottable, CPlottableBase).ParameterName(nParam), oPlottable.ParameterType(nParam))
                            Next nParam
                        End If
                    Next nCondition
                Next nStep
                ' With CopyLong, the single "Both" group already covers the short side.
                If (bLong = True) Then Exit For
            Next nStop
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try


    End Sub

    Public Overrides Sub SetParameters(ByVal colList As SortedList, _
                                       ByVal bResetTraining As Boolean)

        Dim sError As String = String.Empty
        Try
            Dim oDBConn As CADOConnection
            Dim oTradePlanBase As ITradePlan
            Dim colThisPlan As SortedList
            Dim colPrimary As SortedList
            Dim colSecondary As SortedList
            Dim colPrimaryParams As SortedList
            Dim colSecondaryParams As SortedList

            Dim oTradeStep As ITradeStep
            Dim oTradeCondition As ITradeCondition
            Dim oTradePlanOrder As ITradePlanOrder
            Dim oTypeStopInfo As ITradeCondition.TypeStopInfo
            Dim nStep As Integer, nCondition As Integer, nOrder As Integer, nStop As Integer
            Dim nParam As Integer
            Dim bLong As Boolean
            Dim bShort As Boolean
            Dim bBoth As Boolean

            ' The connection is created here but opened only after both plans are updated.
            oDBConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msStrategyPath)

            'do this at least once, for both only or long
            For nStop = 0 To 1
                bBoth = colList.Contains("Both")
                bLong = colList.Contains("Long")
                bShort = colList.Contains("Short")

                ' "Both" takes precedence over "Long" and "Short". Both passes read the same
                ' group, the first into the long plan and the second into the short plan.
                If bBoth Then
                    If nStop = 0 Then
                        oTradePlanBase = moBaseTemplate.LongPlan
                    Else
                        oTradePlanBase = moBaseTemplate.ShortPlan
                    End If
                    colThisPlan = colList("Both")
                ElseIf nStop = 0 And bLong Then
                    oTradePlanBase = moBaseTemplate.LongPlan
                    colThisPlan = colList("Long")
                ElseIf bShort Then
                    ' With only "Short" present, the short plan is handled in the first pass and
                    ' the loop stops there.
                    oTradePlanBase = moBaseTemplate.ShortPlan
                    colThisPlan = colList("Short")
                End If


                'if we have no base, then just return an empty collection
                If oTradePlanBase Is Nothing Then Exit Sub

                'For each step, add sl/tr
                'For each condition, add orders
                For nStep = 0 To oTradePlanBase.Steps.Count - 1
                    ' Any step, condition, order or key missing from colList leaves the current
                    ' value unchanged, so partial lists are accepted.
                    If colThisPlan.Contains("Step " & (nStep + 1)) = True Then
                        oTradeStep = oTradePlanBase.Steps(nStep)
                        colPrimary = colThisPlan("Step " & (nStep + 1))

                        'create second level collection, for the condition
                        For nCondition = 0 To oTradeStep.Conditions.Count - 1
                            If colPrimary.Contains("Condition " & (nCondition + 1)) = True Then
                                oTradeCondition = oTradeStep.Conditions(nCondition)
                                colSecondary = colPrimary("Condition " & (nCondition + 1))

                                'for each order, see if the user defined SL/TR values
                                For nOrder = 0 To oTradeCondition.Orders.Count - 1
                                    If colSecondary.Contains("Order " & (nOrder + 1)) = True Then
                                        oTradePlanOrder = oTradeCondition.Orders.Item(nOrder)
                                        colPrimaryParams = colSecondary("Order " & (nOrder + 1))
                                        If colPrimaryParams.Contains("StopLevel") = True Then
                                            ' Values are narrowed to Single. A value that cannot
                                            ' be converted throws InvalidCastException.
                                            oTradePlanOrder.StopOffset = CSng(colPrimaryParams.Item("StopLevel"))
                                        End If
                                        If colPrimaryParams.Contains("LimitLevel") = True Then
                                            oTradePlanOrder.LimitOffset = CSng(colPrimaryParams.Item("LimitLevel"))
                                        End If
                                        If colPrimaryParams.Contains("TimeLimit") = True Then
                                            ' CInt rounds half to even: 2.5 becomes 2 and 3.5
                                            ' becomes 4.
                                            oTradePlanOrder.TimeLimit = CInt(colPrimaryParams.Item("TimeLimit"))
                                        End If
                                        If colPrimaryParams.Contains("ATRPeriods") = True Then
                                            oTradePlanOrder.ATRPeriods = CInt(colPrimaryParams.Item("ATRPeriods"))
                                        End If
                                    End If
                                Next nOrder

                                'now, we set the stop name. We do this by either matching up the first
                                'available stop, or the name will be changed from the children windows
                                'to reflect teh currently selected stop algorithm
                                If oTradeCondition.Stop Is Nothing = False Then
                                    If colSecondary.Contains(oTradeCondition.Stop.Name) Then

                                        oTypeStopInfo = oTradeCondition.StopInfo
                                        colSecondaryParams = colSecondary(oTradeCondition.Stop.Name)
                                        If colSecondaryParams.Contains("UseClosePrice") = True Then
                                            oTypeStopInfo.bUseClosePrice = CBool(colSecondaryParams.Item("UseClosePrice"))
                                        End If
                                        If colSecondaryParams.Contains("Unit") = True Then
                                            ' Casting to an enum accepts any integer. No range
                                            ' check is made here.
                                            oTypeStopInfo.nUnit = CType(colSecondaryParams.Item("Unit"), enuPriceUnit)
                                        End If

                                        'add stop related inputs, for each condition
                                        For nParam = 0 To oTypeStopInfo.nNumParams - 1
                                            ' Values are matched by name against the names
                                            ' GetParameterList took from the stop's plottable
                                            ' parameters. Names that differ are skipped.
                                            If colSecondaryParams.Contains(oTypeStopInfo.asParamNames(nParam)) Then
                                                oTypeStopInfo.afParamValues(nParam) = CSng(colSecondaryParams.Item(oTypeStopInfo.asParamNames(nParam)))
                                            End If
                                        Next nParam
                                    End If
                                End If

                            End If
                        Next nCondition
                    End If
                Next nStep

                If bBoth Then
                    If nStop = 0 Then
                        ' A clone of the edited plan is stored back into the base template.
                        moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTradePlanBase)
                    Else
                        moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlanBase)
                    End If
                ElseIf nStop = 0 And bLong Then
                    moBaseTemplate.LongPlan = moTradePlanMgr.CloneTradePlan(oTradePlanBase)
                ElseIf bShort Then
                    moBaseTemplate.ShortPlan = moTradePlanMgr.CloneTradePlan(oTradePlanBase)
                    If nStop = 0 Then Exit For
                End If
            Next nStop

            'should only save the template once... argh.
            oDBConn.Open()
            Try
                ' The template is written once, after both passes, under msUniqueID, to the file named
                ' by msStrategyPath.
                SaveTemplateData(oDBConn, moBaseTemplate, msUniqueID)
            Finally
                oDBConn.Close()
                oDBConn.Dispose()
            End Try

            ' moTemplate is rebuilt from the updated base so that Analyze sees the new values.
            moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try
    End Sub

    Public Overrides Sub SetBlocks(ByVal sBaseStrategy As String,
                                   ByVal asBaseUniqueID() As String,
                                   ByVal asStrategy() As String,
                                   ByVal asUniqueID() As String,
                                   ByVal nIndex As Integer,
                                   ByVal bSaveSettings As Boolean)
        Dim sError As String = String.Empty
        Try

            'this should do pretty much the same as in OSExec
            'the only difference is the location of settings and database files
            'everything else should remain the same

            Dim oDBConn As CADOConnection
            Dim sStrategy As String
            Dim sUniqueID As String
            Dim sStrategyFile As String
            Dim sOldUniqueID As String
            Dim oIni As CIni
            Dim eError As ITradePlan.enuValidationError
            Dim sMessage As String

            ' Without a strategy list, the base strategy is used with the base unique ID at
            ' nIndex. nIndex must be within whichever arrays are read.
            If asStrategy Is Nothing Then
                sStrategy = sBaseStrategy
                sUniqueID = asBaseUniqueID(nIndex)
            Else
                sStrategy = asStrategy(nIndex)
                sUniqueID = asUniqueID(nIndex)
            End If

            ' For example, a strategy "Trend" gives UserAppPath & "\Strategies\Trend.ots".
            sStrategyFile = UserAppPath & "\Strategies\" & sStrategy & ".ots"

            oDBConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & sStrategyFile, "")


            ' msUniqueID is switched to the selected block's ID so the template load and the
            ' settings section below read that block's data.
            sOldUniqueID = msUniqueID
            msUniqueID = sUniqueID

            Try
                oDBConn.Open()
                Try
                    moBaseTemplate = LoadTemplateData(moTradePlanMgr, sStrategy, msUniqueID, oDBConn)
                    ' moTemplate is the copy used for analysis and display. moBaseTemplate stays the
                    ' source for parameters and saving.
                    moTemplate = moTradePlanMgr.CloneTemplate(moBaseTemplate)
                Finally
                    oDBConn.Close()

                    oDBConn.Dispose()
                End Try

                ' A missing template counts as invalid, and Analyze then produces no orders. The
                ' validation error and message are not used further.
                mbTemplateValid = If(moBaseTemplate Is Nothing = True, False, moBaseTemplate.ValidateForStrategies(eError, sMessage))

                ' Settings are read from the same .ots file, in the section named by the loaded
                ' block's ID.
                oIni = New CIni(sStrategyFile, msUniqueID, "", Nothing)
                ApplySettings(oIni)
                oIni.Dispose()
            Finally
                ' The block's own ID is restored before any settings are saved.
                msUniqueID = sOldUniqueID
            End Try

            'Now we set this as the initial values for block override
            If bSaveSettings = True Then
                ' Settings go to the base strategy's file, which may differ from the file the
                ' template was loaded from.
                sStrategyFile = UserAppPath & "\Strategies\" & sBaseStrategy & ".ots"
                DeleteSettings(sStrategyFile)
                SaveSettings(sStrategyFile, True)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try
    End Sub

    Public Overrides Sub Analyze(ByVal oDP As CNSDPBase, _
                                 ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal nStartRec As Integer, _
                                 ByVal nNumRec As Integer, _
                                 ByVal bOptimize As Boolean, _
                                 ByRef tSettings As TypeAnalyzeSettings, _
                                 ByVal oSymbol As INSSymbol, _
                                 ByVal oResult As CVotingResultBase, _
                                 ByRef oSignals As CVotingSignalsBase, _
                                 ByRef anScoreLong() As Short, _
                                 ByRef anScoreShort() As Short)

        Dim sError As String = String.Empty
        Try
            Dim oPeriod As New CPeriod(nPeriodicity, nCompression)
            Dim aoOrderStrategy() As COrderStrategy = Nothing
            Dim aoNoOrders() As COrderStrategy
            Dim nNumOrders As Integer
            Dim nNumVotesValid As Integer
            ' Option Strict Off lets this narrowing pass the compiler. A dp that is not a
            ' COTDPBase throws InvalidCastException here.
            Dim oDPSrc As COTDPBase = oDP
            Dim anVoteFiltered() As Integer = Nothing


            Dim aoTradePlanVote() As TypePatternSystemInfo = Nothing
            Dim nNumVoteInfos As Integer
            Dim anVoteIndexes() As Integer
            Dim n As Integer
            Dim lTemp As Long
            Dim anTempVoteIndexes() As Integer
            Dim oVotingSignals As CVotingSignalsBase
            Dim nIndex As Integer
            Dim anSignals() As Short = Nothing, anConfirms() As Short = Nothing
            Dim anVoteSignals() As Short = Nothing


            'start out with an empty order array

            Dim afLastTargetValue As Single
            aoNoOrders = New COrderStrategy() {}

            lTemp = Now.Ticks

            'figure out if we have single or multiple voting objects
            If oSignals.NumChildSignals > 1 Then
                ' With several child signals, the filtered votes, plan votes, signals and confirms
                ' all come from child 0 alone. The chaining loop below starts at child 1, so child
                ' 0 never joins the chained set.
                nNumVotesValid = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteFiltered, aoTradePlanVote, anSignals, anConfirms)
            Else
                ' A single-signal object supplies its own votes. Votes are fetched over records 0
                ' to oDP.NumRec, whatever nStartRec and nNumRec are, and before the empty-data
                ' check.
                nNumVotesValid = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteFiltered, aoTradePlanVote, anSignals, anConfirms)
            End If

            'anyway, if no votes, we need to set then to zero to indicate no order
            If oDP.NumRec <= 0 OrElse nNumRec <= 0 OrElse moBaseTemplate Is Nothing OrElse moTemplate Is Nothing OrElse mbTemplateValid = False OrElse nNumVotesValid <= 0 Then
                ' Every exit path writes an empty vote line and zero orders for this timeframe, so
                ' results from an earlier run are not left standing for it.
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoNoOrders)
                Exit Sub
            End If

            'if the template should operate on options and we don't have options data
            'then load the options into the dp
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions AndAlso oDPSrc.OptionData Is Nothing Then
                ' Options data is loaded only when the dp has none yet, so later calls on the same
                ' dp reuse it.
                oDPSrc.OptionData = goGlobals.goOptionsTelvoDexager.LoadOptionable(oDPSrc.Symbol, oDPSrc.Country, oDPSrc.Exchange, enuSymbolType.enuSymbolTypeOption)
            End If

            'if the template targets options and the dp doesn't support options then there's nothing else we can do...
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuOptions AndAlso oDP.SupportsOptions = False Then
                ' This runs after the load above, so a dp can still be rejected once its options
                ' data is in place.
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoNoOrders)
                Exit Sub
            End If

            'if the template targets underlyings and the dp is neither a spread nor a forex pair then don't trade...
            If moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuStocksFutures AndAlso _
               (oDP.SymbolType <> enuSymbolType.enuSymbolTypeStockSpread AndAlso oDP.SymbolType <> enuSymbolType.enuSymbolTypeForex) Then
                ' Taken with the two checks below: an underlying template trades only a spread or
                ' forex pair that is a pair trader, and such a pair trader trades only an
                ' underlying template. A spread or forex pair that is not a pair trader still
                ' trades any other target.
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoNoOrders)
                Exit Sub
            End If

            'if the dp is a spread or a forex pair and it is a pair trade, but the template is targeting something else, then don't trade
            If oDP.SymbolType = enuSymbolType.enuSymbolTypeStockSpread OrElse oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                If oDP.IsPairTrader = True AndAlso moTemplate.Target <> ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoNoOrders)
                    Exit Sub
                End If
            End If

            'if the dp is a spread or a forex pair, but not a pair trade, and the template targets underlyings, then don't trade
            If oDP.SymbolType = enuSymbolType.enuSymbolTypeStockSpread OrElse oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                If oDP.IsPairTrader = False AndAlso moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.enuStocksFutures Then
                    oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                    oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, 0, aoNoOrders)
                    Exit Sub
                End If
            End If

            'create a new voting signals object, this will be used to store the on where we
            'chain votingsignals objects, from the children of oSignals
            oVotingSignals = New CVotingSignals("", False, False, False, 0)

            'copy over only those children with vote, do expensive analysis right here, either
            'when there is no vote or when we analyze the security
            For n = 1 To oSignals.NumChildSignals - 1
                'add the children within this group to the new temp base security signals
                If oSignals.ChildSignals(n).HasVote = True Then
                    'no need to analyze
                    oVotingSignals.NumChildSignals += 1
                    ' Children that already carry a vote are reused as they are. Children with
                    ' tracks but no vote are analyzed first. A child with neither is left out of
                    ' the chained set.
                    oVotingSignals.ChildSignals(oVotingSignals.NumChildSignals - 1) = oSignals.ChildSignals(n)
                ElseIf oSignals.ChildSignals(n).HasTracks = True Then
                    'analyze this signal
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(n), anScoreLong, anScoreShort)
                    oVotingSignals.NumChildSignals += 1
                    oVotingSignals.ChildSignals(oVotingSignals.NumChildSignals - 1) = oSignals.ChildSignals(n)
                End If
            Next n


            'NOTE: if the template changes the trendscore value (ie. inverts), then
            'we shouldn't be analyzing the system here. We should immediately switch what
            'system we are trading in SetSymbol, and trade it here.
            If oVotingSignals.NumChildSignals > 0 Then
                'vote here
                If oVotingSignals.NumChildSignals > 1 Then
                    ' Several chained children are voted together through moVote. The same array
                    ' is passed for both signals and confirms.
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oVotingSignals, anScoreLong, anScoreShort)
                    nNumVoteInfos = oVotingSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteIndexes, Nothing, anVoteSignals, anVoteSignals)
                Else
                    ' A single chained child needs no combined vote and supplies its own range
                    ' directly.
                    nNumVoteInfos = oVotingSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVoteIndexes, Nothing, anVoteSignals, anVoteSignals)
                End If
            End If

            'cleanup references
            If nNumVoteInfos = 0 Then anVoteIndexes = Nothing

            'pass in a copy of the filtered votes, the plan may modify it
            ReDim anTempVoteIndexes(nNumVotesValid - 1)
            ' CopyTo copies the whole of anVoteFiltered, so VotedSignalsRange must return no more
            ' entries than nNumVotesValid or CopyTo throws. The early exit above ensures
            ' nNumVotesValid is at least 1, so the ReDim bound is never negative.
            anVoteFiltered.CopyTo(anTempVoteIndexes, 0)
            ' The end record is inclusive: nStartRec 100 with nNumRec 50 gives records 100 to 149.
            nNumOrders = ApplyPlan(oDP, oDPSrc, oDPSrc.ArrTBO, oDPSrc.ArrClose(), oDPSrc.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anSignals, anConfirms, anTempVoteIndexes, anVoteIndexes, nNumVotesValid, aoOrderStrategy, nStartRec, nStartRec + nNumRec - 1, MechanicalExits, mbOneOrderOnly, moTemplate, msUniqueID, msStrategyDisplayName, mnEntryType)

            If nNumOrders > 0 Then
                For nIndex = 0 To nNumOrders - 1
                    afLastTargetValue = 0.0
                    If (Not aoOrderStrategy(nIndex).aoOrderTradePlan Is Nothing) AndAlso aoOrderStrategy(nIndex).aoOrderTradePlan.Length > 1 Then
                        Dim nOrder As Integer
                        For nOrder = 0 To aoOrderStrategy(nIndex).aoOrderTradePlan.Length - 1
                            afLastTargetValue += aoOrderStrategy(nIndex).aoOrderTradePlan(nOrder).fQuantity
                        Next nOrder
                    End If
                Next nIndex
            End If


            'if we are not an AI strategy (aka Tetrix TA System) then calculate orders
            'because most likely custom users will not know how to do this
            If Me.mbAIStrategy = False Then
                CBlockStops.CalculateOrdersAdvisorV2(aoOrderStrategy, nNumOrders, nNumVotesValid, anSignals, anConfirms)
            End If

            'generate the votes
            oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumVotesValid, anTempVoteIndexes, aoTradePlanVote, anSignals, anConfirms)
            ' The vote line above is built from anTempVoteIndexes, the copy ApplyPlan may have
            ' altered, not from the original anVoteFiltered.
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nNumOrders, aoOrderStrategy)
            ' Only a full analysis advances the tick count for this timeframe. Every early exit
            ' above leaves it unchanged.
            oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) = oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) + 1

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try
    End Sub

    Public Overrides Sub Plot(ByVal sUniqueID As String,
                              ByVal sName As String,
                              ByVal oDP As CNSDPBase,
                              ByVal nPeriodicity As enuPeriodicity,
                              ByVal nCompression As Short,
                              ByVal nStartRec As Integer,
                              ByVal nNumRec As Integer,
                              ByVal oSymbol As INSSymbol,
                              ByVal oResult As CVotingResultBase,
                              ByVal oSignals As CVotingSignalsBase,
                              ByVal oPlot As CSystemPlotExBase,
                              ByVal oDisplaySettings As INSDisplaySettings,
                              ByRef tSettings As TypeAnalyzeSettings)

        Dim sError As String = String.Empty
        Try
            PlotEx(sUniqueID, sName, oDP, nPeriodicity, nCompression, nStartRec, nNumRec, oSymbol, oResult, oSignals, oPlot, oDisplaySettings, Nothing, tSettings)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sError)
            modOTError.LogError(ex, Err.Number, Err.Description, String.Concat(ex.StackTrace, ControlChars.NewLine, ControlChars.NewLine, _
            "NATIVE EXCEPTION INFO/STACK:", ControlChars.NewLine, sError), False)
        End Try
    End Sub

#End Region


End Class
