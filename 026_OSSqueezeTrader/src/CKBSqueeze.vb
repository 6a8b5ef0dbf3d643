' Builds the squeeze indicator from Bollinger Bands, a Keltner Channel and a momentum series that
' is smoothed by a simple moving average and shifted so its centre line is zero. Plot and
' GetEntryFilterData both route through KBSqueeze. Plot draws a coloured momentum histogram with
' squeeze dots, and GetEntryFilterData hands the shifted momentum back as an entry filter. The
' series indices 0 to 5 registered in the constructor are the ArrLineColor indices that KBSqueeze
' reads.
Imports System.Drawing
Imports System.Math
Imports EldeLin

Public Class CKBSqueeze
    Inherits CIndicatorBase

    Public Sub New()

        Dim sSource As String = "KB Squeeze indicator"

        ' The series arrays are parallel, so index i of each one describes series i. Changing the
        ' series count means extending all four arrays together.
        Dim serChartNames() As String = {"Squeeze On", "Squeeze Off", "MomPosRising", "MomPosDeclining", "MomNegRising", "MomNegDeclining"}
        Dim serColors() As Color = {Color.Red, Color.Green, Color.Turquoise, Color.Blue, Color.Yellow, Color.Red}
        Dim serLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim serLineWidths() As Short = {1, 1, 3, 3, 3, 3}

        Dim sParamNames() As String = {"BB Periods", "BB Width", "KC Periods", "KC ATR Periods", "KC Width", "Momentum Periods", "Momentum SMA"}
        Dim nParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        Dim serParmDefaults() As Single = {20.0, 2.0, 20.0, 10.0, 2.0, 20.0, 1.0}
        Dim serMinParms() As Single = {2.0, 0.0, 2.0, 2.0, 0.0, 2.0, 1.0}
        Dim serMaxParms() As Single = {100.0, 10.0, 100.0, 100.0, 10.0, 100.0, 100.0}
        Dim serParmSteps() As Single = {2.0, 0.0, 2.0, 2.0, 0.0, 2.0, 1.0}
        Dim serOptimizeStarts() As Single = {100.0, 10.0, 100.0, 100.0, 10.0, 100.0, 100.0}
        Dim serOptimizeEnds() As Single = {10.0, 1.0, 10.0, 10.0, 1.0, 10.0, 10.0}
        Dim anOptimizeParmSteps() As Boolean = {False, False, False, False, False, False, False}

        MyBase.SeparateArrays = False
        Call MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)
        Call MyBase.InitializeDescription("KB Squeeze", "KB Squeeze", sSource)
        Call MyBase.InitializeDisplaySettings(serChartNames.Length, serChartNames, serColors, serLineStyles, serLineWidths)
        Call MyBase.InitializeParameters(sParamNames.Length, sParamNames, nParamTypes, serParmDefaults)
        Call MyBase.InitializeParameterDisplaySettings(serMinParms, serMaxParms)
        Call MyBase.InitializeOptimization(serParmSteps, serOptimizeStarts, serOptimizeEnds, anOptimizeParmSteps)

    End Sub

    ''' <summary>
    ''' Checks lower bounds only: period counts must be at least 1 and widths at least 0, so a width
    ''' of 0 passes. The first failing check sets the message and returns.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If (Me.ParameterValue(0) < 1) Then
            sErrorDescription = "Invalid BB Periods"
            Return False
        End If

        If (Me.ParameterValue(1) < 0) Then
            sErrorDescription = "Invalid BB Width"
            Return False
        End If

        If (Me.ParameterValue(2) < 1) Then
            sErrorDescription = "Invalid KC Periods"
            Return False
        End If

        If (Me.ParameterValue(3) < 1) Then
            sErrorDescription = "Invalid KC ATR Periods"
            Return False
        End If

        If (Me.ParameterValue(4) < 0) Then
            sErrorDescription = "Invalid KC Width"
            Return False
        End If

        If (Me.ParameterValue(5) < 1) Then
            sErrorDescription = "Invalid Momentum Periods"
            Return False
        End If

        If (Me.ParameterValue(6) < 1) Then
            sErrorDescription = "Invalid Momentum SMA"
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        ' The band and momentum outputs are passed as Nothing, so they land in temporaries; only
        ' the drawing is wanted here.
        Call KBSqueeze(oDP, oIndicators, Nothing, Nothing, Nothing, Nothing, Nothing, oPlot, True)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afMomentumSMA() As Single = Nothing
        ' Long and short filters share the one shifted momentum array, where a positive value
        ' means momentum above its centre line.
        bSeperateArrays = False

        If KBSqueeze(oDP, oIndicators, Nothing, Nothing, Nothing, Nothing, afMomentumSMA, Nothing, False) = False Then Return False

        afLongIndicator = afMomentumSMA
        afShortIndicator = afMomentumSMA
        Return True

    End Function

    ''' <summary>
    ''' Works in stages: bands, then momentum and its average, then a colour per bar, then
    ''' zero-clamped bounds for drawing. The five array arguments are ByRef outputs, and a False
    ''' return from any library call stops the run at that point.
    ''' </summary>
    Public Function KBSqueeze(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afBolUp() As Single, ByRef afBolDown() As Single, ByRef afKCUp() As Single, ByRef afKCDown() As Single, ByRef afMomentumSMA() As Single, ByVal oPlot As CSystemPlotExBase, ByVal bPlot As Boolean) As Boolean
        Dim afDailyRange() As Single = Nothing
        Dim afRolAvgDayRange() As Single = Nothing
        Dim afMomentum() As Single = Nothing
        Dim alColorMom() As Integer
        Dim alColorMomSq() As Integer
        Dim afMomH() As Single, afMomL() As Single
        Dim i, lMomPer, lMomSMA As Integer

        If oIndicators.indBollingerBands(0, oDP.NumRec, oDP.ArrClose, ParameterValue(0), ParameterValue(1), _
                                            afBolUp, afDailyRange, afRolAvgDayRange, afBolDown) = False Then Return False

        If oIndicators.indKeltnerChannelClassic(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, ParameterValue(2), ParameterValue(3), _
                                                    ParameterValue(4), afKCUp, afKCDown) = False Then Return False

        lMomPer = ParameterValue(5)
        If oIndicators.indMomentum(0, oDP.NumRec, oDP.ArrClose, lMomPer, afMomentum) = False Then Return False
        lMomSMA = ParameterValue(6)
        ' Momentum is averaged from bar lMomPer over the NumRec - lMomPer bars after it, so the
        ' first full average sits at lMomPer + lMomSMA - 1. With the defaults 20 and 1 that is bar
        ' 20.
        If oIndicators.indSimpleMovAvg(lMomPer, oDP.NumRec - lMomPer, afMomentum, lMomSMA, afMomentumSMA) = False Then Return False
        ' Recenters momentum on zero in place on the bars the average covers, for example 102.5
        ' becomes 2.5. Callers receiving afMomentumSMA get the shifted values.
        For i = lMomPer + lMomSMA - 1 To oDP.NumRec - 1
            afMomentumSMA(i) = afMomentumSMA(i) - 100
        Next i

        ReDim alColorMom(oDP.NumRec - 1)
        ReDim alColorMomSq(oDP.NumRec - 1)
        ReDim afMomL(oDP.NumRec - 1)
        ReDim afMomH(oDP.NumRec - 1)

        ' The start must be at least 1 for the afMomentumSMA(i - 1) read, which ValidParameters
        ' enforces. Bars before KC Periods keep color 0.
        For i = ParameterValue(2) To oDP.NumRec - 1
            ' Colour index 0 marks the Bollinger Band inside the Keltner Channel on at least one
            ' side; otherwise the bar gets index 1. For example, a BB upper of 105 under a KC
            ' upper of 106 gives index 0 whatever the lower bands do.
            If (afBolUp(i) < afKCUp(i) Or afBolDown(i) > afKCDown(i)) Then
                alColorMomSq(i) = ArrLineColor(0)
            Else
                alColorMomSq(i) = ArrLineColor(1)
            End If

            ' Sign and slope pick the histogram colour: at or above zero and not falling is index
            ' 2, and falling is 3; below zero and not falling is 4, and falling is 5. Example: 2.5
            ' after 1.0 gives 2, and -1.2 after -0.8 gives 5.
            If afMomentumSMA(i) >= 0.0 Then
                If afMomentumSMA(i) >= afMomentumSMA(i - 1) Then
                    alColorMom(i) = ArrLineColor(2)
                Else
                    alColorMom(i) = ArrLineColor(3)
                End If
            Else
                If afMomentumSMA(i) >= afMomentumSMA(i - 1) Then
                    alColorMom(i) = ArrLineColor(4)
                Else
                    alColorMom(i) = ArrLineColor(5)
                End If
            End If

        Next i

        ' Each value is split into a bound at or below zero and a bound at or above it, so 2.5
        ' gives 0 and 2.5, and -1.2 gives -1.2 and 0. The histogram, the auto scale and the dots
        ' all use these extents.
        For i = 0 To oDP.NumRec - 1
            afMomL(i) = Min(0.0, afMomentumSMA(i))
            afMomH(i) = Max(0.0, afMomentumSMA(i))
        Next i

        ' GetEntryFilterData passes False with no plot object, so nothing is drawn on that path.
        If bPlot Then
            Call oPlot.PlotFullHistogramWithColors(0, oDP.NumRec - 1, 0, afMomentumSMA, alColorMom, LineStyle(2), LineWidth(2), afMomL, afMomH)
            Call oPlot.PlotFullScaleAuto(afMomL, afMomH)
            Call oPlot.PlotFullDotsWithColors(0, oDP.NumRec - 1, 0, alColorMomSq, 1, afMomL, afMomH)
        End If

        Return True

    End Function

End Class
