' Runs an ADX pullback trend system. It builds ADX, an EMA of the close and a standard deviation
' of the close, then makes one pass over the bars as a bit-flag state machine that emits long,
' short and exit signals. CreateSignals runs RunSignals over the caller's range without drawing.
' CreatePlot runs it over every record and also draws the ADX, the EMA and the EMA ± scaled
' deviation bands. RunSignals scales the deviation into a band width and hands every array to
' GenerateSignalsBOLT, which holds its trade state only in locals for that one pass. Parameter 1
' is the period of both the EMA and the deviation.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CSystemBOLT
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..3) and mafParamValue(0..3).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("ADX Pullback", "BOLT", "Enters on a pullback to the EMA after the ADX turns down from above its level; five exit rules")
        InitializeDisplaySettings(4, New String() {"ADX", "EMA", "Upper Band", "Lower Band"})
        InitializeParameters(4, New String() {"ADX Periods", "EMA Periods", "ADX Level", "Deviation Factor"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 20, 30, 2})
    End Sub

    ''*************************************************************************************************
    ''* WarmupPeriod
    ''*
    ''* Purpose: Returns the system warmup period for the specified set of parameters
    ''* Parameters: maxParm()  - Max/Min numeric values for parameters
    ''* Returns: Warmup period
    ''*************************************************************************************************

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try

            ' The ADX periods are doubled to match the offset RunSignals uses before its signal
            ' loop, and the larger of that and the EMA periods is doubled again. With the defaults
            ' 14 and 20, 28 ≥ 20 gives 2 × 28 = 56; with 10 and 30, 20 < 30 gives 2 × 30 = 60.
            If afMaxParm(0) * 2 >= afMaxParm(1) Then
                WarmupPeriod = 2 * CInt(afMaxParm(0) * 2)

            Else
                WarmupPeriod = 2 * CInt(afMaxParm(1))

            End If


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            ' Only exceptions for which FilterNativeException returns True are caught, and the
            ' native stack text it was given goes into the log. The function then returns 0
            ' because no value was assigned. Other exceptions propagate to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try

    End Function

    ''*************************************************************************************************
    ''* Signals
    ''*
    ''* Purpose: Creates trading signals
    ''* Parameters: lStartRec   - First record to analyse
    ''*             lEndRec     - Last record to analyse
    ''*             oDP         - Dataprovider object
    ''*             oSignals    - Signals object
    ''*             oIndicators - Indicator library object
    ''* Returns: None
    ''*************************************************************************************************

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Signals only, over exactly the caller's records; oPlot is passed as Nothing, and
            ' RunSignals reads it only when bPlot is True.
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try

    End Sub

    ''*************************************************************************************************
    ''* Create plot
    ''*
    ''* Purpose: Runs signals and creates plot
    ''* Parameters: oDP         - Dataprovider object
    ''*             oSignals    - Signals object
    ''*             oIndicators - Indicator library object
    ''*             oPlot       - Plot object
    ''* Returns: None
    ''*************************************************************************************************

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase,
                           oPlot As CSystemPlotBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Always covers the whole series, records 0 to NumRec − 1, and draws. With no records
            ' lEndRec is −1, and RunSignals returns at its range check.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)

        End Try


    End Sub

    ''' <summary>
    ''' Computes ADX, EMA and standard deviation for lStartRec..lEndRec and stops quietly if any
    ''' indicator call returns False. It then generates signals and, when bPlot is True, draws.
    ''' Every array is indexed by absolute record number, not by offset from lStartRec.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, oDP As CNSDPBase,
                           oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)


        Dim afADX() As Single
        Dim afEMA() As Single
        Dim afSTD() As Single
        Dim afLevel(1) As Single
        Dim astrLevelText(1) As String
        ' Parameter 1 sets both the EMA and the deviation periods; CInt rounds the Single values
        ' to the nearest integer.
        Dim nADXPer As Integer = CInt(mafParamValue(0))
        Dim nSTDPer As Integer = CInt(mafParamValue(1))
        Dim fADXlev As Single = mafParamValue(2)
        Dim fSTDfctr As Single = mafParamValue(3)

        Dim lLen As Integer = lEndRec - lStartRec + 1

        ' Check that we have enough data for at least one calculation
        If lLen <= 0 Or (lStartRec < 0 Or lEndRec < 0) Then Exit Sub

        If oIndicators.indADX(lStartRec:=lStartRec, lNumRec:=lLen, afHigh:=oDP.ArrHigh, afLow:=oDP.ArrLow, afClose:=oDP.ArrClose, lPeriods:=nADXPer, afADX:=afADX, afADXR:=Nothing, afPlusDIp:=Nothing, afMinusDIp:=Nothing) Then
            If oIndicators.indExpMovAvg(lStartRec:=lStartRec, lNumRec:=lLen, afValues:=oDP.ArrClose, lPeriods:=nSTDPer, afExpMovAvg:=afEMA) Then
                If oIndicators.indStdDev(lStartRec:=lStartRec, lNumRec:=lLen, afValues:=oDP.ArrClose, lPeriods:=nSTDPer, afStdDev:=afSTD) Then

                    'Modify STD by STD factor
                    Dim lIndex As Integer
                    ' The deviation becomes the band half-width from the first record with a full
                    ' window. With lStartRec 0 and 20 periods that is record 19 onward, and a
                    ' factor of 2 turns a deviation of 1.5 into 3.
                    For lIndex = lStartRec + nSTDPer - 1 To lEndRec
                        afSTD(lIndex) = afSTD(lIndex) * fSTDfctr
                    Next lIndex

                    ' Signals start max(2 × ADX periods, EMA periods) records in, so every
                    ' look-back in GenerateSignalsBOLT stays at or after lStartRec: one bar of
                    ' ADX, nEMAPer bars of EMA and nADXPer bars of highs or lows. With defaults 14
                    ' and 20 the loop starts at lStartRec + 28.
                    GenerateSignalsBOLT(nStartRec:=lStartRec + Math.Max(nADXPer * 2, nSTDPer), nEndRec:=lEndRec, nEMAPer:=nSTDPer, nADXPer:=nADXPer, fADXLev:=fADXlev, afEMA:=afEMA, afBND:=afSTD, afADX:=afADX, afHigh:=oDP.ArrHigh, afLow:=oDP.ArrLow, afClose:=oDP.ArrClose, oSignals:=oSignals)

                    If bPlot = True Then
                        ' The band arrays span records 0..lEndRec so they can be drawn with alIdx
                        ' as record/value pairs; alIdx holds each record's own number.
                        Dim afBU(lEndRec) As Single
                        Dim afBL(lEndRec) As Single
                        Dim alIdx(lEndRec) As Integer
                        Dim fMinLag As Single
                        ' Only element 0 is drawn, as a reference line at the ADX level, because
                        ' PlotFullScaleCustom is given a count of 1.
                        afLevel(0) = fADXlev

                        For lIndex = lStartRec To lEndRec
                            afBU(lIndex) = afEMA(lIndex) + afSTD(lIndex)
                            afBL(lIndex) = afEMA(lIndex) - afSTD(lIndex)
                            alIdx(lIndex) = lIndex
                        Next lIndex

                        ' ADX is drawn only from its first computed record, as reported by
                        ' GetStartIndex and offset from lStartRec.
                        fMinLag = CSng(GetStartIndex(afADX))
                        oPlot.PlotFullScaleCustom(1, afLevel, astrLevelText, afADX, afADX, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                        oPlot.PlotFullIndicator(nStartRecord:=CInt(lStartRec + fMinLag), nEndRecord:=lEndRec, afValues:=afADX, lLineColor:=manLineColor(0), nLineStyle:=manLineStyle(0), nLineWidth:=manLineWidth(0), afScaleMinValue:=afADX, afScaleMaxValue:=afADX)
                        ' Each polyline takes lEndRec + 1 pairs from alIdx and its value array,
                        ' one per record from 0.
                        oPlot.PlotPricePolyLine(anRecords:=alIdx, afValues:=afEMA, nNumRec:=lEndRec + 1, lLineColor:=manLineColor(1), nLineStyle:=manLineStyle(1), nLineWidth:=manLineWidth(1))
                        oPlot.PlotPricePolyLine(anRecords:=alIdx, afValues:=afBU, nNumRec:=lEndRec + 1, lLineColor:=manLineColor(2), nLineStyle:=manLineStyle(2), nLineWidth:=manLineWidth(2))
                        oPlot.PlotPricePolyLine(anRecords:=alIdx, afValues:=afBL, nNumRec:=lEndRec + 1, lLineColor:=manLineColor(3), nLineStyle:=manLineStyle(3), nLineWidth:=manLineWidth(3))
                        ' Signal markers are scaled against the EMA, so they sit in the price area
                        ' with the EMA and the bands.
                        oPlot.PlotFullSignals(oSignals:=CType(oSignals, CSignalsExBase), afMinScaleValue:=afEMA, afMaxScaleValue:=afEMA)
                    End If 'plot

                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Makes one pass over nStartRec..nEndRec; nFlag holds the setup and trade state as bits, and
    ''' at most one signal is added per bar. A setup needs ADX above fADXlev, then an ADX down-tick,
    ''' which fixes the direction. The first bar whose opposite-side price reaches past the EMA
    ''' enters, and five exit rules then watch the trade. After an exit, nTrade_finished blocks new
    ''' entries until a flat bar has ADX at or below its level.
    ''' </summary>
    Private Shared Sub GenerateSignalsBOLT(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal nEMAPer As Integer,
                ByVal nADXPer As Integer, ByVal fADXlev As Single, ByVal afEMA() As Single, ByVal afBND() As Single,
                ByVal afADX() As Single, afHigh() As Single, afLow() As Single, afClose() As Single,
                ByVal oSignals As CSignalsBase)
        ' These point at the high or low arrays once the direction is known. For a long, afExtr is
        ' the highs and afOpp the lows; for a short it is the reverse.
        Dim afExtr() As Single = Nothing
        Dim afOpp() As Single = Nothing
        Dim fEntprice As Single
        Dim fSwing As Single
        Dim bSig_out As Boolean
        ' All five exit rules are switched on. Each bSig_outN only gates its rule, and nothing in
        ' the loop changes them.
        Dim bSig_out1 As Boolean = True
        Dim bSig_out2 As Boolean = True
        Dim bSig_out3 As Boolean = True
        Dim bSig_out4 As Boolean = True
        Dim bSig_out5 As Boolean = True
        ' Last bar with ADX above its level. It is read only once nLooking is set, and the step
        ' that sets nLooking also assigns it, so the read always uses a bar from this pass.
        Dim nPrevAdxHigh As Integer = 2 * nEMAPer
        ' Trade direction: 1 long, −1 short, 0 after an exit. Multiplying both sides of a
        ' comparison by nDir lets one test serve both directions; for a short, −high < −EMA means
        ' the high is above the EMA.
        Dim nDir As Integer

        Dim enuSigOut As enuSignals
        Dim lIndex0 As Integer
        Dim lIndex1 As Integer

        Dim nFlag As enuFlag
        For lIndex0 = nStartRec To nEndRec

            enuSigOut = enuSignals.enuSignalsNone

            ' ADX above the level arms the search and records the bar. Otherwise, when flat, the
            ' turn, EMA-touch and finished bits are cleared so a new setup can form. nLooking
            ' itself is cleared only at an entry.
            If afADX(lIndex0) > fADXlev Then
                nPrevAdxHigh = lIndex0
                nFlag = nFlag Or enuFlag.nLooking
            Else
                If Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) Then
                    nFlag = nFlag And Not enuFlag.nFirst_turn
                    nFlag = nFlag And Not enuFlag.nTouch_ema
                    nFlag = nFlag And Not enuFlag.nTrade_finished
                End If
            End If

            ' On bars after an exit, nothing below runs until the reset above has cleared
            ' nTrade_finished.
            If Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nTrade_finished) Then

                If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nLooking) OrElse Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) Then

                    If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nLooking) AndAlso Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) AndAlso Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nFirst_turn) Then
                        ' The first ADX down-tick while armed fixes the direction from the EMA
                        ' slope over nEMAPer bars ending at the last ADX-above-level bar. An EMA
                        ' of 105 there against 100 nEMAPer bars earlier means a long.
                        If afADX(lIndex0 - 1) > afADX(lIndex0) Then
                            nFlag = nFlag Or enuFlag.nFirst_turn
                            If afEMA(nPrevAdxHigh) > afEMA(nPrevAdxHigh - nEMAPer) Then
                                ' Search for high point
                                nDir = 1
                                afExtr = afHigh
                                afOpp = afLow
                            Else
                                ' Search for low point
                                nDir = -1
                                afExtr = afLow
                                afOpp = afHigh
                            End If
                        End If
                    End If


                    If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nFirst_turn) AndAlso Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) AndAlso Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nTouch_ema) Then
                        ' Entry when the opposite-side price reaches past the EMA against the
                        ' direction: for a long, the low is under the EMA; for a short, the high
                        ' is above it.
                        If nDir * afOpp(lIndex0) < nDir * afEMA(lIndex0) Then
                            nFlag = nFlag Or enuFlag.nTouch_ema
                            nFlag = nFlag And Not enuFlag.nLooking

                            If nDir > 0 Then
                                enuSigOut = enuSignals.enuSignalsLong
                            Else
                                enuSigOut = enuSignals.enuSignalsShort
                            End If

                            nFlag = nFlag Or enuFlag.nIn_trade
                            ' The entry price is the close of the entry bar, and fSwing starts at
                            ' this bar's extreme.
                            fEntprice = afClose(lIndex0)
                            fSwing = afExtr(lIndex0)


                            ' fSwing becomes the highest high (long) or lowest low (short) over
                            ' the entry bar and the nADXPer bars before it.
                            For lIndex1 = 1 To nADXPer
                                If afExtr(lIndex0 - lIndex1) * nDir > fSwing * nDir Then fSwing = afExtr(lIndex0 - lIndex1)
                            Next lIndex1

                            ' Clears the stop bits for the new trade; nFirst_test is not cleared
                            ' here, but every exit clears it.
                            nFlag = nFlag And Not enuFlag.nBreak_even_test
                            nFlag = nFlag And Not enuFlag.nSwing_test
                            nFlag = nFlag And Not enuFlag.nEma_test

                        End If
                    End If

                    ' nTouch_ema stays set while price still reaches the EMA and clears on the
                    ' first bar the opposite-side price is back on the trade side. Until then
                    ' nFirst_test cannot be set.
                    If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nTouch_ema) Then
                        If nDir * afOpp(lIndex0) > nDir * afEMA(lIndex0) Then
                            nFlag = nFlag And Not enuFlag.nTouch_ema
                        End If
                    End If

                    If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) Then
                        bSig_out = False

                        ' Break-even arms once the opposite-side price clears the entry close; for
                        ' example, for a long entered at 100, a bar with a low of 100.5.
                        If Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nBreak_even_test) Then
                            If nDir * afOpp(lIndex0) > nDir * fEntprice Then
                                nFlag = nFlag Or enuFlag.nBreak_even_test
                            End If
                        End If


                        ' nEma_test is tested before nFirst_test is set below, so nEma_test needs
                        ' a later bar on which price has left the EMA again after a retest.
                        If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nFirst_test) Then
                            If nDir * afOpp(lIndex0) > nDir * afEMA(lIndex0) Then
                                nFlag = nFlag Or enuFlag.nEma_test
                            End If
                        End If

                        ' A retest: after leaving the EMA, the opposite-side price reaches back
                        ' past it.
                        If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nIn_trade) And Not Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nTouch_ema) Then
                            If nDir * afOpp(lIndex0) < nDir * afEMA(lIndex0) Then
                                nFlag = nFlag Or enuFlag.nFirst_test
                            End If
                        End If


                        ' Check exit signals
                        If bSig_out1 Then
                            ' Exit 1, band stop: for a long, the low is below EMA − band; for a
                            ' short, the high is above EMA + band. With EMA 100 and band 4, a long
                            ' exits on a low of 95 because 96 > 95.
                            If ((afEMA(lIndex0) - afBND(lIndex0) * nDir) * nDir) > afOpp(lIndex0) * nDir Then
                                bSig_out = True
                            End If
                        End If

                        If bSig_out2 Then
                            If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nBreak_even_test) Then
                                ' Exit 2, break-even stop: once armed, the opposite-side price
                                ' falls back past the entry close.
                                If fEntprice * nDir > afOpp(lIndex0) * nDir Then
                                    bSig_out = True
                                End If
                            End If
                        End If

                        If bSig_out3 Then
                            If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nEma_test) Then
                                ' Exit 3: after a retest and a move away, the opposite-side price
                                ' is back past the EMA.
                                If afEMA(lIndex0) * nDir > afOpp(lIndex0) * nDir Then
                                    bSig_out = True
                                End If
                            End If
                        End If

                        If bSig_out4 Then
                            If Test_Flag(nFlag:=nFlag, nVal:=enuFlag.nSwing_test) Then
                                ' Exit 4, swing stop: once price has cleared the pre-entry swing,
                                ' a return past fSwing.
                                If fSwing * nDir > afOpp(lIndex0) * nDir Then
                                    bSig_out = True
                                End If
                            End If
                        End If

                        If bSig_out5 Then
                            ' Exit 5, band target: for a long, the high is above EMA + band. For a
                            ' short, −low > −EMA + band means the low is below EMA − band, so with
                            ' EMA 100 and band 4 a short exits on a low of 95.
                            If afExtr(lIndex0) * nDir > afEMA(lIndex0) * nDir + afBND(lIndex0) Then
                                bSig_out = True
                            End If
                        End If

                        ' Exit overrides any entry set earlier on the same bar, so if an exit rule
                        ' holds on the entry bar only Exit is added. The trade is closed, and new
                        ' entries wait for nTrade_finished to be reset.
                        If bSig_out Then
                            enuSigOut = enuSignals.enuSignalsExit
                            nDir = 0
                            nFlag = nFlag And Not enuFlag.nFirst_test
                            nFlag = nFlag And Not enuFlag.nIn_trade
                            nFlag = nFlag Or enuFlag.nTrade_finished
                        End If

                        ' Check swing
                        If afOpp(lIndex0) * nDir > fSwing * nDir Then
                            ' Reached when the opposite-side price clears fSwing. The test runs
                            ' after the exits, so the swing stop first applies on the next bar,
                            ' and after an exit nDir is 0 and 0 > 0 leaves the bits alone. From
                            ' here the swing stop replaces the break-even stop.
                            nFlag = nFlag Or enuFlag.nSwing_test
                            nFlag = nFlag And Not enuFlag.nBreak_even_test

                        End If


                    End If
                End If
            End If

            ' At most one signal per bar, recorded at that bar's record.
            If enuSigOut <> enuSignals.enuSignalsNone Then
                oSignals.AddSignal(nSignal:=enuSigOut, nRec:=lIndex0)
            End If
        Next lIndex0
    End Sub
    ''' <summary>
    ''' Each value is a distinct power of two, so several states combine in one nFlag with Or and
    ''' are cleared with And Not.
    ''' </summary>
    Private Enum enuFlag
        nLooking = 1
        nFirst_turn = 2
        nIn_trade = 4
        nBreak_even_test = 8
        nSwing_test = 16
        nEma_test = 32
        nFirst_test = 64
        nTrade_finished = 128
        nTouch_ema = 256
    End Enum

    Private Shared Function Test_Flag(ByRef nFlag As enuFlag, ByVal nVal As enuFlag) As Boolean
        ' True when any bit of nVal is set in nFlag; nFlag is ByRef but is not changed.
        Test_Flag = ((nFlag And nVal) <> 0)

    End Function

End Class
