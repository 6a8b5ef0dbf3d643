' Draws a swing-based Fibonacci study. Highs, lows, closes and a Wilder volatility series feed a
' CPivots tracker bar by bar. Each confirmed pivot gets a line joining the newest high and low
' pivots, a label with the listed ratio nearest to the new leg over the one before it, and a tick
' at that ratio's price. PopulateFibs fills the shared ratio lists before the bar loop, because
' FindFibLevel and the right-edge projection both read them. After the loop, the last swing can be
' extended to the last bar with every listed level. The entry filter output carries only a floor
' value on each bar.
Imports System.Drawing

Public Class CIndHarmonicRetracement : Inherits EldeLin.CIndicatorBase

    ''' <summary>
    ''' Ratios kept in ascending order and rebuilt on each calculation; FindFibLevel and the
    ''' right-edge projection both depend on that order.
    ''' </summary>
    Private FibLevel As ArrayList
    ''' <summary>
    ''' Parallel to FibLevel: 1 for a major ratio and 2 for a minor one, used directly as the
    ''' display line index, so majors draw as Major Fib and minors as Minor Fib.
    ''' </summary>
    Private FibType As ArrayList
    ''' <summary>
    ''' Most negative finite Single, written to every bar of the entry filter arrays.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38
#Region " Indicator Setup "
    Public Sub New()
        MyBase.New()

        'set values for properties
        Dim asBaseDescription As String = "Pivot Points with displayed measurements"
        Dim asLineNames() As String = {"Pivot", "Major Fib", "Minor Fib", "Ratio"}

        Dim acolLineColors() As Color = {Color.Blue, Color.Blue, Color.Blue, Color.Black}
        Dim aenuLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleDash, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim asLineWidth() As Int16 = {1, 2, 1, 1}
        Dim asParams() As String = {"Sensitivity", "ATR Periods", "Use Minor Levels", "Plot Right Hand Levels"}
        Dim aenuParamTypes() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypePeriod, EldeLin.enuParamType.enuParamTypeBoolean, EldeLin.enuParamType.enuParamTypeBoolean}
        ' The two Boolean parameters are held as Single, -1 for on and 0 for off; any non-zero
        ' value reads back as True.
        Dim afDefaultParam() As Single = {2, 14, -1, -1}
        Dim afDefaultParamMin() As Single = {0, 2, -1, -1}
        Dim afDefaultParamMax() As Single = {10, 100, 0, 0}
        Dim afDefaultOptStart() As Single = {0, 2, -1, -1}
        Dim afDefaultOptStop() As Single = {10, 100, 0, 0}
        Dim afDefaultOptStep() As Single = {0.25, 1, 1, 1}
        Dim abDefaultOptimize() As Boolean = {True, False, False, False}

        'Call Base class procedures to setup the object
        MyBase.InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeCustomFilter)
        MyBase.InitializeDescription("Harmonic Retracement", "HRI", asBaseDescription)
        MyBase.InitializeDisplaySettings(4, asLineNames, acolLineColors, aenuLineStyle, asLineWidth)

        'set parameters and ranges and save default values
        MyBase.InitializeParameters(4, asParams, aenuParamTypes, afDefaultParam)
        MyBase.InitializeParameterDisplaySettings(afDefaultParamMin, afDefaultParamMax)
        MyBase.InitializeOptimization(afDefaultOptStart, afDefaultOptStop, afDefaultOptStep, abDefaultOptimize)

    End Sub
    ''' <summary>
    ''' Only sensitivity and ATR period are checked; a failure returns False with the message in
    ''' sErrorDescription.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If Me.ParameterValue(0) <= 0 Then
            sErrorDescription = "Sensitivity must be greater than zero"
            Return False
        ElseIf Me.ParameterValue(1) < 2 Then
            sErrorDescription = "Periods cannot be less than two."
            Return False
        Else
            Return True
        End If
    End Function
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        CalculateIndicator(oDP, oIndicators, ParameterValue(0), CInt(ParameterValue(1)), True, oPlot)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Every bar gets FLT_FLOOR, so the output holds no pivot or level data.
        ReDim afLongIndicator(oDP.NumRec - 1)
        Dim i As Integer

        For i = 0 To oDP.NumRec - 1
            afLongIndicator(i) = FLT_FLOOR
        Next i

        ' Arrays are references, so both outputs are the same array; bSeperateArrays is left as
        ' the caller passed it.
        afShortIndicator = afLongIndicator
        Return True

    End Function
#End Region

    Private Function CalculateIndicator(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal Sens As Single, ByVal ATR_Periods As Integer, ByVal bPlot As Boolean, ByRef oPlot As EldeLin.CSystemPlotExBase) As Boolean

        Dim apiv As CPivots
        Dim afp(oDP.NumRec - 1) As Single
        Dim afpNewClose As Single

        Dim nExtremeBar As Integer
        Dim nExtremeValue As Single
        Dim nar As Single

        Dim Atr() As Single
        Dim afclose() As Single
        Dim afHigh() As Single
        Dim afLow() As Single

        Dim nFibs As Integer

        afClose = oDP.ArrClose
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow

        Dim bPlotRHS As Boolean = mafParamValue(3)
        Dim ExtremeMR As Single
        Dim fib As Single
        Dim nPivots As Integer = 0
        Dim nBar As Integer

        Call oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afclose, ATR_Periods, Atr)

        ' Parameter 2 decides whether the minor ratios are included.
        PopulateFibs(mafParamValue(2))

        ' The constructor reads bars 0 and 1, so at least two bars are needed; bar 0 is passed on
        ' its own and the loop starts at bar 1.
        apiv = New CPivots(afHigh, afLow, afclose, 0, Sens)
        afp(0) = apiv.bCalculatePivots(afHigh, afLow, afclose, Atr, 0)

        For nBar = 1 To oDP.NumRec - 1

            afp(nBar) = apiv.bCalculatePivots(afHigh, afLow, afclose, Atr, nBar)

            ' A positive return means CPivots has just stored a new low in afLowPivot(0) and now
            ' follows a rise, so the leg drawn here runs from the newest high pivot down to that
            ' low.
            If afp(nBar) > 0 Then ' new high pivot

                If bPlot Then
                    oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), apiv.anLowBar(0), apiv.afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    ' The first three pivot events are only counted; by the fourth, index 1 on
                    ' both sides holds real pivots rather than the constructor's seed values.
                    If nPivots > 2 Then
                        Call LocateText(apiv.anHighBar(0), apiv.anLowBar(0), afHigh, afLow, 2.5 * Atr(nBar), nExtremeBar, nExtremeValue)
                        ' The new down leg over the prior up leg, snapped to a listed level: low1
                        ' 100, high0 120 and low0 108 give 12 / 20 = 0.6, which is returned as
                        ' 0.618.
                        fib = FindFibLevel(apiv.afLowPivot(1), apiv.afHighPivot(0), apiv.afLowPivot(0))
                        oPlot.PlotPriceText(nExtremeBar, nExtremeValue, fib, 0.0F, 0.0F, manLineColor(3))
                        ' Tick spanning one bar either side of the new low at the exact level
                        ' price: with the numbers above, 120 - 0.618 * 20 = 107.64.
                        oPlot.PlotPriceLine(apiv.anLowBar(0) - 1, apiv.afHighPivot(0) - fib * (apiv.afHighPivot(0) - apiv.afLowPivot(1)), apiv.anLowBar(0) + 1, apiv.afHighPivot(0) - fib * (apiv.afHighPivot(0) - apiv.afLowPivot(1)), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If
                End If
                nPivots = nPivots + 1
            ElseIf afp(nBar) < 0 Then ' new low pivot

                If bPlot Then
                    oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), apiv.anLowBar(0), apiv.afLowPivot(0), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    If nPivots > 2 Then
                        Call LocateText(apiv.anHighBar(0), apiv.anLowBar(0), afHigh, afLow, 2.5 * Atr(nBar), nExtremeBar, nExtremeValue)
                        ' Mirror case: a negative return means a new high was stored. The ratio is
                        ' the up leg from low0 to high0 over the prior down leg from high1 to
                        ' low0, and the tick is measured up from low0.
                        fib = FindFibLevel(apiv.afHighPivot(1), apiv.afLowPivot(0), apiv.afHighPivot(0))
                        oPlot.PlotPriceText(nExtremeBar, nExtremeValue, fib, 0.0F, 0.0F, manLineColor(3))
                        oPlot.PlotPriceLine(apiv.anHighBar(0) - 1, apiv.afLowPivot(0) + fib * (apiv.afHighPivot(1) - apiv.afLowPivot(0)), apiv.anHighBar(0) + 1, apiv.afLowPivot(0) + fib * (apiv.afHighPivot(1) - apiv.afLowPivot(0)), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If
                End If
                nPivots = nPivots + 1

            End If

        Next nBar


        ' Only the newest stored high and low are projected; the swing still being followed inside
        ' CPivots is left out.
        If bPlot And bPlotRHS Then

            ' The newest pivot is a low, so levels run upward from it, with 0 at the low and 1 at
            ' the high; with low 100 and high 120, 0.618 lands at 112.36 and 1.618 at 132.36.
            If apiv.anLowBar(0) > apiv.anHighBar(0) Then
                oPlot.PlotPriceLine(apiv.anLowBar(0), apiv.afLowPivot(0), oDP.NumRec - 1, apiv.afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceText(oDP.NumRec - 1, apiv.afLowPivot(0), 0, 0.0F, 0.0F, manLineColor(3))
                oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), oDP.NumRec - 1, apiv.afHighPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceText(oDP.NumRec - 1, apiv.afHighPivot(0), 1, 0.0F, 0.0F, manLineColor(3))
                For i As Integer = 0 To FibLevel.Count - 1
                    nar = apiv.afLowPivot(0) + CSng(FibLevel(i)) * (apiv.afHighPivot(0) - apiv.afLowPivot(0))
                    oPlot.PlotPriceLine(apiv.anLowBar(0), nar, oDP.NumRec - 1, nar, manLineColor(FibType(i)), manLineStyle(FibType(i)), manLineWidth(FibType(i)))
                    oPlot.PlotPriceText(oDP.NumRec - 1, nar, FibLevel(i), 0.0F, 0.0F, manLineColor(3))
                Next i

            Else
                oPlot.PlotPriceLine(apiv.anHighBar(0), apiv.afHighPivot(0), oDP.NumRec - 1, apiv.afHighPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceText(oDP.NumRec - 1, apiv.afHighPivot(0), 0, 0.0F, 0.0F, manLineColor(3))
                oPlot.PlotPriceLine(apiv.anLowBar(0), apiv.afLowPivot(0), oDP.NumRec - 1, apiv.afLowPivot(0), manLineColor(1), manLineStyle(1), manLineWidth(1))
                oPlot.PlotPriceText(oDP.NumRec - 1, apiv.afLowPivot(0), 1, 0.0F, 0.0F, manLineColor(3))
                For i As Integer = 0 To FibLevel.Count - 1
                    ' The newest pivot is a high, so levels run down from it: high 120, low 100
                    ' and 0.618 give 107.64.
                    nar = apiv.afHighPivot(0) - CSng(FibLevel(i)) * (apiv.afHighPivot(0) - apiv.afLowPivot(0))
                    oPlot.PlotPriceLine(apiv.anHighBar(0), nar, oDP.NumRec - 1, nar, manLineColor(FibType(i)), manLineStyle(FibType(i)), manLineWidth(FibType(i)))
                    oPlot.PlotPriceText(oDP.NumRec - 1, nar, FibLevel(i), 0.0F, 0.0F, manLineColor(3))
                Next i
            End If
        End If

        apiv = Nothing

        Return True

    End Function

    ''' <summary>
    ''' Places a label beside the midpoint of the line from the high at HighX to the low at LowX,
    ''' fOffset away on the side opposite that midpoint bar's high.
    ''' </summary>
    Private Sub LocateText(ByVal HighX As Integer, _
                ByVal LowX As Integer, ByVal afHigh() As Single, _
                ByVal afLow() As Single, ByVal fOffset As Single, _
                ByRef TextX As Integer, ByRef TextY As Single)

        TextX = CInt((HighX + LowX) / 2)
        Dim fgradient As Single = (afHigh(HighX) - afLow(LowX)) / (HighX - LowX)
        ' High 120 at bar 10 and low 100 at bar 20 give a slope of -2 and a line value of 110 at
        ' bar 15; a bar-15 high of 112 puts the label at 110 minus fOffset. CInt rounds halves to
        ' even, so bars 3 and 6 give a midpoint of 4.
        Dim fTextOnLine As Single = fgradient * (TextX - HighX) + afHigh(HighX)
        If afHigh(TextX) > fTextOnLine Then
            TextY = fTextOnLine - fOffset
        Else
            TextY = fTextOnLine + fOffset
        End If

    End Sub

    ''' <summary>
    ''' Returns the listed ratio nearest to |B - C| / |A - B|. Because FibLevel is ascending, the
    ''' distance falls then rises, so the first level closer than its successor is the nearest. A
    ''' tie goes to the higher level, and a ratio above every level, or an infinite or NaN ratio
    ''' when A equals B, gets the last level.
    ''' </summary>
    Private Function FindFibLevel(ByVal A As Single, ByVal B As Single, ByVal C As Single) As Single

        Dim fRatio As Single
        Dim i As Integer

        fRatio = Math.Abs(B - C) / Math.Abs(A - B)

        For i = 0 To FibLevel.Count - 2
            If Math.Abs(fRatio - CSng(FibLevel(i))) < Math.Abs(fRatio - CSng(FibLevel(i + 1))) Then Return FibLevel(i)
        Next i
        Return FibLevel(FibLevel.Count - 1)

    End Function

    ''' <summary>
    ''' Eight majors are always added, and six minors only when bUseMinors is True; the minors sit
    ''' between the majors so the list stays ascending.
    ''' </summary>
    Private Sub PopulateFibs(ByVal bUseMinors As Boolean)

        FibLevel = New ArrayList
        FibType = New ArrayList

        FibLevel.Add(0.380)
        FibType.Add(1)
        FibLevel.Add(0.5)
        FibType.Add(1)
        FibLevel.Add(0.618)
        FibType.Add(1)
        If bUseMinors Then
            FibLevel.Add(0.789)
            FibType.Add(2)
        End If
        If bUseMinors Then
            FibLevel.Add(0.886)
            FibType.Add(2)
        End If
        FibLevel.Add(1)
        FibType.Add(1)
        If bUseMinors Then
            FibLevel.Add(1.13)
            FibType.Add(2)
        End If
        If bUseMinors Then
            FibLevel.Add(1.27)
            FibType.Add(2)
        End If
        FibLevel.Add(1.618)
        FibType.Add(1)
        FibLevel.Add(2)
        FibType.Add(1)
        If bUseMinors Then
            FibLevel.Add(2.24)
            FibType.Add(2)
        End If
        FibLevel.Add(2.618)
        FibType.Add(1)
        If bUseMinors Then
            FibLevel.Add(3)
            FibType.Add(2)
        End If
        FibLevel.Add(3.618)
        FibType.Add(1)

    End Sub

End Class
