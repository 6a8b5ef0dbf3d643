' Measures trend strength as a 0–100 score of where the close sits relative to the intrinsic
' trend's center line. Plot and GetEntryFilterData both call
' CIntrinsicTrendBase.CalculateIndicator first. They then pass its afCenter and abLong, together
' with the close prices and the Periods parameter, to CalculateStrength. CalculateStrength keeps
' two exponential averages, of closes above and below the center, restarts them at every change of
' direction, and reports the share held by the side matching the current trend. Plot draws this as
' direction-colored histogram segments around 50, and GetEntryFilterData returns copies of the
' values.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CIntrinsicTrendIndStrength
    Inherits CIndicatorBase

    Public Sub New()
        ' Initialize indicator properties
        Const sINDICATOR_NAME As String = "Intrinsic Trend Strength"
        Const sINDICATOR_SHORT_NAME As String = "ITST"
        Const sINDICATOR_DESCRIPTION As String = sINDICATOR_NAME

        Const nNUM_PLOTS As Integer = 2
        Dim asPlotNames() As String = New String() {"Long Line", "Short Line"}
        Dim aclrPlotColors() As Color = New Color() {Color.Green, Color.Red}
        Dim aenuPlotLineStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotLineWidths() As Short = New Short() {1, 1}

        Const sPARAM_1 As String = "Major Pivot Sense"
        ' This is index 1. It is converted with CInt, which rounds a fractional value to the
        ' nearest integer with halves going to the even neighbour, and is then used as the
        ' averaging length in CalculateStrength. Its default is 14.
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

    ''' <summary>
    ''' Only Periods (index 1) is checked here and it must be at least 2; Major Pivot Sense is not
    ''' validated. A value of 1 sets the message and returns False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' Validates the parameters used for this indicator.
        ' -
        ' NOTE: Public interface (accessible from the GUI).
        '---------------------------------------------------------------------------------------------------

        If ParameterValue(1) >= 2 Then
            Return True
        Else
            sErrorDescription = "Periods cannot be less than two."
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
        Dim afStrength() As Single = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim anCross() As Integer = Nothing
        Dim anColor(0 To oDP.NumRec - 1) As Integer
        Dim afLongSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim afZeroSeperator(0 To oDP.NumRec - 1) As Single
        Dim afShortSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim nStart As Integer

        Dim fMajorPivotSense As Single = ParameterValue(0)
        ' The minor pivot sense is held at 0, as in the Smoothness indicator.
        Dim fMinorPivotSense As Single = 0.0

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return
        End If

        ' Calculate indicator
        If CalculateStrength(afCenter, abLong, oDP.ArrClose, CInt(ParameterValue(1)), afStrength) = False Then
            ' If the strength step fails, nothing is drawn.
            Return
        End If

        ' Set default plot values
        Dim i As Integer
        ' The band runs from 0 to 100, the range of the strength ratio. The separator line sits at
        ' 50, the value written on each change of trend.
        Dim nLast As Integer = oDP.NumRec - 1
        For i = 0 To nLast

            afLongSeperatorZone(i) = 100
            afShortSeperatorZone(i) = 0
            afZeroSeperator(i) = 50
        Next i

        ' Set the indicator color
        nStart = 0
        ' A histogram is drawn for each run of equal abLong values when the direction flips, and
        ' the open run is drawn at the last bar. Bars take the color of slot 0 when long and slot
        ' 1 when short.
        For i = 1 To oDP.NumRec - 1

            anColor(i) = CInt(IIf(abLong(i) = True, manLineColor(0), manLineColor(1)))

            If abLong(i) <> abLong(i - 1) Then
                ' Plot the indicator
                oPlot.PlotFullHistogramWithColors(nStart, i - 1, 50, afStrength, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
                nStart = i
            End If
            If i = oDP.NumRec - 1 Then
                ' The 50 passed here matches the separator line value.
                oPlot.PlotFullHistogramWithColors(nStart, i, 50, afStrength, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
            End If
        Next i

        ' Plot separator line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroSeperator, Color.Black.ToArgb, enuLineStyle.enuLineStyleSolid, 1, afLongSeperatorZone, afShortSeperatorZone)
    End Sub

    ''' <summary>
    ''' Computes the same values as Plot without drawing. It returns False at the first failed step
    ''' and leaves the ByRef outputs as passed.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' NOTE: Internal interface (NOT accessible from the GUI).
        '---------------------------------------------------------------------------------------------------
        Dim abLong() As Boolean = Nothing
        Dim afStrength() As Single = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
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
        If CalculateStrength(afCenter, abLong, oDP.ArrClose, CInt(ParameterValue(1)), afStrength) = False Then
            Return False
        End If

        ' Set indicator
        afLongIndicator = CType(afStrength.Clone, Single())
        ' Independent copies of one array go to both outputs, so bSeperateArrays is set False.
        afShortIndicator = CType(afStrength.Clone, Single())

        ' Set seperate array flag
        bSeperateArrays = False

        Return True
    End Function

    ''' <summary>
    ''' Output length is taken from afCenter, so abLong and afClose must cover the same bar indices.
    ''' fFactor is the EMA weight 2/(n + 1): 14 periods give about 0.133, so each new bar
    ''' contributes 13.3% and the previous average 86.7%. Bar 0 is never computed and stays 0.
    ''' </summary>
    Private Function CalculateStrength(ByVal afCenter() As Single, _
                                       ByVal abLong() As Boolean, _
                                       ByVal afClose() As Single, _
                                       ByVal nPeriods As Integer, _
                                       ByRef afStrength() As Single) As Boolean
        '-------------------------------------------------------------------------------------------
        ' Calculate the trend strength.
        ' -
        ' Inputs:
        '   afCenter()      -   Input trend center line.
        '   abLong()        -   Array of long/short trend boolean states.
        '   afClose()       -   Input close prices.
        '   nPeriods        -   Periods to use in averaging function.
        ' -
        ' Outputs:
        '   afStrength()    -   Trend strength values.
        ' -
        ' Returns:
        '   True if successful, False otherwise.
        '-------------------------------------------------------------------------------------------
        Dim fLongSum As Single
        Dim fShortSum As Single
        Dim fFactor As Single
        Dim i As Integer
        Dim nLast As Integer = afCenter.Length - 1

        ' Redim output arrays
        ReDim afStrength(0 To nLast)

        ' Pre-calculate smoothing factor
        fFactor = CSng(2 / (nPeriods + 1))

        ' Run through all the periods
        For i = 1 To nLast

            ' Test for a change of trend
            If abLong(i) <> abLong(i - 1) Then
                ' Re-entry
                fLongSum = Math.Max(0, afClose(i) - afCenter(i))
                ' On a change of direction both averages restart from the current bar alone. For
                ' example, with close 102 and center 100 the long sum is 2 and the short sum 0.
                ' Before the first change, both sums start from their default of 0.
                fShortSum = Math.Max(0, afCenter(i) - afClose(i))
                ' The first bar of each trend is reported as the neutral 50, whatever the sums
                ' hold.
                afStrength(i) = 50

            ElseIf abLong(i) = True Then
                ' Long direction
                fLongSum = fFactor * Math.Max(0, afClose(i) - afCenter(i)) + (1 - fFactor) * fLongSum
                ' Both sides are updated on every bar, whichever trend is active. Continuing the
                ' example with close 99 and center 100: long = 0.867·2 ≈ 1.733 and short = 0.133·1
                ' ≈ 0.133.
                fShortSum = fFactor * Math.Max(0, afCenter(i) - afClose(i)) + (1 - fFactor) * fShortSum
                ' This is the long side's share of the total, here 100·1.733/1.867 ≈ 92.9. If both
                ' sums are 0, as when every close since the reset equals the center, Single
                ' division gives 0/0 = NaN rather than raising an error.
                afStrength(i) = 100 * fLongSum / (fShortSum + fLongSum)

            Else
                ' Short direction
                fLongSum = fFactor * Math.Max(0, afClose(i) - afCenter(i)) + (1 - fFactor) * fLongSum
                fShortSum = fFactor * Math.Max(0, afCenter(i) - afClose(i)) + (1 - fFactor) * fShortSum
                ' This mirrors the long case with the short side's share, so a steady downtrend
                ' also scores near 100. The histogram color, not the value, carries the direction.
                afStrength(i) = 100 * fShortSum / (fShortSum + fLongSum)
            End If
        Next i

        ' No path returns False.
        Return True
    End Function
End Class
