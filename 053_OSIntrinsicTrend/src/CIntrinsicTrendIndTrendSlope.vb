Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

''' <summary>
''' Entry-filter indicator giving the percentage change per bar of the trend centre line. It
''' restarts at zero on every trend flip.
''' </summary>
Public Class CIntrinsicTrendIndTrendSlope
    Inherits CIndicatorBase

    Public Sub New()
        ' Initialize indicator properties
        Const sINDICATOR_NAME As String = "Intrinsic Trend Slope"
        Const sINDICATOR_SHORT_NAME As String = "ITSL"
        Const sINDICATOR_DESCRIPTION As String = sINDICATOR_NAME

        Const nNUM_PLOTS As Integer = 2
        Dim asPlotNames() As String = New String() {"Long Line", "Short Line"}
        Dim aclrPlotColors() As Color = New Color() {Color.Green, Color.Red}
        Dim aenuPlotLineStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotLineWidths() As Short = New Short() {1, 1}

        Const sPARAM_1 As String = "Major Pivot Sense"
        ' Periods sits at position 1 in this indicator, so ParameterValue(1) supplies it.
        Const sPARAM_3 As String = "Periods"
        Const nNUM_PARAMETERS As Integer = 2
        Dim asParameterNames() As String = New String() {sPARAM_1, sPARAM_3}
        Dim aenuParameterTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afParameterDefaults() As Single = New Single() {5, 14}

        Dim afSuggestedMin() As Single = New Single() {0, 0}
        Dim afSuggestedMax() As Single = New Single() {10, 50}
        Dim afOptimMin() As Single = New Single() {0, 0}
        Dim afOptimMax() As Single = New Single() {10, 50}
        Dim afOptimStep() As Single = New Single() {1, 1}
        Dim abParameterOptim() As Boolean = New Boolean() {False, False}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        InitializeDescription(sINDICATOR_NAME, sINDICATOR_SHORT_NAME, sINDICATOR_DESCRIPTION)
        InitializeDisplaySettings(nNUM_PLOTS, asPlotNames, aclrPlotColors, aenuPlotLineStyles, anPlotLineWidths)
        InitializeParameters(nNUM_PARAMETERS, asParameterNames, aenuParameterTypes, afParameterDefaults)
        InitializeParameterDisplaySettings(afSuggestedMin, afSuggestedMax)
        InitializeOptimization(afOptimMin, afOptimMax, afOptimStep, abParameterOptim)
    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' Validates the parameters used for this indicator.
        ' -
        ' NOTE: Public interface (accessible from the GUI).
        '---------------------------------------------------------------------------------------------------

        If ParameterValue(0) > 0 And ParameterValue(1) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameters cannot be zero."
            Return False
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        '---------------------------------------------------------------------------------------------------
        '---------------------------------------------------------------------------------------------------
        ' Input:
        '   oDP                  -   Object that contains the price series.
        '   oIndicators          -   Collection of software and system indicators available for building
        '                            trading systems.
        '   oPlot                -   Object used for plotting.
        '---------------------------------------------------------------------------------------------------
        Dim abLong() As Boolean = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim afSlope() As Single = Nothing
        Dim anCross() As Integer = Nothing
        Dim anColor(0 To oDP.NumRec - 1) As Integer
        ' This array is never filled, so the separator line drawn from it lies at zero.
        Dim afZeroSeperator(0 To oDP.NumRec - 1) As Single
        Dim afLongSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim afShortSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim nStart As Integer
        Dim fUpperPlot As Single = 0.0
        Dim fLowerPlot As Single = 0.0
        Dim fMedian As Single
        Dim i As Integer

        Dim fMajorPivotSense As Single = ParameterValue(0)
        ' The minor pivot sense is fixed at zero for this indicator.
        Dim fMinorPivotSense As Single = 0.0

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return
        End If

        ' Calculate indicator
        If CalculateSlope(afCenter, abLong, CInt(ParameterValue(1)), afSlope) = False Then
            Return
        End If

        ' Calculate upper threshold value
        fMedian = 0
        ' Accumulates the absolute slope over all bars. The total is then divided by the NumRec - 1
        ' bars that carry a slope (bar 0 has none), so the zone is 5 times the mean slope.
        For i = 0 To oDP.NumRec - 1

            fMedian += Math.Abs(afSlope(i))
        Next i

        ' Set zone data
        fUpperPlot = 5 * fMedian / (oDP.NumRec - 1)
        ' The zone is symmetric around zero.
        fLowerPlot = -fUpperPlot
        For i = 0 To oDP.NumRec - 1

            afLongSeperatorZone(i) = fUpperPlot
            afShortSeperatorZone(i) = fLowerPlot
        Next i

        ' Set default base value
        nStart = 0

        ' The loop starts at 1 because each bar is compared with the previous one. Bar 0 keeps a
        ' zero slope and the default colour.
        For i = 1 To oDP.NumRec - 1
            ' Set the indicator color
            anColor(i) = CInt(IIf(abLong(i) = True, manLineColor(0), manLineColor(1)))

            ' A run is drawn on each trend flip, ending on the bar before it, so each run keeps
            ' one colour.
            If abLong(i) <> abLong(i - 1) Then
                ' Plot the indicator
                oPlot.PlotFullIndicatorWithColors(nStart, i - 1, afSlope, anColor, manLineStyle(0), manLineWidth(0), afShortSeperatorZone, afLongSeperatorZone)
                nStart = i
            End If
            If i = oDP.NumRec - 1 Then
                ' Draws the last open run, which no later flip would close.
                oPlot.PlotFullIndicatorWithColors(nStart, i, afSlope, anColor, manLineStyle(0), manLineWidth(0), afShortSeperatorZone, afLongSeperatorZone)
            End If
        Next i

        ' Plot separator line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroSeperator, Color.Black.ToArgb, enuLineStyle.enuLineStyleSolid, 1, afShortSeperatorZone, afLongSeperatorZone)
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' NOTE: Internal interface (NOT accessible from the GUI).
        '---------------------------------------------------------------------------------------------------
        Dim abLong() As Boolean = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim afSlope() As Single = Nothing
        Dim anCross() As Integer = Nothing
        Dim anColor(0 To oDP.NumRec - 1) As Integer

        Dim fMajorPivotSense As Single = ParameterValue(0)
        Dim fMinorPivotSense As Single = 0.0

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return False
        End If

        ' Calculate indicator
        If CalculateSlope(afCenter, abLong, CInt(ParameterValue(1)), afSlope) = False Then
            Return False
        End If

        ' Set indicator
        afLongIndicator = CType(afSlope.Clone, Single())
        afShortIndicator = CType(afSlope.Clone, Single())

        ' Set seperate array flag
        bSeperateArrays = False

        Return True
    End Function

    ''' <summary>
    ''' Always returns True once the loop completes. abLong must be at least as long as afCenter.
    ''' </summary>
    Private Function CalculateSlope(ByVal afCenter() As Single, _
                                    ByVal abLong() As Boolean, _
                                    ByVal nPeriods As Integer, _
                                    ByRef afSlope() As Single) As Boolean
        '-------------------------------------------------------------------------------------------
        ' Calculate the trend slope indicator.
        ' -
        ' Inputs:
        '   afCenter()  -   Input trend line.
        '   abLong()    -   Array of long/short trend boolean states.
        '   nPeriods    -   Periods to use in averaging function.
        ' -
        ' Outputs:
        '   afSlope()   -   Return new trend slope values.
        ' -
        ' Returns:
        '   True if successful, False otherwise.
        '-------------------------------------------------------------------------------------------
        Dim nLast As Integer = afCenter.Length - 1
        ' nBase starts at 0, so bars before the first flip measure from bar 0.
        Dim nBase As Integer
        Dim i As Integer

        ' Redim output slope array
        ReDim afSlope(0 To nLast)

        ' Run through all the periods
        For i = 1 To nLast

            ' There are three cases. A flip moves the base to this bar and restarts the slope at
            ' 0. More than nPeriods bars into a trend, a fixed nPeriods lookback is used.
            ' Otherwise the change is measured from the start of the trend.
            If abLong(i) <> abLong(i - 1) Then
                ' Reset base index on a change of trend
                nBase = i
                afSlope(i) = 0

            ElseIf (i - nBase) > nPeriods Then
                ' Set smoothing period
                afSlope(i) = 100 * (afCenter(i) - afCenter(i - nPeriods)) / (nPeriods * afCenter(i - nPeriods))
            Else
                ' Set base slope period relative to the beginning of the trend
                If afCenter(nBase) > 0 Then
                    ' Averages over the bars since the flip. A centre of 100 at the base and 103
                    ' three bars later gives 1 percent per bar. Here i - nBase is always at least
                    ' 1.
                    afSlope(i) = 100 * (afCenter(i) - afCenter(nBase)) / ((i - nBase) * afCenter(nBase))
                Else
                    ' A non-positive base centre yields 0 instead of a divided result.
                    afSlope(i) = 0
                End If
            End If
        Next i

        Return True
    End Function
End Class
