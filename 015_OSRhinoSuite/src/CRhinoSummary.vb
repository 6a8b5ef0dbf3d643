' Scores each bar as strong buy, buy, neutral, sell or strong sell by letting a fixed set of
' oscillators, trend measures and exponential averages of the close vote. CalcIndicatorValue
' computes the underlying series through the indicator library, counts neutral, buy and sell votes
' per bar and maps the counts to a score of 1, 0.5, 0, -0.5 or -1 with a matching colour. Plot
' draws the winning vote count as a coloured histogram, while GetEntryFilterData returns the score
' array itself, which the S Score stop reads. No parameters are registered, so nothing is
' configurable.
Imports EldeLin


Public Class CRhinoSummary
    Inherits CIndicatorBase

    ''' <summary>
    ''' The five plot slots run from strongest buy to strongest sell; CalcIndicatorValue colours
    ''' bars with manLineColor indexes 0 to 4 in that same order, matching scores 1, 0.5, 0, -0.5
    ''' and -1.
    ''' </summary>
    Public Sub New()
        Dim sSummary As String = "Rhino Summary"
        Dim asPlotTitles() As String = {"Strong Buy", "Buy", "Neutral", "Sell", "Strong Sell"}
        Dim asPlotColors() As Color = {Color.Green, Color.LightGreen, Color.DimGray, Color.LightCoral, Color.Red}
        Dim anPlotStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotWidths() As Int16 = {3, 3, 3, 3, 3}

        SeparateArrays = False
        InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription("Rhino Summary", "RhinoSummary", sSummary)
        InitializeDisplaySettings(asPlotTitles.Length, asPlotTitles, asPlotColors, anPlotStyles, anPlotWidths)
    End Sub

    ''' <summary>
    ''' There are no parameters of its own, so validation is left entirely to the base class.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return MyBase.ValidParameters(sErrorDescription)
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afDummy() As Single
        CalcIndicatorValue(oDP, oIndicators, True, oPlot, afDummy)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        If (Not CalcIndicatorValue(oDP, oIndicators, False, Nothing, afLongIndicator)) Then
            Return False
        End If
        ' Long and short filters share one array; CStopRhinoSScore reads the score from the long
        ' side.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return True
    End Function

    Private Function CalcIndicatorValue(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bPlot As Boolean, ByVal oPlot As CSystemPlotExBase, ByRef afIndicator() As Single) As Boolean
        Dim lBuySig As Integer
        Dim lSellSig As Integer
        Dim lNeutralSig As Integer
        Dim nRec As Integer
        Dim lRecCount As Integer = oDP.NumRec
        Dim lLastRec As Integer = lRecCount - 1
        Dim afClose() As Single = oDP.ArrClose
        Dim afLow() As Single = oDP.ArrLow
        Dim afHigh() As Single = oDP.ArrHigh
        Dim anColors() As Int32
        Dim afBuy() As Single
        Dim afsell() As Single
        Dim afRSI() As Single
        Dim afSTO() As Single
        Dim afCCI() As Single
        Dim afMA5() As Single
        Dim afADX() As Single
        Dim afWIL() As Single
        Dim afSTO_sig() As Single
        Dim afMACD() As Single
        Dim afMOM() As Single
        Dim afBULL() As Single
        Dim afBEAR() As Single
        Dim afULT() As Single
        Dim afEMA5() As Single
        Dim afEMA10() As Single
        Dim afEMA20() As Single
        Dim afEMA30() As Single
        Dim afEMA50() As Single
        Dim afEMA100() As Single
        Dim afEMA200() As Single
        ' Only the score, colour, height and scale arrays are sized here; the indicator arrays are
        ' left unsized, so the loop below relies on each library call giving a series covering
        ' every record.
        ReDim afIndicator(lLastRec)
        ReDim anColors(lLastRec)
        ReDim afBuy(lLastRec)
        ReDim afsell(lLastRec)

        ' Every series uses a fixed length, and any failed library call ends the method with
        ' False, leaving afIndicator as the all-zero array just allocated.
        If (Not oIndicators.indRelStrengthIndex(0, lRecCount, afClose, 14, afRSI)) Then
            Return False
        End If
        If (Not oIndicators.indStochastic(0, lRecCount, afHigh, afLow, afClose, 14, 3, 3, afSTO_sig, afSTO)) Then
            Return False
        End If
        If (Not oIndicators.indCCI(0, lRecCount, afHigh, afLow, afClose, 20, afCCI)) Then
            Return False
        End If
        If (Not oIndicators.indSimpleMovAvg(0, lRecCount, afClose, 5, afMA5)) Then
            Return False
        End If
        If (Not oIndicators.indADX(0, lRecCount, afHigh, afLow, afClose, 14, afADX, afSTO, afSTO, afSTO)) Then
            Return False
        End If
        If (Not oIndicators.indWillR(0, lRecCount, afHigh, afLow, afClose, 14, afWIL)) Then
            Return False
        End If
        If (Not oIndicators.indMACD(0, lRecCount, afClose, 12, 26, afMACD)) Then
            Return False
        End If
        If (Not oIndicators.indMomentum(0, lRecCount, afClose, 10, afMOM)) Then
            Return False
        End If
        If (Not oIndicators.indBullPower(0, lRecCount, afHigh, afClose, 14, afBULL)) Then
            Return False
        End If
        If (Not oIndicators.indBearPower(0, lRecCount, afLow, afClose, 14, afBEAR)) Then
            Return False
        End If
        If (Not oIndicators.indUltimateOscillator(0, lRecCount, afHigh, afLow, afClose, 7, 14, 28, afULT)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 5, afEMA5)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 10, afEMA10)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 20, afEMA20)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 30, afEMA30)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 50, afEMA50)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 100, afEMA100)) Then
            Return False
        End If
        If (Not oIndicators.indExpMovAvg(0, lRecCount, afClose, 200, afEMA200)) Then
            Return False
        End If


        ' Each bar is scored only from that bar's values; the three counters are reset at the top,
        ' so no count carries from one bar to the next.
        For nRec = 0 To lLastRec Step 1
            lBuySig = 0
            lSellSig = 0
            ' Ten checks can add a neutral vote, seventeen a buy vote and seventeen a sell vote.
            lNeutralSig = 0

            'RSI Neutral
            If (afRSI(nRec) <= 60 AndAlso afRSI(nRec) >= 40) Then
                ' RSI has no gap: 40 to 60 is neutral, above 60 buys and below 40 sells, so every
                ' RSI value casts exactly one vote.
                lNeutralSig += 1
            End If

            'STO Neutral
            If (afSTO_sig(nRec) <= 70 AndAlso afSTO_sig(nRec) >= 30) Then
                ' Stochastic signal values between 29 and 30 or between 70 and 80 fall outside all
                ' three of its checks and cast no vote.
                lNeutralSig += 1
            End If

            'CCI Neutral
            If (afCCI(nRec) < 99 AndAlso afCCI(nRec) > -99) Then
                ' CCI from 99 to 100 inclusive, or from -100 to -99, casts no vote, since neutral
                ' is strictly inside ±99 while buy and sell need beyond ±100.
                lNeutralSig += 1
            End If

            'Price Neutral
            If (afADX(nRec) <= 20) Then
                ' ADX alone decides neutrality here; the ADX buy and sell votes below need ADX
                ' above 20 plus the close against the 5-bar simple average, so a close equal to
                ' that average with ADX above 20 casts nothing.
                lNeutralSig += 1
            End If

            'Williams %R
            If (afWIL(nRec) < -20 AndAlso afWIL(nRec) > -80) Then
                lNeutralSig += 1
            End If

            'MACD Neutral 
            If (afMACD(nRec) < 0.5 AndAlso afMACD(nRec) > -0.5) Then
                ' MACD, momentum, Williams %R, bull and bear power and the ultimate oscillator use
                ' strict tests on both sides, so a value exactly on a boundary, such as MACD 0.5
                ' or momentum 105, casts no vote.
                lNeutralSig += 1
            End If

            'Momentum Neutral
            If (afMOM(nRec) < 105 AndAlso afMOM(nRec) > 95) Then
                lNeutralSig += 1
            End If

            'Bull Neutral
            If (afBULL(nRec) < 2 AndAlso afBULL(nRec) > -2) Then
                ' Bull and bear power share the same ±2 band, and each casts a buy vote above 2
                ' and a sell vote below -2.
                lNeutralSig += 1
            End If

            'BEAR Neutral
            If (afBEAR(nRec) < 2 AndAlso afBEAR(nRec) > -2) Then
                lNeutralSig += 1
            End If

            'ULT Neutral
            If (afULT(nRec) < 60 AndAlso afULT(nRec) > 40) Then
                lNeutralSig += 1
            End If

            'RSI Buy
            If (afRSI(nRec) > 60) Then
                lBuySig += 1
            End If

            'STO Buy
            If (afSTO_sig(nRec) <= 29) Then
                lBuySig += 1
            End If

            'CCI Buy
            If (afCCI(nRec) > 100) Then
                lBuySig += 1
            End If

            'ADX Buy
            If (afClose(nRec) > afMA5(nRec) AndAlso afADX(nRec) > 20) Then
                lBuySig += 1
            End If

            'MACD Buy
            If (afMACD(nRec) > 0.5) Then
                lBuySig += 1
            End If

            'Momentum Buy
            If (afMOM(nRec) > 105) Then
                lBuySig += 1
            End If

            'Williams %R Buy  
            If (afWIL(nRec) > -20) Then
                lBuySig += 1
            End If

            'Bull Power Buy                  
            If (afBULL(nRec) > 2) Then
                lBuySig += 1
            End If

            'Bear Power Buy
            If (afBEAR(nRec) > 2) Then
                lBuySig += 1
            End If

            'ULT Buy
            If (afULT(nRec) > 60) Then
                lBuySig += 1
            End If

            'EMA5 Buy
            If (afClose(nRec) > afEMA5(nRec)) Then
                ' The seven EMA checks compare the close with averages of 5 to 200 bars; a close
                ' exactly equal to an average votes neither way, and these checks alone can give
                ' up to seven buy or seven sell votes on one bar.
                lBuySig += 1
            End If

            'EMA10 Buy
            If (afClose(nRec) > afEMA10(nRec)) Then
                lBuySig += 1
            End If

            'EMA20 Buy 
            If (afClose(nRec) > afEMA20(nRec)) Then
                lBuySig += 1
            End If

            'EMA30 Buy
            If (afClose(nRec) > afEMA30(nRec)) Then
                lBuySig += 1
            End If

            'EMA50 Buy
            If (afClose(nRec) > afEMA50(nRec)) Then
                lBuySig += 1
            End If

            'EMA100 Buy
            If (afClose(nRec) > afEMA100(nRec)) Then
                lBuySig += 1
            End If

            'EMA200 Buy
            If (afClose(nRec) > afEMA200(nRec)) Then
                lBuySig += 1
            End If

            'RSI Sell
            If (afRSI(nRec) < 40) Then
                lSellSig += 1
            End If

            'STO Sell
            If (afSTO_sig(nRec) >= 80) Then
                lSellSig += 1
            End If

            'CCI Sell
            If (afCCI(nRec) < -100) Then
                lSellSig += 1
            End If

            'ADX Sell
            If (afClose(nRec) < afMA5(nRec) AndAlso afADX(nRec) > 20) Then
                lSellSig += 1
            End If

            'MACD Sell
            If (afMACD(nRec) < -0.5) Then
                lSellSig += 1
            End If

            'Momentum Sell
            If (afMOM(nRec) < 95) Then
                lSellSig += 1
            End If


            'Williams %R Sell
            If (afWIL(nRec) < -80) Then
                lSellSig += 1
            End If

            'Bull Power Sell 
            If (afBULL(nRec) < -2) Then
                lSellSig += 1
            End If

            'Bear Power Sell 
            If (afBEAR(nRec) < -2) Then
                lSellSig += 1
            End If

            'ULT Sell
            If (afULT(nRec) < 40) Then
                lSellSig += 1
            End If

            'EMA5 Sell
            If (afClose(nRec) < afEMA5(nRec)) Then
                lSellSig += 1
            End If

            'EMA10 Sell
            If (afClose(nRec) < afEMA10(nRec)) Then
                lSellSig += 1
            End If

            'EMA20 Sell
            If (afClose(nRec) < afEMA20(nRec)) Then
                lSellSig += 1
            End If

            'EMA30 Sell
            If (afClose(nRec) < afEMA30(nRec)) Then
                lSellSig += 1
            End If

            'EMA50 Sell
            If (afClose(nRec) < afEMA50(nRec)) Then
                lSellSig += 1
            End If

            'EMA100 Sell
            If (afClose(nRec) < afEMA100(nRec)) Then
                lSellSig += 1
            End If

            'EMA200 Sell
            If (afClose(nRec) < afEMA200(nRec)) Then
                lSellSig += 1
            End If

            ' Branches are tried in order and exactly one applies: when buys beat sells the bar is
            ' strong buy (1) if buys also reach the neutral count, else buy (0.5); when sells beat
            ' buys it is sell (-0.5) if neutrals reach the sell count, else strong sell (-1); the
            ' last branch is reached only when buy and sell counts are equal. Example: 9 buy, 4
            ' sell, 6 neutral gives 1; 5 buy, 3 sell, 8 neutral gives 0.5.
            If (lBuySig >= lNeutralSig AndAlso lBuySig > lSellSig) Then
                ' afBuy holds the count that won, which becomes the histogram bar height, so
                ' heights run from 0 to 17 while the colour carries the direction.
                afBuy(nRec) = lBuySig
                afIndicator(nRec) = 1
                anColors(nRec) = manLineColor(0)
            ElseIf (lNeutralSig >= lBuySig AndAlso lBuySig > lSellSig) Then
                afBuy(nRec) = lNeutralSig
                afIndicator(nRec) = 0.5
                anColors(nRec) = manLineColor(1)
            ElseIf (lNeutralSig >= lSellSig AndAlso lSellSig > lBuySig) Then
                afBuy(nRec) = lNeutralSig
                afIndicator(nRec) = -0.5
                anColors(nRec) = manLineColor(3)
            ElseIf (lSellSig >= lNeutralSig And lSellSig > lBuySig) Then
                afBuy(nRec) = lSellSig
                afIndicator(nRec) = -1
                anColors(nRec) = manLineColor(4)
            Else
                ' Ties between buy and sell land here whatever the neutral count; 6 buy, 6 sell
                ' and 2 neutral gives 0 with height 2.
                afBuy(nRec) = lNeutralSig
                afIndicator(nRec) = 0
                anColors(nRec) = manLineColor(2)
            End If

        Next

        If (bPlot) Then
            ' afsell is never written, so it stays all zeros; it and afBuy are what both the
            ' histogram and the automatic scale receive.
            oPlot.PlotFullHistogramWithColors(0, lLastRec, 0, afBuy, anColors, manLineStyle(0), manLineWidth(0), afsell, afBuy)
            oPlot.PlotFullScaleAuto(afsell, afBuy)
        End If
        Return True
    End Function
End Class
