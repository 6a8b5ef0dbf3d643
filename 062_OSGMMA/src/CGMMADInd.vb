' Builds two lines from exponential moving averages of the closing prices. The short line sums
' three spreads (3−5, 8−10, 12−15) and the long line sums three more (30−35, 40−45, 50−60). The
' shared function indGMMADIndicator does all the calculation. Plot draws its result on one common
' scale, and GetEntryFilterData hands the two lines back as separate arrays. The indicator takes
' no parameters, so ValidParameters has nothing to check.
Option Explicit On

Imports EldeLin

Public Class CGMMADInd : Inherits CIndicatorBase

#Region " Class initialization "
    ''' <summary>
    ''' Sets up two display lines: index 0 (blue) for the short group and index 1 (red) for the long
    ''' group. Plot uses the same order.
    ''' </summary>
    Public Sub New()

        Dim aColor() As Drawing.Color = {Drawing.Color.Blue, Drawing.Color.Red}
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        MyBase.InitializeDescription("GMMAD Indicator", "GMMAD Ind", "")
        MyBase.InitializeDisplaySettings(2, Nothing, aColor, aeStyle, Nothing)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function
#End Region

#Region " Indicator plotting "
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afGMMADIndL() As Single
        Dim afGMMADIndS() As Single

        With oDP
            ' If the calculation fails, nothing is plotted, including the scale.
            If indGMMADIndicator(oIndicators, 0, .NumRec, .ArrClose, afGMMADIndS, afGMMADIndL) = True Then
                ' Both lines and the auto scale take their range from both groups, so neither line
                ' falls off the scale.
                Dim afMin() As Single = oIndicators.indMinArray(0, .NumRec, afGMMADIndS, afGMMADIndL)
                ' Each scale array comes from both groups, not just one.
                Dim afMax() As Single = oIndicators.indMaxArray(0, .NumRec, afGMMADIndS, afGMMADIndL)
                ' The short group is drawn with style slot 0 and the long group with slot 1,
                ' matching the colours set in the constructor.
                oPlot.PlotFullIndicator(0, .NumRec - 1, afGMMADIndS, manLineColor(0), manLineStyle(0), manLineWidth(0), afMin, afMax)
                oPlot.PlotFullIndicator(0, .NumRec - 1, afGMMADIndL, manLineColor(1), manLineStyle(1), manLineWidth(1), afMin, afMax)
                oPlot.PlotFullScaleAuto(afMin, afMax)
            End If
        End With
    End Sub

    ''' <summary>
    ''' indGMMADIndicator takes the short array before the long one, so afShortIndicator receives
    ''' the short group. The Boolean result passes straight through.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Get the calculated indicator values
        GetEntryFilterData = indGMMADIndicator(oIndicators, 0, oDP.NumRec, oDP.ArrClose, afShortIndicator, afLongIndicator)
        ' Tells the caller that the long and short arrays hold different values.
        bSeperateArrays = True
    End Function

#End Region

#Region " Indicator calculation "

    ''' <summary>
    ''' Returns the Function's default False from any early exit. The output arrays are only resized
    ''' after all twelve averages succeed, so on failure they are left untouched.
    ''' </summary>
    Friend Shared Function indGMMADIndicator(ByVal oIndicators As CIndicatorLibBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afGMMADIndS() As Single, ByRef afGMMADIndL() As Single) As Boolean

        Dim lRecCtr As Integer

        Dim afExpMovAvg3() As Single
        Dim afExpMovAvg5() As Single
        Dim afExpMovAvg8() As Single
        Dim afExpMovAvg10() As Single
        Dim afExpMovAvg12() As Single
        Dim afExpMovAvg15() As Single
        Dim afExpMovAvg30() As Single
        Dim afExpMovAvg35() As Single
        Dim afExpMovAvg40() As Single
        Dim afExpMovAvg45() As Single
        Dim afExpMovAvg50() As Single
        Dim afExpMovAvg60() As Single

        ' Verify parameters
        If lStartRec < 0 Or lNumRec <= 0 Then Exit Function
        If lStartRec + lNumRec - 1 < 0 Then Exit Function
        ' The last record asked for must exist in afClose. For example, lStartRec 0 with lNumRec
        ' 100 needs UBound(afClose) of at least 99.
        If lStartRec + lNumRec - 1 > UBound(afClose) Then Exit Function

        ' Calculate Indicator values

        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 60, afExpMovAvg60) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 3, afExpMovAvg3) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 5, afExpMovAvg5) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 8, afExpMovAvg8) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 10, afExpMovAvg10) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 12, afExpMovAvg12) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 15, afExpMovAvg15) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 30, afExpMovAvg30) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 35, afExpMovAvg35) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 40, afExpMovAvg40) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 45, afExpMovAvg45) Then Exit Function
        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 50, afExpMovAvg50) Then Exit Function

        ' Both arrays are sized up to the last record, so indexes below lStartRec also exist.
        ' Every entry starts at 0.
        ReDim afGMMADIndL(lStartRec + lNumRec - 1)
        ReDim afGMMADIndS(lStartRec + lNumRec - 1)
        ' Starts 60 records in, matching the longest average. With lStartRec 0 and lNumRec 100,
        ' records 60 to 99 are filled and 0 to 59 stay 0. If lNumRec is 60 or less, the loop never
        ' runs and the function still returns True with all zeros.
        For lRecCtr = lStartRec + 60 To lStartRec + lNumRec - 1
            ' Each bracket is a faster average minus a slower one. For example, with EMAs 10.5,
            ' 10.2, 10.0, 9.9, 9.8 and 9.6, the result is 0.3 + 0.1 + 0.2 = 0.6.
            afGMMADIndS(lRecCtr) = afExpMovAvg3(lRecCtr) - afExpMovAvg5(lRecCtr) + (afExpMovAvg8(lRecCtr) - afExpMovAvg10(lRecCtr)) + (afExpMovAvg12(lRecCtr) - afExpMovAvg15(lRecCtr))
            ' The same three spreads, built from the long averages. Within each pair the shorter
            ' period comes first.
            afGMMADIndL(lRecCtr) = afExpMovAvg30(lRecCtr) - afExpMovAvg35(lRecCtr) + (afExpMovAvg40(lRecCtr) - afExpMovAvg45(lRecCtr)) + (afExpMovAvg50(lRecCtr) - afExpMovAvg60(lRecCtr))
        Next lRecCtr

        Return True

    End Function

#End Region

End Class
