' Shared helpers for strategy optimization runs over price data sets. They decide whether an
' optimization is due, turn backtest and forward-test dates into record index ranges, and switch a
' run to another symbol or timeframe. Record indexes are carried between data sets of different
' periodicity by ConvertRecord, which AdjustInterval uses and which AdjustSymbol reaches through
' AdjustInterval. Optimized values are saved to and loaded from a CVotingResultBase under an item
' key built the same way in every save and load method, so values written by SaveResults or
' SaveResult are found again by LoadResults, LoadPrevBTResults and LoadResult. The two offset
' methods place a data set's bar inside a larger alignment period, and each public method logs
' exceptions accepted by FilterNativeException and then returns its type's default.
Option Explicit On

Imports EldeLin
Imports System.Runtime.InteropServices
Imports OSUtility.modUtilityMain
Imports OSUtility.modAppUtils
Imports OSUtility.modMathUtils

''' <summary>
''' The only fields are constants, so calls share no state through this class apart from the global
''' trade period manager and profile that some methods read.
''' </summary>
Public Class CStrategyBlockUtils
    Private Const DATE_EARLIEST As System.DateTime = #1/2/1970#
    ''' <summary>
    ''' One second as a fraction of a day (1 / 86400).
    ''' </summary>
    Private Const DATE_SECOND As Double = 1 / (24 * 60 * 60)
    ''' <summary>
    ''' A tenth of a second as a fraction of a day (1 / 864000), a tolerance finer than DATE_SECOND.
    ''' </summary>
    Private Const DATE_EPSILON As Double = 1 / (24 * 60 * 60 * 10)

    ''' <summary>
    ''' Private so the class cannot be created; callers use the Shared members directly.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns True when an optimization should run and sets bForceAllOptimize to say whether it
    ''' must cover everything; the checks run from strongest to weakest and the first one that
    ''' applies decides.
    ''' </summary>
    Public Shared Function NeedToOptimize(ByVal tSettings As TypeAnalyzeSettings, _
                                          ByVal dSettingsDate As System.DateTime, _
                                          ByRef bForceAllOptimize As Boolean _
                                         ) As Boolean
        '
        Dim sNativeStackInfo As String = String.Empty

        ' bForceAllOptimize is set True before the first two checks so either early return reports
        ' a full run.
        Try
            ' should do full optimization?
            bForceAllOptimize = True
            '
            ' yes, do a full optimization
            If (tSettings.bForceFullOptimization) Then
                Return True
            End If
            '
            ' settings have changed?
            If dSettingsDate > tSettings.dLastOptimized Then
                ' Settings saved after the last optimization make earlier results stale, so
                ' everything is redone.
                Return True
            End If
            '
            ' do we optimize only what we need to?
            bForceAllOptimize = False
            '
            ' yes, do optimization
            If (tSettings.bOptimized) Then
                Return True
            End If
            '
            ' asynchronous optimization?
            If (tSettings.bOptimizeAsNeeded) Then
                ' In as-needed mode the symbol's own backtest end decides, e.g. a last
                ' optimization before dSymBTEndDate gives True and a later one False; the common
                ' dBTEndDate check below is then never reached.
                Return (tSettings.dLastOptimized < tSettings.dSymBTEndDate)
            End If
            '
            ' do we need to optimize the common backtest interval
            Return (tSettings.dLastOptimized < tSettings.dBTEndDate)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            ' Only exceptions accepted by FilterNativeException land here; the logged text adds
            ' sNativeStackInfo, which was handed to the filter, and the function then returns
            ' False.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Converts the analysis settings into record ranges of oDP: a backtest from nBegBT of nLenBT
    ''' records and a forward test from nBegFT of nLenFT records. Returns False, with all four
    ''' outputs zero, when oDP has no records.
    ''' </summary>
    Public Shared Function GetOptimizationIntervals(ByVal oDP As CNSDPBase, _
                                                    ByVal tSettings As TypeAnalyzeSettings, _
                                                    ByRef nBegBT As Integer, _
                                                    ByRef nLenBT As Integer, _
                                                    ByRef nBegFT As Integer, _
                                                    ByRef nLenFT As Integer _
                                                   ) As Boolean
        '
        Dim nEndDate As Integer
        Dim nLastRec As Integer
        Dim nEndFT As Integer
        Dim bRecalculate As Boolean
        Dim sNativeStackInfo As String = String.Empty
        '
        Try
            ' Outputs are cleared first so the empty-data return leaves them all zero.
            nBegBT = 0
            nLenBT = 0
            nBegFT = 0
            nLenFT = 0

            If oDP.NumRec = 0 Then
                Return False
            End If

            ' Index of the newest record; the forward test ends here unless fixed forward-test
            ' dates replace it.
            nLastRec = oDP.NumRec - 1
            ' In as-needed mode the symbol-specific backtest dates are tried first and kept when
            ' both resolve to records with the start before the end; otherwise, and in every other
            ' mode, the range is rebuilt from the common settings.
            If tSettings.bOptimizeAsNeeded Then
                '
                'check if number of records for backtest interval must be recalculated
                nEndDate = oDP.FindRecordByDate(tSettings.dSymBTEndDate)
                nBegBT = oDP.FindRecordByDate(tSettings.dSymBTStartDate)
                ' Or evaluates all three tests; any negative index or a start not before the end
                ' makes the symbol dates unusable, e.g. start 300 and end 300 forces a
                ' recalculation.
                If nEndDate < 0 Or nBegBT < 0 Or nBegBT >= nEndDate Then
                    bRecalculate = True
                Else
                    bRecalculate = False
                End If
            Else
                bRecalculate = True
            End If
            '
            'check if number of records for backtest interval must be recalculated
            If tSettings.bFloatingBacktest Then
                'this should be done only once
                If bRecalculate Then
                    'benchmark - set backtest end date
                    nEndDate = oDP.FindRecordByDate(tSettings.dBTEndDate)
                    'benchmark - set backtest start date
                    nBegBT = nEndDate - (tSettings.nLenBT - 1)
                End If
                ' In the floating case the backtest ends at the record for dBTEndDate and starts
                ' nLenBT - 1 records earlier, e.g. end 500 and nLenBT 100 give start 401; the
                ' forward test runs from the record after the backtest end to the last record.
                nBegFT = nEndDate + 1
                nEndFT = nLastRec
            Else
                ' Fixed backtest: both ends come from the fixed dates unless as-needed mode
                ' already supplied usable symbol dates.
                If bRecalculate Then
                    'set the backtest end date
                    nEndDate = oDP.FindRecordByDate(tSettings.dBTFixedEndDate)
                    nBegBT = oDP.FindRecordByDate(tSettings.dBTFixedStartDate)
                End If
                ' By default the forward test follows the backtest up to the last record; a fixed
                ' forward test below replaces both ends with its own dates.
                nBegFT = nEndDate + 1
                nEndFT = nLastRec
                '
                If Not tSettings.bFloatingForwadTest Then
                    'set the fixed forward test start date
                    nBegFT = oDP.FindRecordByDate(tSettings.dFTFixedStartDate)
                    'set the ending date
                    nEndFT = oDP.FindRecordByDate(tSettings.dFTFixedEndDate)
                End If
            End If
            '
            ' make sure indexes are in range
            IntRangeCheck(nEndFT, -1, nLastRec)
            ' The checks run in this order because each bound uses the value checked just before
            ' it: forward-test end against the last record, forward-test start against one past
            ' that end, backtest end against the forward-test start, and backtest start against
            ' the forward-test start.
            IntRangeCheck(nBegFT, 0, nEndFT + 1)
            IntRangeCheck(nEndDate, -1, nBegFT)
            IntRangeCheck(nBegBT, 0, nBegFT)
            '
            nLenBT = nEndDate - nBegBT + 1
            ' Example: a backtest at 401..500 and a forward test at 501..620 give nLenBT 100 and
            ' nLenFT 120; an end one below its start gives a length of 0.
            nLenFT = nEndFT - nBegFT + 1
            '
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Prepares the data set a run works on when it targets another symbol or period than oDPMain,
    ''' keeps signals, result and symbol in step with it, and maps the caller's record range onto
    ''' it. Returns False when a needed object cannot be obtained.
    ''' </summary>
    Public Shared Function AdjustSymbol(ByVal sUniqueId As String, _
                                        ByVal oDPMain As CNSDPBase, _
                                        ByVal sSymbol As String, _
                                        ByVal oPeriod As CPeriod, _
                                        ByRef oDPRun As CNSDPBase, _
                                        ByRef bDPChanged As Boolean, _
                                        ByRef oSymbol As INSSymbol, _
                                        ByRef bSymbolChanged As Boolean, _
                                        ByRef oSignals As CVotingSignalsBase, _
                                        ByRef oResult As CVotingResultBase, _
                                        ByRef nStartRec As Integer, _
                                        ByRef nNumRec As Integer _
                                       ) As Boolean
        '
        Dim oNewSymbol As tSymbol
        Dim sNativeStackInfo As String = String.Empty

        Try
            'check if symbol must be changed
            bSymbolChanged = False
            ' Both flags start False so a return without a switch reports no change.
            bDPChanged = False
            ' A non-empty symbol other than the main one switches symbol, loading it at the
            ' requested period; And evaluates both sides, so sSymbol must not be Nothing.
            If sSymbol.Length > 0 And oDPMain.Symbol <> sSymbol Then
                oDPRun = oDPMain.GetDPExEx(sSymbol, "", "", enuSymbolType.enuSymbolTypeNotSet, oPeriod.Periodicity, oPeriod.Compression, True)
                If Not oDPRun Is Nothing Then
                    bDPChanged = True
                    With oDPRun
                        ' set the symbol name in the signals
                        oSignals.SetSymbol(.Symbol)
                        oSignals.SetCountry(.Country)
                        oSignals.SetExchange(.Exchange)
                        oSignals.SetSymbolType(.SymbolType)
                        ' set the symbol name in the result
                        oResult = oResult.GetResult(sUniqueId, .Symbol, .Country, .Exchange, .SymbolType)
                        If oResult Is Nothing Then
                            Return False
                        End If
                        ' oNewSymbol carries the main symbol's identity and is passed with the new
                        ' symbol to GetConfirmSymbol, whose return replaces the caller's oSymbol.
                        With oNewSymbol
                            .sSymbol = oDPMain.Symbol
                            .sCountry = oDPMain.Country
                            .sExchange = oDPMain.Exchange
                            .nSymbolType = oDPMain.SymbolType
                        End With
                        oSymbol = oSymbol.GetConfirmSymbol(.Symbol, .Country, .Exchange, .SymbolType, oNewSymbol, True, "AdjustSymbol")
                        If oSymbol Is Nothing Then
                            Return False
                        End If
                        bSymbolChanged = True
                    End With
                End If
            ElseIf oDPMain.Periodicity <> oPeriod.Periodicity Or oDPMain.Compression <> oPeriod.Compression Then
                ' Same symbol but another periodicity or compression: a timeframe-confirmation
                ' data set is derived from the main one.
                oDPRun = oDPMain.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oPeriod.Periodicity, oPeriod.Compression)
                bDPChanged = True
            Else
                ' Nothing differs, so oDPRun and the record range stay as the caller passed them.
                Return True
            End If
            '
            If oDPRun Is Nothing Then
                Return False
            ElseIf oDPRun.NumRec = 0 Then
                ' An empty run data set is accepted without remapping; otherwise the range is
                ' translated from main-set indexes into run-set indexes.
                Return True
            End If
            '
            Return AdjustInterval(oDPMain, oDPRun, nStartRec, nNumRec)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Picks the period for a run by stepping nTimeframe places from oPeriod in the sorted list of
    ''' available periods, then supplies a data set at that period in oDPRun, reusing oDP when its
    ''' period already matches.
    ''' </summary>
    Public Shared Function AdjustTimeFrame(ByVal oDP As CNSDPBase, _
                                           ByVal oColTimeFrames As SortedList, _
                                           ByVal nTimeframe As Integer, _
                                           ByRef oPeriod As CPeriod, _
                                           ByRef oDPRun As CNSDPBase _
                                          ) As Boolean
        '
        Dim nNewPeriodIndex As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' A non-zero Integer converts to True, so any step other than 0 moves through the
            ' list; 0 keeps oPeriod.
            If nTimeframe Then
                If oColTimeFrames Is Nothing Then
                    Return (False)
                End If

                ' Example: five periods with oPeriod at index 1 and nTimeframe 2 give index 3,
                ' while nTimeframe -2 gives -1 and returns False. A period that is not a key makes
                ' IndexOfKey return -1, so a step of 1 picks index 0.
                nNewPeriodIndex = oColTimeFrames.IndexOfKey(oPeriod) + nTimeframe
                If nNewPeriodIndex < 0 Or nNewPeriodIndex >= oColTimeFrames.Count Then
                    Return (False)
                End If

                ' oPeriod is ByRef, so the caller sees the new period even if no data set can be
                ' built for it below.
                oPeriod = oColTimeFrames.GetByIndex(nNewPeriodIndex)
            End If

            If oDP.Periodicity = oPeriod.Periodicity And oDP.Compression = oPeriod.Compression Then
                ' Same period: the original data set is used as is, with no derived copy.
                oDPRun = oDP
                Return True
            End If

            ' Any other period asks oDP for a derived timeframe-confirmation data set; the result
            ' is True only if one comes back.
            oDPRun = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, oPeriod.Periodicity, oPeriod.Compression)
            Return (oDPRun IsNot Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Translates a record range of oDPFrom, from nStartRec over nNumRec records, into the matching
    ''' range of oDPTo by mapping both ends through ConvertRecord with loose matching and
    ''' lower-interval placement.
    ''' </summary>
    Public Shared Function AdjustInterval(ByVal oDPFrom As CNSDPBase, _
                                          ByVal oDPTo As CNSDPBase, _
                                          ByRef nStartRec As Integer, _
                                          ByRef nNumRec As Integer _
                                         ) As Boolean
        '
        Dim nStartRecOld As Integer
        Dim nNumRecOld As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            'empty or not loaded dataset 
            If oDPFrom.NumRec = 0 OrElse oDPTo.NumRec = 0 Then
                Return False
            End If
            '
            'get the adjusted record
            nStartRecOld = ConvertRecord(CType(oDPFrom, COTDPBase), _
                                         CType(oDPTo, COTDPBase), _
                                         nStartRec, _
                                         False, _
                                         False _
                                        )
            ' A start that cannot be mapped (-1) becomes record 0, so the range begins at the
            ' target's first record.
            If nStartRecOld < 0 Then
                nStartRecOld = 0
            End If
            '
            'all data requested
            If nNumRec = 0 Then
                ' nNumRec 0 asks for all data; the call returns here before writing back, so
                ' nStartRec and nNumRec keep the caller's values.
                Return True
            End If
            '
            'get the last record to be processed
            nNumRecOld = ConvertRecord(CType(oDPFrom, COTDPBase), _
                                       CType(oDPTo, COTDPBase), _
                                       (nStartRec + nNumRec - 1), _
                                       False, _
                                       False _
                                      )
            '
            'this should not fail!
            If nNumRecOld < 0 Then
                ' Unlike the start, an unmappable end is not clamped; the outputs stay untouched
                ' and False is returned.
                Return False
            End If
            '
            'store the new interval
            nStartRec = nStartRecOld
            ' Example: from-records 10..14 (nNumRec 5) mapping to target records 2 and 4 give
            ' nStartRec 2 and nNumRec 3.
            nNumRec = nNumRecOld - nStartRecOld + 1
            Return True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps record nRecFrom of oDPFrom to the record of oDPTo for the same time, returning -1 when
    ''' there is none. bExactMatch turns an inexact match into -1; bUpperInterval, used only when
    ''' oDPFrom has the larger timeframe, targets the last target bar inside the source bar instead
    ''' of the one found at the source bar's start.
    ''' </summary>
    Public Shared Function ConvertRecord(ByVal oDPFrom As COTDPBase, _
                                         ByVal oDPTo As COTDPBase, _
                                         ByVal nRecFrom As Integer, _
                                         ByVal bExactMatch As Boolean, _
                                         ByVal bUpperInterval As Boolean _
                                        ) As Integer
        '
        Dim nRecTo As Integer
        Dim dDate As System.DateTime
        Dim dOldDate As System.DateTime
        Dim dTempDate As System.DateTime
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' An out-of-range source index, including a negative one, gives -1.
            If nRecFrom < 0 Or nRecFrom >= oDPFrom.NumRec Then
                Return (-1)
            End If

            dDate = oDPFrom.Date(nRecFrom)
            ' Dates of daily-or-longer bars stored at midnight are moved to the start of their
            ' trade date by AdjustDailyDate so they can be compared with the target's dates; a
            ' failed adjustment gives -1.
            If dDate.TimeOfDay.Ticks = 0 AndAlso Not CPeriod.IsIntradayPeriodicity(oDPFrom.Periodicity) Then
                'adjust daily date to the beginning of trade date if no time part
                If Not oDPFrom.TradePeriodPC.AdjustDailyDate(dDate, True, dDate) Then
                    Return (-1)
                End If
            End If
            ' Fast path: with the same period and the same date at the same index in both sets,
            ' the index carries over unchanged.
            If oDPFrom.Periodicity = oDPTo.Periodicity AndAlso
               oDPFrom.Compression = oDPTo.Compression AndAlso
               nRecFrom < oDPTo.NumRec AndAlso oDPTo.Date(nRecFrom) = dDate Then
                Return nRecFrom
            End If

            ' Otherwise the target is searched by date, and the found record's date is normalised
            ' like the source date so the comparisons below use one convention.
            nRecTo = oDPTo.FindRecordByDate(dDate)
            If nRecTo < 0 Then
                Return (-1)
            Else
                dOldDate = oDPTo.Date(nRecTo)
                If dOldDate.TimeOfDay.Ticks = 0 AndAlso Not CPeriod.IsIntradayPeriodicity(oDPTo.Periodicity) Then
                    'adjust daily date to the beginning of trade date if no time part
                    If Not oDPTo.TradePeriodPC.AdjustDailyDate(dOldDate, True, dOldDate) Then
                        Return (-1)
                    End If
                End If
            End If

            ' Source has the larger timeframe (higher periodicity value, or the same periodicity
            ' with a larger compression), so one source bar spans several target bars.
            If oDPFrom.Periodicity > oDPTo.Periodicity Or _
                (oDPFrom.Periodicity = oDPTo.Periodicity And oDPFrom.Compression > oDPTo.Compression) Then

                If bUpperInterval Then
                    ' get to the begining of the next high timeframe period
                    dTempDate = oDPFrom.TradePeriodPC.NextTradeDate(dDate)
                    'get to the last tradebar of the returned record in the low timeframe
                    dOldDate = oDPTo.TradePeriodPC.PrevTradeDate(dTempDate)
                    'find the corresponding record in the low timeframe
                    nRecTo = oDPTo.FindRecordByDate(dOldDate)
                    ' The target date searched here is the low-timeframe trade date before the
                    ' start of the next source period; a found bar at or after it is settled by
                    ' the common exit, an earlier one gives the next record, or -1 when it is
                    ' already the last record.
                    If nRecTo < 0 Then
                        Return (-1)
                    ElseIf oDPTo.Date(nRecTo) >= dOldDate Then
                        'the found tradebar is not earlier than the searched date
                        GoTo FindByIndex
                    ElseIf ((nRecTo + 1) >= oDPTo.NumRec) Then
                        'end of record pointer
                        Return (-1)
                    Else
                        'write the index of the next tradebar
                        Return (nRecTo + 1)
                    End If
                Else
                    ' Lower-interval placement: the found target bar's date is mapped into the
                    ' source timeframe; if that equals the source bar's date the target record
                    ' lies inside the source bar. dDate is overwritten with the mapped value,
                    ' which the exit then compares with dOldDate.
                    dDate = oDPFrom.TradePeriodPC.MakeTradeDate(dOldDate)
                    If dDate <> oDPFrom.Date(nRecFrom) Then
                        GoTo FindByIndex
                    End If

                    Return (nRecTo)
                End If
            Else
                ' Target has the larger timeframe: the source date is mapped into the target
                ' timeframe, and a target record dated exactly there is the bar that contains the
                ' source bar; otherwise dOldDate keeps the mapped date for the exit.
                If oDPTo.Periodicity > oDPFrom.Periodicity Or _
                   (oDPTo.Periodicity = oDPFrom.Periodicity And oDPTo.Compression > oDPFrom.Compression) Then

                    dOldDate = oDPTo.TradePeriodPC.MakeTradeDate(dDate)
                    If dOldDate = oDPTo.Date(nRecTo) Then
                        Return (nRecTo)
                    End If
                End If
            End If

' Common exit, also reached directly when both periods are equal: matching dates return the found
' record; otherwise bExactMatch gives -1 and a loose query returns the found record as the nearest
' one.
FindByIndex:
            If dOldDate = dDate Then
                'same value
                Return (nRecTo)
            ElseIf bExactMatch Then
                Return (-1)
            Else
                'return the lower interval if higher interval query
                Return (nRecTo)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            ' After logging, the function returns 0, the Integer default.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Overload chosen by a ByRef Integer last argument: maps nRecFrom like the other ConvertRecord
    ''' but without daily-date normalisation, and when oDPTo has the larger timeframe and no exact
    ''' match exists it also reports in nValueRec the source record of the last source bar inside
    ''' that target period.
    ''' </summary>
    Public Shared Function ConvertRecord(ByVal oDPFrom As COTDPBase, _
                                         ByVal oDPTo As COTDPBase, _
                                         ByVal nRecFrom As Integer, _
                                         ByVal bExactMatch As Boolean, _
                                         ByRef nValueRec As Integer _
                                        ) As Integer
        '
        Dim nRecTo As Integer
        Dim dDate As DateTime
        Dim dOldDate As DateTime
        Dim dTempDate As DateTime
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Cleared first so every path that does not set it reports -1.
            nValueRec = -1
            If nRecFrom < 0 Or nRecFrom >= oDPFrom.NumRec Then
                Return (-1)
            End If

            dDate = oDPFrom.Date(nRecFrom)
            ' The same index holding the same date returns at once, whatever the two periods are.
            If nRecFrom < oDPTo.NumRec AndAlso oDPTo.Date(nRecFrom) = dDate Then
                Return (nRecFrom)
            End If
            nRecTo = oDPTo.FindRecordByDate(dDate)
            If nRecTo < 0 Then
                Return (-1)
            Else
                dOldDate = oDPTo.Date(nRecTo)
            End If

            If oDPFrom.Periodicity > oDPTo.Periodicity Or _
                (oDPFrom.Periodicity = oDPTo.Periodicity And oDPFrom.Compression > oDPTo.Compression) Then

                ' Source larger: an exact date hit returns at once; otherwise the found target
                ' date is mapped into the source timeframe and must land on the source bar's date
                ' to count as inside it.
                If dOldDate = dDate Then
                    'same value
                    Return (nRecTo)
                Else
                    dDate = oDPFrom.TradePeriodPC.MakeTradeDate(dOldDate)
                    If dDate <> oDPFrom.Date(nRecFrom) Then
                        GoTo FindByIndex
                    Else
                        Return (nRecTo)
                    End If
                End If
            Else
                If oDPTo.Periodicity > oDPFrom.Periodicity Or _
                   (oDPTo.Periodicity = oDPFrom.Periodicity And oDPTo.Compression > oDPFrom.Compression) Then

                    ' Target larger: the start of the next target period, less one second, mapped
                    ' into the source timeframe gives the last source bar of the target period
                    ' that contains dDate.
                    dTempDate = oDPTo.TradePeriodPC.NextTradeDate(dDate)
                    'get to the last tradebar of the returned record in the low timeframe
                    dOldDate = oDPFrom.TradePeriodPC.MakeTradeDate(dTempDate.AddSeconds(-1))
                    If dOldDate = oDPTo.Date(nRecTo) Then
                        Return (nRecTo)
                    Else
                        ' No exact target record: nValueRec gets that last source bar's record and
                        ' bExactMatch is forced off, so the exit returns a nearest match instead
                        ' of -1.
                        nValueRec = oDPFrom.FindRecordByDate(dOldDate)
                        bExactMatch = False
                    End If
                End If
            End If

' The loose branch searches the target again by dDate, which on the source-larger path holds the
' mapped date rather than the original source date.
FindByIndex:
            If dOldDate = dDate Then
                'same value
                Return (nRecTo)
            ElseIf bExactMatch Then
                nValueRec = -1
                Return (-1)
            Else
                'return the lower interval if higher interval query
                Return (oDPTo.FindRecordByDate(dDate))
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the last index of the run of consecutive records whose dates equal the date at nRec
    ''' once milliseconds are dropped; an out-of-range nRec comes back unchanged.
    ''' </summary>
    Public Shared Function MoveRecordToLastOfSameDate(ByVal oDP As COTDPBase, _
                                                      ByVal nRec As Integer _
                                                     ) As Integer
        '
        Dim d1 As DateTime
        Dim nNewRec As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            If nRec < 0 OrElse
               nRec >= oDP.NumRec Then
                Return nRec
            End If

            'calculate the sync date of the current search record for today
            d1 = oDP.Date(nRec).AddMilliseconds(-oDP.Date(nRec).Millisecond)
            'check if record is not the last record in the record stack and search from here up in order to
            'find the last date in a sequence of dates in the source database having the same date as the 
            'search date
            nNewRec = nRec + 1
            ' Example: records 5, 6 and 7 share one second with differing milliseconds and record
            ' 8 is later; starting at 5 the scan stops at 8 and steps back to 7.
            While (nNewRec < oDP.NumRec) AndAlso
                  (oDP.Date(nNewRec).AddMilliseconds(-oDP.Date(nNewRec).Millisecond) = d1)
                nNewRec += 1
            End While
            ' The loop stops one past the run, so a record with no same-second successor yields
            ' nRec itself.
            nNewRec -= 1

            Return nNewRec

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores each entry of oListItems (key is the sub-item name, value its numbers) in oResult
    ''' under a key built from sItem, the dynamic confirmation id and the backtest length, then
    ''' optionally appends one CSV line per entry with trade statistics to a per-strategy log file.
    ''' </summary>
    Public Shared Sub SaveResults(ByVal oResult As CVotingResultBase, _
                                  ByVal nPeriodicity As enuPeriodicity, _
                                  ByVal nCompression As Short, _
                                  ByVal dDate As System.DateTime, _
                                  ByVal sItem As String, _
                                  ByVal tSettings As TypeAnalyzeSettings, _
                                  ByVal oListItems As SortedList, _
                                  ByVal oSignals As CVotingSignalsBase, _
                                  ByVal sStrategy As String, _
                                  ByVal bLog As Boolean _
                                 )

        Dim sItemId As String
        Dim vResults() As TypeResult
        Dim nItem As Integer
        Dim sBuf As String
        Dim sBuf2 As String
        Dim sLogFile As String
        Dim bWriteHeader As Boolean
        Dim oTextStream As IO.StreamWriter
        Dim nSubItem As Integer
        Dim tStats As TypeSysStats
        Dim nCount As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' An empty list saves nothing and writes no log line.
            If oListItems.Count = 0 Then
                Exit Sub
            End If

            ' Key format shared by all save and load methods, e.g. sItem "X" with
            ' nDynamicConfirmId 3 and nLenBT 250 gives "X_3_250", and with id 0 gives "X_250".
            sItemId = sItem &
                      TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") &
                      "_" & tSettings.nLenBT

            ' Entries keep the sorted-list order, so the index used for statistics below matches
            ' the index in vResults.
            ReDim vResults(oListItems.Count - 1)
            For nItem = 0 To oListItems.Count - 1
                vResults(nItem).sItem = oListItems.GetKey(nItem)
                vResults(nItem).afValues = oListItems.GetByIndex(nItem)
                vResults(nItem).nNumValues = vResults(nItem).afValues.Length
            Next nItem

            Call oResult.SaveResults(nPeriodicity, nCompression, dDate, sItemId, oListItems.Count, vResults)
            ' Logging needs both the flag and a signals object to take statistics from.
            If Not bLog Then
                Exit Sub
            ElseIf oSignals Is Nothing Then
                Exit Sub
            End If

            ' The log lives under the user application path in
            ' OptimizationLogs\<strategy>\<item>.txt; each folder level is created if absent.
            sLogFile = UserAppPath() & "\OptimizationLogs\"
            If Not System.IO.Directory.Exists(sLogFile) Then
                System.IO.Directory.CreateDirectory(sLogFile)
            End If
            sLogFile &= (sStrategy & "\")
            If Not System.IO.Directory.Exists(sLogFile) Then
                System.IO.Directory.CreateDirectory(sLogFile)
            End If
            sLogFile &= (sItem & ".txt")
            ' The header goes only into a new file; Append creates or extends the file, and
            ' FileShare.ReadWrite lets others open it while it is written.
            bWriteHeader = Not FileExists(sLogFile)
            oTextStream = New System.IO.StreamWriter(New System.IO.FileStream(sLogFile, _
                                                                              IO.FileMode.Append, _
                                                                              IO.FileAccess.Write, _
                                                                              IO.FileShare.ReadWrite))
            With oTextStream
                ' AutoFlush passes every line to the file as soon as it is written.
                .AutoFlush = True
                If bWriteHeader Then
                    sBuf = "Symbol, Periodicity, Compression, NumTrades, NumLongs, NumShorts, " & _
                           "ProfitableLongs, ProfitableShorts, AvgNetProfit, APR, HitRate"
                    ' Header columns: the fixed statistic names, then one column per value of
                    ' every entry, named item.subitem.index.
                    For nItem = 0 To oListItems.Count - 1
                        For nSubItem = 0 To vResults(nItem).nNumValues - 1
                            sBuf &= (", " & sItem & "." & vResults(nItem).sItem & "." & nSubItem)
                        Next nSubItem
                    Next nItem

                    .WriteLine(sBuf)
                End If
                'log parameter values
                For nItem = 0 To oListItems.Count - 1
                    ' Statistics are looked up by entry index, so they describe the same sub-item
                    ' as this row's values; the trade count is longs plus shorts.
                    Call oSignals.TrackStatistics(nPeriodicity, nCompression, nItem, dDate, tStats)

                    'record the strategy data
                    sBuf2 = oResult.Symbol & ", " &
                            CInt(nPeriodicity) & ", " &
                            CInt(nCompression) & ", " &
                            (tStats.nl + tStats.ns) & ", " &
                            tStats.nl & ", " &
                            tStats.ns & ", " &
                            tStats.pl & ", " &
                            tStats.ps & ", " &
                            tStats.fAvgPerTrade & ", " &
                            tStats.fAPR & ", " &
                            CInt(tStats.nHitRate)

                    ' nCount counts the values of all earlier entries, and that many empty cells
                    ' push this entry's values under its own header columns. Example: entries with
                    ' 2 and 3 values give the second row two empty cells before its three values.
                    For nSubItem = 0 To nCount - 1
                        sBuf2 &= ", "
                    Next nSubItem
                    For nSubItem = 0 To vResults(nItem).nNumValues - 1
                        sBuf2 &= (", " & vResults(nItem).afValues(nSubItem))
                        nCount += 1
                    Next nSubItem

                    .WriteLine(sBuf2)
                Next nItem
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the entries stored for the same key, period and date, returns their count and rebuilds
    ''' them as a sorted list keyed by sub-item name; a count of 0 gives an empty list.
    ''' </summary>
    Public Shared Function LoadResults(ByVal oResult As CVotingResultBase, _
                                       ByVal nPeriodicity As enuPeriodicity, _
                                       ByVal nCompression As Short, _
                                       ByVal dDate As DateTime, _
                                       ByVal sItem As String, _
                                       ByVal tSettings As TypeAnalyzeSettings, _
                                       ByRef oListItems As SortedList _
                                      ) As Integer
        '
        Dim nCount As Integer
        Dim vResults() As TypeResult = Nothing
        Dim vR As TypeResult
        Dim nItem As Integer
        Dim sItemId As String
        Dim sNativeStackInfo As String = String.Empty

        Try
            sItemId = sItem &
                      TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") &
                      "_" & tSettings.nLenBT
            ' oResult.LoadResults fills vResults and returns the number of entries in it.
            nCount = oResult.LoadResults(nPeriodicity, nCompression, dDate, sItemId, vResults)
            oListItems = New SortedList(nCount)

            For nItem = 0 To nCount - 1
                vR = vResults.GetValue(nItem)
                ' SortedList.Add throws on a duplicate key, so the stored sub-item names must be
                ' distinct.
                oListItems.Add((vR.sItem), vR.afValues)
            Next nItem

            Return nCount

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Like LoadResults, but when nothing is stored for dDate it steps back one update period at a
    ''' time until results are found or the candidate lies more than nLenBT minimum-timeframe bars
    ''' before dDate.
    ''' </summary>
    Public Shared Function LoadPrevBTResults(ByVal oResult As CVotingResultBase, _
                                             ByVal nPeriodicity As enuPeriodicity, _
                                             ByVal nCompression As Short, _
                                             ByVal dDate As DateTime, _
                                             ByVal sItem As String, _
                                             ByVal tSettings As TypeAnalyzeSettings, _
                                             ByRef oListItems As SortedList _
                                            ) As Integer
        '
        Dim nCount As Integer
        Dim vResults() As TypeResult = Nothing
        Dim vR As TypeResult
        Dim nItem As Integer
        Dim sItemId As String
        Dim tp As INSTradePeriodPC
        Dim tpOpt As INSTradePeriodPC
        Dim dPrev As DateTime
        Dim dValue As DateTime
        Dim sNativeStackInfo As String = String.Empty

        Try
            sItemId = sItem &
                      TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") &
                      "_" & tSettings.nLenBT
            nCount = oResult.LoadResults(nPeriodicity, nCompression, dDate, sItemId, vResults)
            If nCount = 0 Then
                ' tp walks trade dates of the update period; tpOpt, at the profile's minimum
                ' timeframe, measures how far back the search has gone.
                tp = goTradePeriodMgr.GetReference("", oResult.Country, oResult.Exchange,
                                                   tSettings.nUpdatePeriodicity, tSettings.nUpdateCompression, 0, Nothing)
                tpOpt = goTradePeriodMgr.GetReference("", oResult.Country, oResult.Exchange,
                                                      goProfile.MinPeriodicity, goProfile.MinCompression, 0, Nothing)

                dValue = dDate
                While nCount = 0
                    dPrev = tp.PrevTradeDate(dValue)
                    ' Example: with nLenBT 100 the search stops once more than 100
                    ' minimum-timeframe bars lie between the candidate and dDate, leaving nCount 0
                    ' and an empty list.
                    If tpOpt.NumTradeBarsBetween(dPrev, dDate) > tSettings.nLenBT Then
                        Exit While
                    End If

                    nCount = oResult.LoadResults(nPeriodicity, nCompression, dPrev, sItemId, vResults)
                    ' The next step starts from this candidate, so each pass looks one update
                    ' period further back.
                    dValue = dPrev
                End While
            End If

            oListItems = New SortedList(nCount)

            For nItem = 0 To nCount - 1
                vR = vResults.GetValue(nItem)
                oListItems.Add((vR.sItem), vR.afValues)
            Next nItem

            Return nCount

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Loads the stored entries for the key and returns True with a copy of the values of the first
    ''' entry whose name equals sSubItem; False when none matches.
    ''' </summary>
    Public Shared Function LoadResult(ByVal oResult As CVotingResultBase, _
                                      ByVal nPeriodicity As enuPeriodicity, _
                                      ByVal nCompression As Short, _
                                      ByVal dDate As DateTime, _
                                      ByVal sItem As String, _
                                      ByVal sSubItem As String, _
                                      ByVal tSettings As TypeAnalyzeSettings, _
                                      ByRef afValues() As Single _
                                     ) As Boolean
        '
        Dim nIndex As Integer
        Dim vResults() As TypeResult = Nothing
        Dim vR As TypeResult
        Dim sItemId As String
        Dim sNativeStackInfo As String = String.Empty

        Try
            sItemId = sItem &
                      TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") &
                      "_" & tSettings.nLenBT

            ' The upper bound of a For loop is evaluated once, so LoadResults runs a single time.
            For nIndex = 0 To oResult.LoadResults(nPeriodicity, nCompression, dDate, sItemId, vResults) - 1
                vR = vResults.GetValue(nIndex)
                ' CompareTo is a culture-sensitive string comparison; 0 means the names are equal.
                If vR.sItem.CompareTo(sSubItem) = 0 Then
                    ' afValues is resized to the stored count and filled by copying, so the caller
                    ' gets its own array rather than the stored one.
                    ReDim afValues(vR.nNumValues - 1)
                    vR.afValues.CopyTo(afValues, 0)

                    Return True
                End If
            Next nIndex

            Return False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Stores a single named value array under the shared key format; an empty array stores
    ''' nothing.
    ''' </summary>
    Public Shared Sub SaveResult(ByVal oResult As CVotingResultBase, _
                                 ByVal nPeriodicity As enuPeriodicity, _
                                 ByVal nCompression As Short, _
                                 ByVal dDate As DateTime, _
                                 ByVal sItem As String, _
                                 ByVal sSubItem As String, _
                                 ByVal tSettings As TypeAnalyzeSettings, _
                                 ByVal afValues() As Single _
                                )
        '
        Dim vResults() As TypeResult
        Dim sItemId As String
        Dim sNativeStackInfo As String = String.Empty

        Try
            If afValues.Length = 0 Then
                Exit Sub
            End If

            sItemId = sItem &
                      TIIf(tSettings.nDynamicConfirmId <> 0, "_" & tSettings.nDynamicConfirmId.ToString, "") &
                      "_" & tSettings.nLenBT
            ' A one-element array, so oResult.SaveResults is told the count is 1.
            ReDim vResults(0)
            vResults(0).sItem = sSubItem
            vResults(0).afValues = afValues
            vResults(0).nNumValues = afValues.Length

            Call oResult.SaveResults(nPeriodicity, nCompression, dDate, sItemId, 1, vResults)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns how far dAlignToDate lies inside its oAlignPeriod period, measured in oDP bar units,
    ''' and sets nKey and sSignalsName to a label for that position; bUpperIntervalLabel labels the
    ''' position by the bar before it.
    ''' </summary>
    Public Shared Function CalcAlignedDateOffset(ByVal oDP As COTDPBase, _
                                                 ByVal dAlignToDate As Date, _
                                                 ByVal oAlignPeriod As CPeriod, _
                                                 ByVal bUpperIntervalLabel As Boolean, _
                                                 ByRef nKey As Integer, _
                                                 ByRef sSignalsName As String _
                                                ) As Integer
        '
        Dim dValue As Date
        Dim nOffset As Integer
        Dim nPeriodOffset As Integer
        Dim nBarLen As Short
        Dim tp As INSTradePeriodPC
        Dim oDayOfWeek As DayOfWeek
        Dim sNativeStackInfo As String = String.Empty

        Try
            If oAlignPeriod.BasePeriodicity = enuPeriodicity.enuPeriodInvalid Then
                ' Without a base periodicity, one-minute bars serve as the base of the alignment
                ' trade period.
                tp = goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange,
                                                    oAlignPeriod.Periodicity, oAlignPeriod.Compression,
                                                    enuPeriodicity.enuPeriodMinutes, 1, 0, 0, oDP.Periodicity, True, Nothing)
            Else
                tp = goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange,
                                                     oAlignPeriod.Periodicity, oAlignPeriod.Compression,
                                                    oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, 0, 0, oDP.Periodicity, True, Nothing)
            End If
            ' dValue is the start of the alignment period containing dAlignToDate, and the count
            ' of oDP bars from there gives the position.
            dValue = tp.MakeTradeDate(dAlignToDate)
            nPeriodOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dValue, dAlignToDate)
            ' The bar length is the compression for time-based periods and the base compression
            ' otherwise; the offset is bars times bar length, e.g. 3 bars of 15 give 45.
            nBarLen = If(oDP.Period.TimeBased AndAlso oDP.Period.Periodicity <> enuPeriodicity.enuPeriodInvalid, oDP.Compression, oDP.Period.BaseCompression)
            nOffset = nPeriodOffset * nBarLen

            If oAlignPeriod.Periodicity = enuPeriodicity.enuPeriodWeekly AndAlso
                oAlignPeriod.Compression = 1 AndAlso
                oDP.Periodicity = enuPeriodicity.enuPeriodDaily AndAlso
                nBarLen = 1 Then
                ' Weekly alignment of single-day bars: DayOfWeek numbers Monday as 1, so offset 0
                ' is Monday and offset 2 is Wednesday.
                oDayOfWeek = CType(1 + nOffset, DayOfWeek)
                'calculate the upper interval value
                If bUpperIntervalLabel Then
                    ' The upper label steps back one day; Monday falls to Sunday (0) and wraps to
                    ' Friday, as Saturday also does.
                    oDayOfWeek -= 1
                    If oDayOfWeek = 0 OrElse
                        oDayOfWeek = DayOfWeek.Saturday Then
                        oDayOfWeek = DayOfWeek.Friday
                    End If
                End If
                nKey = oDayOfWeek
                ' The label is the first three letters of the day name, e.g. "Wed".
                sSignalsName = oDayOfWeek.ToString.Substring(0, 3)
            ElseIf oAlignPeriod.Periodicity = oDP.Periodicity Then
                'calcute value for the available bar
                If bUpperIntervalLabel Then
                    'calculate the upper interval value
                    'align to the earlier available bar
                    nKey = nOffset - nBarLen
                    ' Same periodicity, e.g. 60-minute alignment over 15-minute bars: offsets are
                    ' 0, 15, 30 and 45; the upper label at 0 gives -15, which wraps to 60 - 15 =
                    ' 45, the last bar of the previous period.
                    If nKey < 0 Then
                        'align to the latest tradebar in the preceding period
                        nKey = oAlignPeriod.Compression - nBarLen
                    End If
                Else
                    nKey = nOffset
                End If
                sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & nKey
            Else
                'calcute value for the available bar
                If bUpperIntervalLabel Then
                    nKey = nOffset - nBarLen
                    If nKey < 0 Then
                        'align to the latest tradebar in the preceding period
                        nPeriodOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dValue, tp.NextTradeDate(dValue))
                        ' Different periodicities: a negative key wraps to the last bar of a full
                        ' alignment period, counted from dValue to the next period start, e.g. 7
                        ' hourly bars of 60 in a day give 7 * 60 - 60 = 360.
                        nKey = nPeriodOffset * nBarLen - nBarLen
                    End If
                Else
                    nKey = nOffset
                End If
                sSignalsName = oAlignPeriod.ShortDescriptionTL & " + " & nKey
            End If

            ' The returned offset is the unshifted position; only nKey reflects the upper-interval
            ' label.
            Return (nOffset)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the position of dAlignToDate within its oAlignPeriod period in oDP bar units, as
    ''' CalcAlignedDateOffset measures it; with bUpperInterval it moves one bar forward and wraps to
    ''' 0 at the end of the period.
    ''' </summary>
    Public Shared Function CalcDPOffset(ByVal oDP As COTDPBase, _
                                        ByVal dAlignToDate As System.DateTime, _
                                        ByVal oAlignPeriod As CPeriod, _
                                        ByVal bUpperInterval As Boolean _
                                       ) As Integer
        '
        Dim nOffset As Integer
        Dim nPeriodOffset As Integer
        Dim nBarLen As Short
        Dim tp As INSTradePeriodPC
        Dim dValue As Date
        Dim dAlign As Date
        Dim dPrev As Date
        Dim nPeriods As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            If oAlignPeriod.BasePeriodicity = enuPeriodicity.enuPeriodInvalid Then
                ' Without a base periodicity this trade period is built on one-minute bars with
                ' the alignment base as its base, whereas the branch below builds it on the
                ' alignment period itself.
                tp = goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange,
                                                    enuPeriodicity.enuPeriodMinutes, 1,
                                                    oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, 0, 0, oDP.Periodicity, True, Nothing)
            Else
                tp = goTradePeriodMgr.GetReferenceEx(oDP.Symbol, oDP.Country, oDP.Exchange,
                                                     oAlignPeriod.Periodicity, oAlignPeriod.Compression,
                                                    oAlignPeriod.BasePeriodicity, oAlignPeriod.BaseCompression, 0, 0, oDP.Periodicity, True, Nothing)
            End If
            dValue = tp.MakeTradeDate(dAlignToDate)
            nPeriodOffset = oDP.TradePeriodPC.NumTradeBarsBetween(dValue, dAlignToDate)
            nBarLen = If(oDP.Period.TimeBased AndAlso oDP.Period.Periodicity <> enuPeriodicity.enuPeriodInvalid, oDP.Compression, oDP.Period.BaseCompression)
            nOffset = nPeriodOffset * nBarLen
            'calculate the alignment date offset
            If oAlignPeriod.Periodicity = enuPeriodicity.enuPeriodWeekly AndAlso
                oAlignPeriod.Compression = 1 AndAlso
                oDP.Periodicity = enuPeriodicity.enuPeriodDaily AndAlso
                nBarLen = 1 Then
                'move to the next trading day of the week
                If bUpperInterval Then
                    ' Weekly over daily bars covers five trading days numbered 0 to 4, so offset 4
                    ' plus one wraps to 0.
                    nOffset += 1
                    If nOffset >= 5 Then
                        nOffset = 0
                    End If
                End If
            ElseIf oAlignPeriod.Periodicity = oDP.Periodicity Then
                'calcute value for the available bar
                If bUpperInterval Then
                    'calculate the upper interval value
                    'align to the earlier available bar
                    nOffset += nBarLen
                    ' Same periodicity: e.g. 45 + 15 with compression 60 reaches 60 and wraps to
                    ' 0.
                    If nOffset >= oAlignPeriod.Compression Then
                        nOffset = 0
                    End If
                End If
            Else
                'calcute value for the available bar
                If bUpperInterval Then
                    ' Other periodicities: the period length is measured on the alignment period
                    ' that contains oDP's last record, so oDP needs at least one record; e.g. 7
                    ' hourly bars of 60 give 420, and an offset of 360 plus 60 wraps to 0.
                    dAlign = tp.MakeTradeDate(oDP.Date(oDP.NumRec - 1))
                    dPrev = tp.NextTradeDate(dAlign)
                    nPeriods = oDP.TradePeriodPC.NumTradeBarsBetween(dAlign, dPrev) * nBarLen
                    nOffset += nBarLen
                    If nOffset >= nPeriods Then
                        nOffset = 0
                    End If
                End If
            End If
            Return nOffset
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

End Class
