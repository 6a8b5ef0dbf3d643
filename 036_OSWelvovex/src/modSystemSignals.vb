Option Strict Off
Option Explicit On

Imports EldeLin

''' <summary>
''' SIG_LONG and SIG_SHORT record GenerateSignalsRSIP's last signal; 0 there means none is pending.
''' </summary>
Public Module modSystemSignals
    'Public Values
    Public Const VOLUMELIBRARY As Short = 200
    Public Const SIG_LONG As Integer = 1
    Public Const SIG_SHORT As Integer = 2
    Public Const MINDAYS As Integer = 5
    Public Const BONANZA_VAL As Integer = 50
    Public Const MFI_MIDPOINT As Single = 50
    Public Const DEFAULT_DPZ As Single = 25


    ' Name:     GenerateSignalsRSI
    ' Purpose:  Creates buy/sell signals for rsi/rsi plus
    ' Inputs:   StartRec, EndRec - start and end records
    '           Level1 - Overbought RSI Level
    '           Level2 - Oversold RSI Level
    '           Data - Data array of RSI/RSI plus
    ' Returns:  MaxPosition
    ' Calls:    NONE
    ' Called by:
    '           CAdvisorSignals              (or local advisor signal modules)
    '           RSI      (CSystemRSI)
    '           RSIPlus  (CSystemRSIPlus)
    ' Notes:    Created 25May00
    '

    Public Sub GenerateSignalsRSIP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single, ByRef fLevel2 As Single, ByRef afDest() As Single, ByVal oSignals As IOTSignals, ByVal sSymbol As String)

        ' A long needs bPrevOverSold, which is set when the value drops from above fLevel1 to
        ' below it. A short needs bPrevOverBought, which is set when it rises from below fLevel2
        ' to above it. Each signal arms the opposite side, and the bar after any signal cannot
        ' signal. fLevel2 and afDest are only read.
        Dim fPrevRSI As Single

        Dim bPrevSigY As Boolean
        Dim bCurrSigY As Boolean
        Dim bPrevOverSold As Boolean
        Dim bPrevOverBought As Boolean
        Dim bFirstSig As Boolean

        Dim nPrevSignal As Integer

        Dim lRec As Integer

        bFirstSig = True
        bCurrSigY = False
        nPrevSignal = 0

        bPrevOverSold = False
        bPrevOverBought = False

        ' The first bar only seeds fPrevRSI and never signals. When lStartRec > lEndRec, nothing
        ' happens.
        lRec = lStartRec
        If lRec <= lEndRec Then

            fPrevRSI = afDest(lRec)

            lRec = lRec + 1

        End If

        While lRec <= lEndRec

            'Buy signal - check for an RSI +DM using VB +/- overbought.
            If bCurrSigY = False And afDest(lRec) > fPrevRSI And fPrevRSI < fLevel1 And bPrevOverSold Then

                bPrevSigY = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneNone)

                nPrevSignal = SIG_LONG
                bPrevOverSold = False
                bPrevOverBought = True

            ElseIf bCurrSigY = False And afDest(lRec) < fPrevRSI And fPrevRSI > fLevel2 And bPrevOverBought Then    'sell

                bPrevSigY = True
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZoneNone)

                nPrevSignal = SIG_SHORT
                bPrevOverSold = True
                bPrevOverBought = False

            ElseIf fPrevRSI > fLevel1 And afDest(lRec) < fLevel1 Then

                ' bFirstSig lets the first crossing arm either side whatever came before. After
                ' that, a downward cross of fLevel1 arms only after a long.
                If nPrevSignal = SIG_LONG Or bFirstSig Then     'oversold

                    nPrevSignal = 0
                    bPrevOverSold = True
                    bFirstSig = False

                End If

            ElseIf fPrevRSI < fLevel2 And afDest(lRec) > fLevel2 Then

                If nPrevSignal = SIG_SHORT Or bFirstSig Then    'oversold

                    nPrevSignal = 0
                    bPrevOverBought = True
                    bFirstSig = False

                End If
            End If

            ' bPrevSigY becomes bCurrSigY for exactly one bar, which blocks signals on the bar
            ' right after a signal.
            If bPrevSigY = True Then

                bCurrSigY = True
                bPrevSigY = False

            ElseIf bCurrSigY Then

                bCurrSigY = False

            End If

            fPrevRSI = afDest(lRec)

            lRec = lRec + 1

        End While

    End Sub

    ' Name:     CrossoverSignals
    ' Purpose:  Generic crossover function to generate buy/sell signals
    '           Buy signal occurs when afData1 crosses upward through afData2
    '           Sell signal occurs when afData1 crosses downward through afData2
    ' Inputs:   StartRec, EndRec - start and end records
    '           afData1 - array holding first set of data
    '               Data1[i] > Data2[i] and Data1[i-1] <= Data2[i-1] -> buy
    '           afData2 - array holding second set of data
    '               Data1[i] < Data2[i] and Data1[i-1] >= Data2[i-1] -> sell
    '         oSignals - reference to backtesting collection object
    ' Returns:  NONE
    ' Calls:    NONE
    ' Called by:
    '           PRICECROSSOVER                       (price/MA crossover)
    '           INDICATORCROSSOVER                  (indicator/MA crossover)
    '           CHANNELBREAKOUT                       (price/DC breakout system)
    '           SIGNALLINECROSSOVER6               (fast line xover slow line)
    '           PRICEBREAKSIGNALLINE        (price breaking signal line)
    '           CSystemSMAC, CSystemEMAC             (CSystemTES.cls)
    '           CIndMASignals, CIndEMASignals      (CAdvisorIndSignals.cls)
    ' Notes:    Created 3June99
    '           ** Argument change    24Oct99
    '           ** Name changed to CrossoverSignals from DualMASignals 18Jan03
    Public Sub CrossoverSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afData1() As Single, ByRef afData2() As Single, ByVal oSignals As IOTSignals)

        ' Starts at lStartRec + 1 because each bar is compared with the one before it. Bars where
        ' afData1 is at a Single limit, or where any of the four values is 0, are skipped, so a
        ' true zero never signals.
        Dim lRec As Integer
        Dim bCondition As Boolean

        'Start calculating at StartRec + 1
        For lRec = lStartRec + 1 To lEndRec

            'Check for bogus or undefined data. Do nothing if either
            '  array contains bogus or undefined numeric values.
            If afData1(lRec) = System.Single.MinValue Or afData1(lRec) = System.Single.MaxValue Or afData1(lRec - 1) = System.Single.MinValue Or afData1(lRec - 1) = System.Single.MaxValue Then
            ElseIf afData1(lRec) <> 0 And afData2(lRec) <> 0 And afData1(lRec - 1) <> 0 And afData2(lRec - 1) <> 0 Then

                ' Touching counts as the earlier side. For example, afData1 4 then 6 against
                ' afData2 5 then 5 gives a buy on the second bar, and so does 5 then 6.
                bCondition = afData1(lRec) > afData2(lRec) And afData1(lRec - 1) <= afData2(lRec - 1)
                If bCondition Then      'buy
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afData1(lRec), enuPCDChartZone.enuChartZoneNone)
                Else
                    ' Checked only when no buy fired on this bar, so a bar yields at most one
                    ' signal.
                    bCondition = afData1(lRec) < afData2(lRec) And afData1(lRec - 1) >= afData2(lRec - 1)
                    If bCondition Then      'sell
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afData1(lRec), enuPCDChartZone.enuChartZoneNone)
                    End If
                End If

            End If

        Next lRec

    End Sub
End Module
