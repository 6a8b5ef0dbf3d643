' Measures how far six short exponential averages (3 to 15) sit above or below six long ones (30
' to 60). It then smooths that gap with a further average whose period is the single user
' parameter. The shared function indGMMAOscillator produces the raw gap. Plot averages it and
' draws both lines on the gap's own range. GetEntryFilterData returns only the raw gap, as one
' array used for both long and short.
Option Explicit On

Imports EldeLin
Imports System.Math

Public Class CGMMAOscilattor : Inherits CIndicatorBase

#Region " Class initialization "
    ''' <summary>
    ''' Defines one Period parameter with default 9. The display range runs from 3 to 100, and
    ''' optimization tries 3, 6, 9, 12 and 15.
    ''' </summary>
    Public Sub New()

        Dim aColor() As Drawing.Color = {Drawing.Color.Blue, Drawing.Color.Red}
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim asName(0) As String
        Dim aeType(0) As enuParamType

        asName(0) = "Period"
        aeType(0) = enuParamType.enuParamTypePeriod
        Dim afDefault() As Single = {9}
        Dim afStart() As Single = {3}
        Dim afEnd() As Single = {15}
        ' Stepping by 3 from 3 to 15 gives five optimization values.
        Dim afStep() As Single = {3}
        Dim abOptimized() As Boolean = {True}
        Dim afMin() As Single = {3}
        Dim afMax() As Single = {100}

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        MyBase.InitializeDescription("GMMA Oscillator", "GMMAOsc", "")
        MyBase.InitializeDisplaySettings(2, Nothing, aColor, aeStyle, Nothing)
        MyBase.InitializeParameters(1, asName, aeType, afDefault)
        MyBase.InitializeParameterDisplaySettings(afMin, afMax, Nothing, Nothing, Nothing, Nothing)
        MyBase.InitializeOptimization(afStart, afEnd, afStep, abOptimized)
    End Sub
#End Region

#Region " Indicator plotting "
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afGMMAOsc() As Single
        Dim afGMMAOscMA() As Single

        ' Verify parameters
        If oDP.NumRec <= 0 Then Exit Sub
        ' There must be at least as many records as the period. For example, a period of 9 needs
        ' NumRec of 9 or more.
        If oDP.NumRec < mafParamValue(0) Then Exit Sub

        With oDP
            If indGMMAOscillator(oIndicators, 0, .NumRec, .ArrClose, afGMMAOsc) Then
                ' CInt rounds the period to an Integer before use. The average starts at record
                ' 60, the oscillator's first value, so the zeros before it do not pull it to 0.
                If oIndicators.indExpMovAvg(60, .NumRec - 60, afGMMAOsc, CInt(mafParamValue(0)), afGMMAOscMA) Then
                    ' Both calls pass the oscillator as min and max, so the averaged line is drawn
                    ' on the oscillator's scale.
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afGMMAOsc, manLineColor(0), manLineStyle(0), manLineWidth(0), afGMMAOsc, afGMMAOsc)
                    oPlot.PlotFullIndicator(0, .NumRec - 1, afGMMAOscMA, manLineColor(1), manLineStyle(1), manLineWidth(1), afGMMAOsc, afGMMAOsc)
                    ' The auto scale also comes from the oscillator alone.
                    oPlot.PlotFullScaleAuto(afGMMAOsc, afGMMAOsc)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Returns False at once when there are no records, without calculating.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Verify parameters
        If oDP.NumRec <= 0 Then Return False
        ' Get the calculated indicator value
        GetEntryFilterData = indGMMAOscillator(oIndicators, 0, oDP.NumRec, oDP.ArrClose, afLongIndicator)
        ' Both outputs point to the same array, which is why bSeperateArrays is False below.
        If GetEntryFilterData Then afShortIndicator = afLongIndicator
        bSeperateArrays = False
    End Function

#End Region


#Region " Indicator calculation "
    ''' <summary>
    ''' Returns False from any early exit through the Function's default value.
    ''' </summary>
    Friend Shared Function indGMMAOscillator(ByVal oIndicators As CIndicatorLibBase, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afGMMAOsc() As Single) As Boolean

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

        Dim fRedLines As Single
        Dim fBlueLines As Single

        ' Verify parameters
        If lStartRec < 0 Or lNumRec <= 0 Then Exit Function
        If lStartRec + lNumRec - 1 < 0 Then Exit Function
        ' The last record asked for must exist in afClose.
        If lStartRec + lNumRec - 1 > UBound(afClose) Then Exit Function

        ' Indicator array
        ReDim afGMMAOsc(lStartRec + lNumRec - 1)

        ' Calculate Indicator values

        If Not oIndicators.indExpMovAvg(lStartRec, lNumRec, afClose, 60, afExpMovAvg60) Then Exit Function
        ' afGMMAOsc has already been resized above. If this or a later average fails, the caller
        ' gets False along with a zero-filled array.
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

        ' Starts at lStartRec + 60, the longest period. Records before that keep the 0 set by
        ' ReDim, and if lNumRec is 60 or less, every record does.
        For lRecCtr = lStartRec + 60 To lStartRec + lNumRec - 1
            ' The six short averages are simply added, not paired as in CGMMADInd.
            fBlueLines = afExpMovAvg3(lRecCtr) + afExpMovAvg5(lRecCtr) + afExpMovAvg8(lRecCtr) + afExpMovAvg10(lRecCtr) + afExpMovAvg12(lRecCtr) + afExpMovAvg15(lRecCtr)
            fRedLines = afExpMovAvg30(lRecCtr) + afExpMovAvg35(lRecCtr) + afExpMovAvg40(lRecCtr) + afExpMovAvg45(lRecCtr) + afExpMovAvg50(lRecCtr) + afExpMovAvg60(lRecCtr)
            ' For example, a blue sum of 61.2 and a red sum of 60.0 give 1.2. If the price has
            ' been flat long enough that all twelve averages equal 10, both sums are 60 and the
            ' value is 0.
            afGMMAOsc(lRecCtr) = fBlueLines - fRedLines
        Next lRecCtr

        Return True

    End Function
#End Region

End Class
