' Handles this strategy block's reactions to script change notifications, which reload its
' settings and clear cached stops. It also registers stops with default parameter ranges and runs
' the per-period analysis that turns voted signals into orders and vote lines. AnalyzePC reads the
' base signals from oSignals and runs child voting blocks through moVote. It then passes the
' shared signal and score arrays through the stop, entry and re-entry preparation steps, applies
' the stops, can overwrite the scores with advisor values read from an INI file, and writes the
' results back to oSignals. The remaining members save execution settings and validate or create
' the database tables, all named with the msUniqueID prefix.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Data.OleDb
Imports EldeLin
Imports OSUtility
Imports OSStops


Partial Public Class CBlockStops
    Inherits CStrategyBlockBase

    'local variable(s) to hold property value(s)

    Public Overrides ReadOnly Property VBAScriptNotifyName() As String
        Get
            ' Passed to the exception filter in the Catch clause, then appended to the logged
            ' stack trace after the "NATIVE EXCEPTION INFO/STACK" header.
            Dim sNativeInfo As String = String.Empty

            Try
                ' If Name() throws and the error is caught, no value is assigned, so the property
                ' returns Nothing.
                VBAScriptNotifyName = Name()
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Log error
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property VBAScriptNotifyPriority() As enumNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' The priority is fixed; it does not depend on any block state.
                VBAScriptNotifyPriority = enumNotifyPriority.enuMedium
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Log error
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only deleted filter scripts matter here; any other script type leaves settings and cached
    ''' stops untouched.
    ''' </summary>
    Public Overrides Sub VBAScriptDeleted(ByVal nType As enumVBAScriptType, ByVal sProgID As String)
        Dim sNativeInfo As String = String.Empty

        Try
            If nType <> enumVBAScriptType.enuFilter Then Exit Sub
            ' With no stored strategy path there are no settings to reload.
            If msStrategyPath Is Nothing Then Exit Sub

            ' Settings are reloaded before the cache is cleared, so stops computed afterwards use
            ' the reloaded configuration.
            Me.LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
            ResetCachedStops()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Log error
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reloads once per notification if any changed script is a filter. For example, types {other,
    ''' filter, other} stop the scan at index 1 and trigger a single reload.
    ''' </summary>
    Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
        Dim sNativeInfo As String = String.Empty
        Dim bChanged As Boolean

        Try
            If msStrategyPath Is Nothing Then Exit Sub

            Dim i As Integer

            For i = 0 To anType.Length - 1
                ' GetValue returns Object, so the enum value is converted with CInt before the
                ' comparison.
                If CInt(anType.GetValue(i)) = enumVBAScriptType.enuFilter Then
                    bChanged = True
                    Exit For
                End If
            Next i
            If Not bChanged Then Exit Sub

            Me.LoadSettings(msStrategyPath, "", "", msStrategyPassWord)
            ResetCachedStops()
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Log error
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing; each reload already happens inside VBAScriptChanged.
    ''' </summary>
    Public Overrides Sub VBAScriptChangedFinalCall()
    End Sub

    Public Property CacheExits() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                CacheExits = mbCacheExits
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Log error
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCacheExits = Value
            ' Turning caching off clears the existing cache at once; turning it on keeps what is
            ' already cached.
            If Not mbCacheExits Then
                ResetCache()
            End If
        End Set
    End Property

    Public Property UseEntries() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                UseEntries = mbUseEntries
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Log error
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbUseEntries = Value
        End Set
    End Property

    Friend Property ReversingSignals() As Boolean
        Get
            ReversingSignals = mbReversingSignals
        End Get
        Set(ByVal Value As Boolean)
            mbReversingSignals = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes ownership of oStop: a duplicate name causes the passed object to be disposed, so
    ''' callers must not use it after the call.
    ''' </summary>
    Friend Sub AddStop(ByVal oStop As CStopBase)
        Dim nParam As Integer
        Dim nNumParam As Integer
        Dim tSI As New TypeStopInfo(oStop)

        ' Don't allow duplicate stops
        If mcolStops.Contains(oStop.Name) Then
            oStop.Dispose()
            Exit Sub
        End If

        ' A next-pivot-point stop clears mbMechanicalExits, and that flag is later passed to
        ' ApplyStops.
        If TypeOf oStop Is CStops_NextPivotPoint Then
            mbMechanicalExits = False
        End If

        tSI.bEnabled = True
        tSI.bOptimize = False
        With tSI.oStop
            nNumParam = .NumParameters()
            ' ReDim to nNumParam - 1 gives empty arrays when the stop has no parameters, and the
            ' loop below then does nothing.
            ReDim tSI.abOptimize(nNumParam - 1)
            ReDim tSI.afDefParam(nNumParam - 1)
            ReDim tSI.afOptParam(nNumParam - 1)
            ReDim tSI.afMinParam(nNumParam - 1)
            ReDim tSI.afMaxParam(nNumParam - 1)
            ReDim tSI.afIncParam(nNumParam - 1)
            For nParam = 0 To nNumParam - 1
                tSI.abOptimize(nParam) = False
                ' Enum and boolean parameters keep zero in every range array. Numeric ones get
                ' default, min and max all set to the current value with increment 1, so their
                ' optimization range is one value until it is edited.
                If (.ParameterType(nParam) <> enuParamType.enuParamTypeEnum) And (.ParameterType(nParam) <> enuParamType.enuParamTypeBoolean) Then
                    tSI.afDefParam(nParam) = .ParameterValue(nParam)
                    tSI.afMinParam(nParam) = .ParameterValue(nParam)
                    tSI.afMaxParam(nParam) = .ParameterValue(nParam)
                    tSI.afIncParam(nParam) = 1
                End If
            Next nParam
        End With
        ' Stops are keyed by name, the same key checked for duplicates above.
        mcolStops.Add(oStop.Name, tSI)
    End Sub

    ''' <summary>
    ''' Names missing from gcolAllStops are ignored silently. Checking mcolStops first avoids
    ''' creating a stop object only for it to be disposed as a duplicate.
    ''' </summary>
    Friend Sub AddStop(ByVal sStopName As String)
        Dim sStopInfo As String
        If Not mcolStops.Contains(sStopName) Then
            If gcolAllStops.Contains(sStopName) Then
                sStopInfo = CStr(gcolAllStops.Item(sStopName))
                Me.AddStop(CVotingEngineLib.CreateStopObject(sStopInfo))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs one analysis pass for one periodicity and compression: base signals, child votes,
    ''' preparation steps, stop application, optional advisor scores, then vote line and orders
    ''' written back into oSignals.
    ''' </summary>
    Private Sub AnalyzePC(ByVal oPeriod As CPeriod, ByVal oDP As CNSDPBase, ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oProfitData As IProfitData, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSignals As CVotingSignalsBase)
        Dim bOptimized As Boolean
        Dim oSignalsCopy As CVotingSignalsBase
        Dim anSignalRange() As Integer
        Dim nNumSignal As Integer
        Dim anSignal() As Integer
        Dim bSignalsPulsing As Boolean
        Dim anOB() As Short
        Dim anOS() As Short
        Dim aoOrders() As COrderStrategy
        Dim nNumOrder As Integer
        Dim nPatternSysOptStartRec As Integer
        Dim nPatternSysOptEndRec As Integer
        Dim nStopsOptStartRec As Integer
        Dim nStopsOptEndRec As Integer
        Dim i As Integer
        Dim oBaseData As COTDPBase
        Dim bOptimizeBlock As Boolean
        Dim nNumVotedSignal As Integer
        Dim anVotedSignal() As Integer
        Dim anVotedScore() As Short


        ' The cached stops belong to one symbol, so switching symbols clears them. This runs
        ' before the empty-data check, so msLastSymbol is updated even on passes that exit early.
        If mbCacheExits Then
            If String.Compare(oDP.Symbol, msLastSymbol) <> 0 Then
                ResetCachedStops()
                msLastSymbol = oDP.Symbol
            End If
        End If

        ' Or does not short-circuit here; both conditions are evaluated, and either one being true
        ' ends the pass with nothing written.
        If oDP.NumRec = 0 Or nNumRec <= 0 Then Exit Sub

        ' With several child signals, child 0 supplies the base signals and scores, and children
        ' from index 1 on act as extra voters.
        If oSignals.NumChildSignals > 1 Then
            nNumSignal = oSignals.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSignalRange, Nothing, anOB, anOS)
        Else
            nNumSignal = oSignals.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anSignalRange, Nothing, anOB, anOS)
        End If


        If nNumSignal > 0 Then
            'Run children blocks first (which may add votes)
            oSignalsCopy = New CVotingSignals("", False, False, False, 0)
            ' Children that already have votes are taken as they are. Children with only tracks
            ' are analyzed first so they have votes, then added. Children with neither are
            ' skipped.
            For i = 1 To oSignals.NumChildSignals - 1
                If oSignals.ChildSignals(i).HasVote Then
                    oSignalsCopy.NumChildSignals += 1
                    oSignalsCopy.ChildSignals(oSignalsCopy.NumChildSignals - 1) = oSignals.ChildSignals(i)
                ElseIf oSignals.ChildSignals(i).HasTracks Then
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignals.ChildSignals(i), Nothing, Nothing)

                    oSignalsCopy.NumChildSignals += 1
                    oSignalsCopy.ChildSignals(oSignalsCopy.NumChildSignals - 1) = oSignals.ChildSignals(i)
                End If
            Next
            If oSignalsCopy.NumChildSignals > 0 Then
                ' Two or more extra voters are combined by one more moVote.Analyze pass; a single
                ' one gives its voted signals directly.
                If oSignalsCopy.NumChildSignals > 1 Then
                    moVote.Analyze(oDP, oPeriod.Periodicity, oPeriod.Compression, nStartRec, nNumRec, bOptimize, tSettings, oSymbol, oResult, oSignalsCopy, Nothing, Nothing)
                    ' anVotedScore is passed for both score outputs; only anVotedSignal is used
                    ' afterwards.
                    nNumVotedSignal = oSignalsCopy.VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedSignal, Nothing, anVotedScore, anVotedScore)
                Else
                    nNumVotedSignal = oSignalsCopy.ChildSignals(0).VotedSignalsRange(oPeriod.Periodicity, oPeriod.Compression, 0, oDP.NumRec, anVotedSignal, Nothing, anVotedScore, anVotedScore)
                End If
            End If

            ' Nothing tells ApplyStops that there is no voted-signal filter. This also covers the
            ' case of no extra voters, where nNumVotedSignal stays 0.
            If nNumVotedSignal = 0 Then
                anVotedSignal = Nothing
            End If

            'Have we already applied optimization settings?
            bOptimizeBlock = CStrategyBlockUtils.NeedToOptimize(tSettings, mdSettingsDate, tSettings.bForceFullOptimization)

            'Get optimization intervals
            CStrategyBlockUtils.GetOptimizationIntervals(oDP, tSettings, nPatternSysOptStartRec, nPatternSysOptEndRec, nStopsOptStartRec, nStopsOptEndRec)

            ' The copy gives the preparation steps their own array. CopyTo requires anSignalRange
            ' to be no longer than nNumSignal.
            anSignal = New Integer(nNumSignal - 1) {}
            anSignalRange.CopyTo(anSignal, 0)

            ' Optimization runs if the caller asked for it or the block's settings need it. Each
            ' later step is also told to optimize when an earlier step did, and the results are
            ' combined with Or.
            bOptimized = PrepareStops(oDP, oSymbol, oResult, tSettings, bOptimize Or bOptimizeBlock, tSettings.nPass, anSignal, anOB, anOS, nNumSignal, nPatternSysOptStartRec, nPatternSysOptEndRec, nStopsOptStartRec, nStopsOptEndRec, bSignalsPulsing, oSignals)
            bOptimized = bOptimized Or PrepareEntryExecution(oDP, oSymbol, oResult, tSettings, oProfitData, bOptimized Or bOptimize Or bOptimizeBlock, tSettings.nPass, anSignal, anOB, anOS, nNumSignal, nPatternSysOptStartRec, nPatternSysOptEndRec, nStopsOptStartRec, nStopsOptEndRec, oSignals)
            bOptimized = bOptimized Or PrepareReEntryExecution(oDP, oSymbol, oResult, tSettings, oProfitData, bOptimized Or bOptimize Or bOptimizeBlock, tSettings.nPass, anSignal, anOB, anOS, nNumSignal, nPatternSysOptStartRec, nPatternSysOptEndRec, nStopsOptStartRec, nStopsOptEndRec, oSignals)

            ' With pulsing signals only an empty vote line is written; no stops are applied and no
            ' orders are set.
            If bSignalsPulsing Then
                'Set vote line
                oSignals.SetVoteLine(oPeriod.Periodicity, oPeriod.Compression, oDP.NumRec, 0, Nothing, Nothing, Nothing, Nothing, Nothing)
                Exit Sub
            End If

            ' Assigning to COTDPBase gives access to ArrTBO and TradePeriodPC; the assignment
            ' fails at run time if oDP is not that type.
            oBaseData = oDP

            ' Stops are applied over the inclusive record range nStartRec to nStartRec + nNumRec -
            ' 1; for example, start 100 with 50 records covers 100 to 149.
            nNumOrder = ApplyStops(oDP, oBaseData.ArrTBO, oDP.ArrClose(), oBaseData.TradePeriodPC.NumBarsPerYear, tSettings.tCommissions, anOB, anOS, anSignal, anVotedSignal, nNumSignal, aoOrders, nStartRec, nStartRec + nNumRec - 1, True, False, mbMechanicalExits, False, True)

            ' For non-AI strategies the advisor may overwrite anOB and anOS, and these are the
            ' scores written to the vote line below.
            If mbAIStrategy = False Then
                CalculateOrdersAdvisorV2(aoOrders, nNumOrder, nNumSignal, anOB, anOS)
            End If


            'Set vote line
            oSignals.SetVoteLineRange(oPeriod.Periodicity, oPeriod.Compression, 0, nNumSignal, anSignal, Nothing, anOB, anOS)

            'update orders
            oSignals.SetOrders(oPeriod.Periodicity, oPeriod.Compression, nNumOrder, aoOrders)

            ' The optimized flag only accumulates here; this method never clears it.
            tSettings.bOptimized = tSettings.bOptimized Or bOptimized Or bOptimizeBlock

            ' Counts completed passes for this periodicity and compression; the pulsing and
            ' empty-data exits do not increment it.
            oSignals.TickCount(oPeriod.Periodicity, oPeriod.Compression) += 1
        End If
    End Sub

    'Calculates scores for normal orders requires that the price bar # for the order entry is loaded
    Friend Shared Sub CalculateOrdersAdvisorV2(ByVal aoOrders() As COrderStrategy, ByVal nNumOrders As Integer, ByVal nNumSig As Integer, ByVal anLongScore() As Short, ByVal anShortScore() As Short)

        Dim sIni As String
        Dim nEnable As Integer
        Dim nPenalty As Integer
        Dim nLookBack As Integer
        Dim nNumerator As Integer
        Dim nIdx As Integer

        ' The advisor is switched on or off by the presence and contents of this INI file under
        ' the application's Database folder.
        sIni = AppPath() & "\Database\Advisor.INI"

        'Is this feature turned on?
        If Not File.Exists(sIni) Then
            Exit Sub
        End If

        ' Integer.Parse throws if the stored value is not a whole number.
        nEnable = Integer.Parse(CIni.LoadStringFromIni(sIni, "Settings", "Advisor", "0"))
        If nEnable = 0 Then
            Exit Sub
        End If

        'Clear the out of pattern system array (use the shortscores as that array will hold the scores)
        For nIdx = 0 To nNumSig - 1
            anLongScore(nIdx) = 0
            anShortScore(nIdx) = 0
        Next

        If nNumOrders = 0 Then Exit Sub

        'Load ini file settings
        nPenalty = Integer.Parse(CIni.LoadStringFromIni(sIni, "Settings", "Penalty", "5"))
        nLookBack = Integer.Parse(CIni.LoadStringFromIni(sIni, "Settings", "Lookback", "250"))
        nNumerator = Integer.Parse(CIni.LoadStringFromIni(sIni, "Settings", "Numerator", "5"))

        ' The first order has no earlier orders to measure, so its score is 0.
        aoOrders(0).nADV = 0

        'Store the advisor values for regular orders
        For nIdx = 1 To nNumOrders - 1
            aoOrders(nIdx).nADV = CalculateAdvisorV2(aoOrders, nIdx, nLookBack, nPenalty, nNumerator)
            ' Each score is written at the order's signal entry record and, when it is positive,
            ' at its actual entry record. Both indexes must lie inside the score arrays.
            anLongScore(aoOrders(nIdx).nSigEntryRec) = aoOrders(nIdx).nADV
            anShortScore(aoOrders(nIdx).nSigEntryRec) = aoOrders(nIdx).nADV
            If aoOrders(nIdx).nEntryRec > 0 Then
                anLongScore(aoOrders(nIdx).nEntryRec) = aoOrders(nIdx).nADV
                anShortScore(aoOrders(nIdx).nEntryRec) = aoOrders(nIdx).nADV
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scores an order using only the orders before it whose signal entry record falls inside the
    ''' lookback window.
    ''' </summary>
    Friend Shared Function CalculateAdvisorV2(ByVal aoOrders() As COrderStrategy, ByVal nOrderIndex As Integer, ByVal nLookBack As Integer, ByVal nPenalty As Integer, ByVal nNumerator As Integer) As Short

        Dim i As Integer
        Dim nOB As Integer
        Dim nSB As Integer
        Dim fTotProfitPct As Double
        Dim fAvgProfit As Double
        Dim nStartLookBack As Integer
        Dim fCalc As Double

        If nOrderIndex = 0 Then Return 0

        'Initialize look back
        nStartLookBack = aoOrders(nOrderIndex).nSigEntryRec - nLookBack
        If nStartLookBack < 0 Then nStartLookBack = 0

        'Get O/B & O/S percentage
        For i = 0 To nOrderIndex - 1

            '------------------------------------------------------------------------------------------------------------------------
            ' Check to see if the entry trade for this order is within the look back
            '------------------------------------------------------------------------------------------------------------------------

            If aoOrders(i).nSigEntryRec >= nStartLookBack Then
                ' Orders with a net profit above zero count as winners; zero or negative net
                ' profit counts only toward the total.
                If aoOrders(i).fProfitPctNet > 0 Then
                    nOB += 1
                End If
                fTotProfitPct += aoOrders(i).fProfitPctNet
                nSB += 1
            End If
        Next

        ' No orders in the window means there is nothing to score, and the result is 0.
        If nSB = 0 Then Return 0

        '------------------------------------------------------------------------------------------------------------------------
        ' Quality calculation & Set Adv
        '------------------------------------------------------------------------------------------------------------------------

        'Average profitibility of all closed trades
        fAvgProfit = fTotProfitPct / 100 / nSB

        ' Example: 6 winners of 10, total profit 20 percent, penalty 5, numerator 5. The average
        ' is 0.02, giving (60 - 5 - 0.25) * (1 + 0.002) = 54.86, which rounds up to 55. Few orders
        ' make the numerator term large, which lowers the score.
        fCalc = Math.Ceiling((nOB / nSB * 100 - nPenalty - (nNumerator / nSB) ^ 2) * (1 + fAvgProfit / nSB))
        ' Only the upper bound is clamped; results below Short.MinValue are still converted with
        ' CShort.
        If fCalc >= Short.MaxValue Then
            Return Short.MaxValue
        Else
            Return CShort(fCalc)
        End If
    End Function

    ''' <summary>
    ''' Exit optimize-by is stored under General, while the other execution settings go under
    ''' Execution.
    ''' </summary>
    Friend Sub SaveINISettings(ByVal oIni As CIni)
        oIni.SaveData("Execution", "EntryExecution", mtEntryExecution.mnExecution)
        oIni.SaveData("Execution", "EnterTrades", mtEntryExecution.mnEnterTrades)
        oIni.SaveData("Execution", "OptimizeEntryBy", mtEntryExecution.mnOptimizeBy)

        oIni.SaveData("Execution", "ExitExecution", mtExitExecution.mnExecution)
        oIni.SaveData("General", "OptimizeBy", mtExitExecution.mnOptimizeBy)

        oIni.SaveData("Execution", "ReEntryExecution", mtReEntryExecution.mnExecution)
        oIni.SaveData("Execution", "OptimizeReEntryBy", mtReEntryExecution.mnOptimizeBy)

        oIni.SaveData("General", "SettingsDate", mdSettingsDate)
    End Sub

    ''' <summary>
    ''' And is not short-circuit, so every check runs. Any failure raises an error that stops
    ''' loading. The column counts of 6, 8, 8 and 8 must match the CREATE statements below.
    ''' </summary>
    Private Sub ValidateTables(ByVal oConn As CADOConnection)
        If Not (oConn.FieldTypeCheck(msUniqueID & "_Stops", "Stop", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Stops", "Enabled", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Stops", "Optimize", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Stops", "Unit", OleDbType.[Integer], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Stops", "ClosePrices", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Stops", "EntryCalcOption", OleDbType.[Integer], 0, True, False, Nothing) And oConn.PrimaryKeyCheck(msUniqueID & "_Stops", New String() {"Stop"}) And oConn.NumFieldCheck(msUniqueID & "_Stops", 6) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Stop", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Parameter", OleDbType.[Integer], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "ParameterName", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Optimize", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MinValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "MaxValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "Increment", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_Parameters", "DefaultValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.PrimaryKeyCheck(msUniqueID & "_Parameters", New String() {"Stop", "Parameter"}) And oConn.NumFieldCheck(msUniqueID & "_Parameters", 8) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "EntryRule", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Parameter", OleDbType.[Integer], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "ParameterName", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Optimize", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "MinValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "MaxValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "Increment", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_EntryParameters", "DefaultValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.PrimaryKeyCheck(msUniqueID & "_EntryParameters", New String() {"EntryRule", "Parameter"}) And oConn.NumFieldCheck(msUniqueID & "_EntryParameters", 8) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ReEntryRule", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Parameter", OleDbType.[Integer], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "ParameterName", OleDbType.WChar, 255, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Optimize", OleDbType.[Boolean], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MinValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "MaxValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "Increment", OleDbType.[Single], 0, True, False, Nothing) And oConn.FieldTypeCheck(msUniqueID & "_ReEntryParameters", "DefaultValue", OleDbType.[Single], 0, True, False, Nothing) And oConn.PrimaryKeyCheck(msUniqueID & "_ReEntryParameters", New String() {"ReEntryRule", "Parameter"}) And oConn.NumFieldCheck(msUniqueID & "_ReEntryParameters", 8)) Then
            Err.Raise(-1, "CSystemTestingBlock.ValidateTables", "The strategy database has an incorrect schema, and cannot be loaded!")
        End If
    End Sub

    Private Sub CreateStopsTable(ByVal oConn As CADOConnection)
        Dim sCreate As String

        ' Column names, types and the Stop primary key must stay in line with the checks in
        ' ValidateTables.
        sCreate = "CREATE TABLE [" & msUniqueID & "_Stops] (" & "[Stop]             " & "TEXT(255) NOT NULL, " & "[Enabled]           " & "BIT NOT NULL, " & "[Optimize]          " & "BIT NOT NULL, " & "[Unit]              " & "INT NOT NULL, " & "[ClosePrices]       " & "BIT NOT NULL, " & "[EntryCalcOption]   " & "INT NOT NULL, " & "Primary Key ([Stop]))"
        oConn.ExecuteNonQuery(sCreate)
    End Sub

    Private Sub CreateParametersTable(ByVal oConn As CADOConnection)
        Dim sCreate As String

        ' The composite key allows one row per parameter index of each stop.
        sCreate = "CREATE TABLE [" & msUniqueID & "_Parameters] (" & "[Stop]             " & "TEXT(255) NOT NULL, " & "[Parameter]         " & "INT NOT NULL, " & "[ParameterName]     " & "TEXT(255) NOT NULL, " & "[Optimize]          " & "BIT NOT NULL, " & "[MinValue]          " & "SINGLE NOT NULL, " & "[MaxValue]          " & "SINGLE NOT NULL, " & "[Increment]         " & "SINGLE NOT NULL, " & "[DefaultValue]      " & "SINGLE NOT NULL, " & "Primary Key ([Stop], [Parameter]))"
        oConn.ExecuteNonQuery(sCreate)
    End Sub

    Private Sub CreateEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sCreate As String

        ' Uses the same layout as the stop parameters table, keyed by entry rule and parameter
        ' index.
        sCreate = "CREATE TABLE [" & msUniqueID & "_EntryParameters] (" & "[EntryRule]        TEXT(255) NOT NULL, " & "[Parameter]         INT NOT NULL, " & "[ParameterName]     TEXT(255) NOT NULL, " & "[Optimize]          BIT NOT NULL, " & "[MinValue]          SINGLE NOT NULL, " & "[MaxValue]          SINGLE NOT NULL, " & "[Increment]         SINGLE NOT NULL, " & "[DefaultValue]      SINGLE NOT NULL, " & "Primary Key ([EntryRule], [Parameter]))"
        oConn.ExecuteNonQuery(sCreate)
    End Sub

    Private Sub CreateReEntryParametersTable(ByVal oConn As CADOConnection)
        Dim sCreate As String

        ' Uses the same layout again, keyed by re-entry rule and parameter index; its checks in
        ' ValidateTables require exactly these 8 columns.
        sCreate = "CREATE TABLE [" & msUniqueID & "_ReEntryParameters] (" & "[ReEntryRule]      TEXT(255) NOT NULL, " & "[Parameter]         INT NOT NULL, " & "[ParameterName]     TEXT(255) NOT NULL, " & "[Optimize]          BIT NOT NULL, " & "[MinValue]          SINGLE NOT NULL, " & "[MaxValue]          SINGLE NOT NULL, " & "[Increment]         SINGLE NOT NULL, " & "[DefaultValue]      SINGLE NOT NULL, " & "Primary Key ([ReEntryRule], [Parameter]))"
        oConn.ExecuteNonQuery(sCreate)
    End Sub

End Class
