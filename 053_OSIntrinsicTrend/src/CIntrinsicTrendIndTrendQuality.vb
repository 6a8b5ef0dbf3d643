' Scores trend quality from 0 to 100 by how consistently the close stays on the trend's side of
' the intrinsic trend channel: above the lower line in a long trend, below the upper line in a
' short one. Plot and GetEntryFilterData both run CIntrinsicTrendBase.CalculateIndicator first,
' using the Bandwidth parameter as minor pivot sense. They then hand afUpper, afLower, abLong, the
' closes and Periods to CalculateQuality. That function keeps two exponential averages of the
' distances from the active channel line and restarts them whenever the direction flips. Plot
' draws the scores as colored histogram runs around 50, and GetEntryFilterData returns copies of
' them.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CIntrinsicTrendIndTrendQuality
    Inherits CIndicatorBase

    Public Sub New()
        ' Initialize indicator properties
        Const sINDICATOR_NAME As String = "Intrinsic Trend Quality"
        Const sINDICATOR_SHORT_NAME As String = "ITQ"
        Const sINDICATOR_DESCRIPTION As String = sINDICATOR_NAME

        Const nNUM_PLOTS As Integer = 2
        Dim asPlotNames() As String = New String() {"Long Line", "Short Line"}
        Dim aclrPlotColors() As Color = New Color() {Color.Green, Color.Red}
        Dim aenuPlotLineStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotLineWidths() As Short = New Short() {1, 1}

        Const sPARAM_1 As String = "Major Pivot Sense"
        ' Read as index 1 and passed to the base calculation as the minor pivot sense. Its default
        ' is 2 and its suggested range is 0 to 5.
        Const sPARAM_2 As String = "Bandwidth"
        Const sPARAM_3 As String = "Periods"
        Const nNUM_PARAMETERS As Integer = 3
        Dim asParameterNames() As String = New String() {sPARAM_1, sPARAM_2, sPARAM_3}
        Dim aenuParameterTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afParameterDefaults() As Single = New Single() {5, 2, 14}

        Dim afSuggestedMin() As Single = New Single() {0, 0, 0}
        Dim afSuggestedMax() As Single = New Single() {10, 5, 50}
        Dim afOptimMin() As Single = New Single() {0, 0, 0}
        Dim afOptimMax() As Single = New Single() {10, 5, 50}
        Dim afOptimStep() As Single = New Single() {1, 1, 1}
        Dim abParameterOptim() As Boolean = New Boolean() {False, False, False}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        InitializeDescription(sINDICATOR_NAME, sINDICATOR_SHORT_NAME, sINDICATOR_DESCRIPTION)
        InitializeDisplaySettings(nNUM_PLOTS, asPlotNames, aclrPlotColors, aenuPlotLineStyles, anPlotLineWidths)
        InitializeParameters(nNUM_PARAMETERS, asParameterNames, aenuParameterTypes, afParameterDefaults)
        InitializeParameterDisplaySettings(afSuggestedMin, afSuggestedMax)
        InitializeOptimization(afOptimMin, afOptimMax, afOptimStep, abParameterOptim)
    End Sub

    ''' <summary>
    ''' Only Periods (index 2) is checked and it must be at least 2; Major Pivot Sense and Bandwidth
    ''' are accepted unchecked.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' Validates the parameters used for this indicator.
        ' -
        ' NOTE: Public interface (accessible from the GUI).
        '---------------------------------------------------------------------------------------------------

        If ParameterValue(2) >= 2 Then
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
        Dim afQuality() As Single = Nothing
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
        Dim n As Integer
        Dim i As Integer

        Dim fMajorPivotSense As Single = ParameterValue(0)
        ' The Smoothness, Strength and Slope indicators hold the minor pivot sense at 0, but this
        ' one takes it from the Bandwidth parameter.
        Dim fMinorPivotSense As Single = ParameterValue(1)

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return
        End If

        ' Calculate indicator
        If CalculateQuality(afUpper, afLower, abLong, oDP.ArrClose, CInt(ParameterValue(2)), afQuality) = False Then
            ' If the quality step fails, no plot is drawn.
            Return
        End If

        ' Set zone data
        For n = 0 To oDP.NumRec - 1

            ' Sets a constant band from 0 to 100 with the separator at 50. This matches the range
            ' of the quality ratio and the value written on each trend change.
            afLongSeperatorZone(n) = 100
            afShortSeperatorZone(n) = 0
            afZeroSeperator(n) = 50
        Next n

        ' Set the indicator color
        nStart = 0
        ' A histogram segment is drawn for each run of equal direction: at a flip, the run ending
        ' at i − 1 is drawn and i starts the next one. Example: with abLong = F, F, T, T, at i = 2
        ' bars 0–1 are drawn, and at i = 3 the final check draws bars 2–3.
        For i = 1 To oDP.NumRec - 1

            anColor(i) = CInt(IIf(abLong(i) = True, manLineColor(0), manLineColor(1)))

            If abLong(i) <> abLong(i - 1) Then
                ' Plot the indicator
                oPlot.PlotFullHistogramWithColors(nStart, i - 1, 50, afQuality, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
                nStart = i
            End If
            If i = oDP.NumRec - 1 Then
                ' The 50 passed here matches the separator line value.
                oPlot.PlotFullHistogramWithColors(nStart, i, 50, afQuality, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
            End If
        Next i

        ' Plot separator line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroSeperator, Color.Black.ToArgb, enuLineStyle.enuLineStyleSolid, 1, afLongSeperatorZone, afShortSeperatorZone)
    End Sub

    ''' <summary>
    ''' Runs the same two steps as Plot with no drawing. A failed step returns False and leaves the
    ''' ByRef outputs untouched.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' NOTE: Internal interface (NOT accessible from the GUI).
        '---------------------------------------------------------------------------------------------------
        Dim abLong() As Boolean = Nothing
        Dim afQuality() As Single = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim anCross() As Integer = Nothing
        Dim anColor(0 To oDP.NumRec - 1) As Integer

        Dim fMajorPivotSense As Single = ParameterValue(0)
        Dim fMinorPivotSense As Single = ParameterValue(1)

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return False
        End If

        ' Calculate indicator
        If CalculateQuality(afUpper, afLower, abLong, oDP.ArrClose, CInt(ParameterValue(2)), afQuality) = False Then
            Return False
        End If

        ' Set indicator
        afLongIndicator = CType(afQuality.Clone, Single())
        ' Each output receives its own copy, so the caller may change one without touching the
        ' other. bSeperateArrays is False because both hold the same values.
        afShortIndicator = CType(afQuality.Clone, Single())

        ' Set seperate array flag
        bSeperateArrays = False

        Return True
    End Function

    ''' <summary>
    ''' Output length follows afUpper, so afLower, abLong and afClose must be at least as long.
    ''' Distances are measured from the channel line on the trend's own side: the lower line while
    ''' long, the upper line while short. Bar 0 is skipped and stays 0.
    ''' </summary>
    Private Function CalculateQuality(ByVal afUpper() As Single, _
                                      ByVal afLower() As Single, _
                                      ByVal abLong() As Boolean, _
                                      ByVal afClose() As Single, _
                                      ByVal nPeriods As Integer, _
                                      ByRef afQuality() As Single) As Boolean
        '-------------------------------------------------------------------------------------------
        ' Calculate the trend quality.
        ' -
        ' Inputs:
        '   afUpper()   -   Input trend channel, upper values.
        '   afLower()   -   Input trend channel, lower values.
        '   abLong()    -   Array of long/short trend boolean states.
        '   afClose()   -   Input close prices.
        '   nPeriods    -   Periods to use in averaging function.
        ' -
        ' Outputs:
        '   afQuality() -   Trend quality values.
        ' -
        ' Returns:
        '   True if successful, False otherwise.
        '-------------------------------------------------------------------------------------------
        Dim fLongSum As Single
        Dim fShortSum As Single
        Dim fFactor As Single
        Dim i As Integer
        ' The EMA weight computed below is 2/(n + 1); with 14 periods it is 2/15 ≈ 0.133. Before
        ' the first flip, both sums start from their default of 0.
        Dim nLast As Integer = afUpper.Length - 1

        ' Redim output arrays
        ReDim afQuality(0 To nLast)

        ' Pre-calculate smoothing factor
        fFactor = CSng(2 / (nPeriods + 1))

        ' Run through all the periods
        For i = 1 To nLast

            ' Test for a change of trend
            If abLong(i) = True And abLong(i - 1) = False Then
                ' Long re-entry
                fLongSum = Math.Max(0, afClose(i) - afLower(i))
                ' A switch from short to long restarts both sums from this bar's distance to the
                ' lower line. For example, close 100 against lower 95 gives long 5 and short 0.
                fShortSum = Math.Max(0, afLower(i) - afClose(i))
                afQuality(i) = 50

            ElseIf abLong(i) = False And abLong(i - 1) = True Then
                ' Short re-entry
                fLongSum = Math.Max(0, afClose(i) - afUpper(i))
                ' A switch from long to short restarts the sums from the upper line instead, so
                ' the short sum holds how far the close sits below it.
                fShortSum = Math.Max(0, afUpper(i) - afClose(i))
                ' The first bar of each trend reports the neutral 50.
                afQuality(i) = 50

            ElseIf abLong(i) = True Then
                ' Long direction
                fLongSum = fFactor * Math.Max(0, afClose(i) - afLower(i)) + (1 - fFactor) * fLongSum
                ' Next bar of the example, with close 94 against lower 95: long = 0.867·5 ≈ 4.333
                ' and short = 0.133·1 ≈ 0.133.
                fShortSum = fFactor * Math.Max(0, afLower(i) - afClose(i)) + (1 - fFactor) * fShortSum
                ' This is the long share of the total, here 100·4.333/4.467 ≈ 97.0, so a single
                ' dip below the lower line costs only a few points. When both sums are 0, Single
                ' division yields NaN instead of an error.
                afQuality(i) = 100 * fLongSum / (fShortSum + fLongSum)

            Else
                ' Short direction
                fLongSum = fFactor * Math.Max(0, afClose(i) - afUpper(i)) + (1 - fFactor) * fLongSum
                fShortSum = fFactor * Math.Max(0, afUpper(i) - afClose(i)) + (1 - fFactor) * fShortSum
                ' This is the short share, measured against the upper line, mirroring the long
                ' case.
                afQuality(i) = 100 * fShortSum / (fLongSum + fShortSum)
            End If
        Next i

        ' No path returns False.
        Return True
    End Function
End Class
