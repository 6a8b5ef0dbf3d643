' Turns the intrinsic trend's R series into a signed stability histogram: R·100 on long bars and
' −R·100 on short bars. Plot and GetEntryFilterData run the same two steps in the same order.
' First, CIntrinsicTrendBase.CalculateIndicator fills the trend arrays from the price data. Then
' CalculateStability maps afR and abLong to the output. Plot draws the result as one colored
' histogram segment per unbroken run of the same direction, while GetEntryFilterData hands copies
' of the values to the caller; both stop at the first step that reports failure.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports EldeLin

Public Class CIntrinsicTrendIndSmoothness
    Inherits CIndicatorBase

    Public Sub New()
        ' Initialize indicator properties
        Const sINDICATOR_NAME As String = "Intrinsic Trend Smoothness"
        Const sINDICATOR_SHORT_NAME As String = "ITSM"
        Const sINDICATOR_DESCRIPTION As String = sINDICATOR_NAME

        ' There are two plot slots. Plot takes bar colors from slot 0 for long bars and slot 1 for
        ' short bars, but line style and width come only from slot 0.
        Const nNUM_PLOTS As Integer = 2
        Dim asPlotNames() As String = New String() {"Long Line", "Short Line"}
        Dim aclrPlotColors() As Color = New Color() {Color.Green, Color.Red}
        Dim aenuPlotLineStyles() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anPlotLineWidths() As Short = New Short() {1, 1}

        Const sPARAM_1 As String = "Major Pivot Sense"
        Const nNUM_PARAMETERS As Integer = 1
        Dim asParameterNames() As String = New String() {sPARAM_1}
        Dim aenuParameterTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat}
        ' This is the only parameter, read as index 0 by ValidParameters, Plot and
        ' GetEntryFilterData. Its default is 5, its suggested range is 0 to 10, and optimization
        ' is off.
        Dim afParameterDefaults() As Single = New Single() {5}

        Dim afSuggestedMin() As Single = New Single() {0}
        Dim afSuggestedMax() As Single = New Single() {10}
        Dim afOptimMin() As Single = New Single() {0}
        Dim afOptimMax() As Single = New Single() {10}
        Dim afOptimStep() As Single = New Single() {1}
        Dim abParameterOptim() As Boolean = New Boolean() {False}

        InitializeIndicator(enuIndicatorType.enuIndicatorTypeCustomFilter)
        InitializeDescription(sINDICATOR_NAME, sINDICATOR_SHORT_NAME, sINDICATOR_DESCRIPTION)
        InitializeDisplaySettings(nNUM_PLOTS, asPlotNames, aclrPlotColors, aenuPlotLineStyles, anPlotLineWidths)
        InitializeParameters(nNUM_PARAMETERS, asParameterNames, aenuParameterTypes, afParameterDefaults)
        InitializeParameterDisplaySettings(afSuggestedMin, afSuggestedMax)
        InitializeOptimization(afOptimMin, afOptimMax, afOptimStep, abParameterOptim)
    End Sub

    ''' <summary>
    ''' Accepts the settings only when Major Pivot Sense (index 0) is at least 2, so the default 5
    ''' passes and 1.5 is rejected. On rejection sErrorDescription receives the message and False is
    ''' returned.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' Validates the parameters used for this indicator.
        ' -
        ' NOTE: Public interface (accessible from the GUI).
        '---------------------------------------------------------------------------------------------------

        If ParameterValue(0) >= 2 Then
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
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim afStability() As Single = Nothing
        Dim anCross() As Integer = Nothing
        ' Holds one color per bar. The coloring loop fills indices 1 to NumRec − 1, so index 0
        ' keeps 0.
        Dim anColor(0 To oDP.NumRec - 1) As Integer
        Dim afZeroSeperator(0 To oDP.NumRec - 1) As Single
        Dim afLongSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim afShortSeperatorZone(0 To oDP.NumRec - 1) As Single
        Dim nStart As Integer
        Dim n As Integer
        Dim i As Integer
        Dim fMinorPivotSense As Single

        ' The minor pivot sense is held at 0 here, so only the major pivot sense parameter shapes
        ' the base trend.
        Dim fMajorPivotSense As Single = ParameterValue(0)
        fMinorPivotSense = 0.0

        ' Set zone data
        For n = 0 To oDP.NumRec - 1

            ' Every bar gets the same zone bounds of −100 and +100, which are handed to each
            ' plotting call. afZeroSeperator is never filled, so its elements keep 0 and the
            ' separator line lies at zero.
            afLongSeperatorZone(n) = -100
            afShortSeperatorZone(n) = 100
        Next n

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, afLower, abLong, anCross, afR) = False Then
            ' If the base calculation fails, the chart gets no plot at all.
            Return
        End If

        ' Calculate indicator
        If CalculateStability(afR, abLong, afStability) = False Then
            Return
        End If

        ' Set the indicator color
        nStart = 0
        ' Starts at 1 because each bar is compared with the one before it. A segment is drawn when
        ' the direction flips and once more at the last bar. Example with abLong = T, T, F, F, F:
        ' at i = 2 the flip draws bars 0 to 1, and at i = 4 the last-bar check draws bars 2 to 4.
        ' With a single record the loop does not run.
        For i = 1 To oDP.NumRec - 1

            ' IIf evaluates both branches and returns Object, so under Option Strict CInt converts
            ' the chosen color back to Integer.
            anColor(i) = CInt(IIf(abLong(i) = True, manLineColor(0), manLineColor(1)))

            If abLong(i) <> abLong(i - 1) Then
                ' Plot the indicator
                oPlot.PlotFullHistogramWithColors(nStart, i - 1, 0, afStability, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
                ' The bar that flipped opens the next segment, so each bar from 0 to the last
                ' falls into exactly one drawn segment.
                nStart = i
            End If
            ' Draws the run still open at the final bar; without this, the last trend would never
            ' appear.
            If i = oDP.NumRec - 1 Then
                oPlot.PlotFullHistogramWithColors(nStart, i, 0, afStability, anColor, manLineStyle(0), manLineWidth(0), afLongSeperatorZone, afShortSeperatorZone)
            End If
        Next i

        ' Plot separator line
        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afZeroSeperator, Color.Black.ToArgb, enuLineStyle.enuLineStyleSolid, 1, afLongSeperatorZone, afShortSeperatorZone)
    End Sub

    ''' <summary>
    ''' Runs the same base-trend and stability steps as Plot but draws nothing. It returns False as
    ''' soon as either step fails, and then afLongIndicator, afShortIndicator and bSeperateArrays
    ''' are left as the caller passed them.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        '---------------------------------------------------------------------------------------------------
        ' NOTE: Internal interface (NOT accessible from the GUI).
        '---------------------------------------------------------------------------------------------------
        Dim abLong() As Boolean = Nothing
        Dim afCenter() As Single = Nothing
        Dim afUpper() As Single = Nothing
        Dim afLower() As Single = Nothing
        Dim afR() As Single = Nothing
        Dim afStability() As Single = Nothing
        Dim anCross() As Integer = Nothing
        Dim anColor(0 To oDP.NumRec - 1) As Integer
        Dim fMinorPivotSense As Single

        Dim fMajorPivotSense As Single = ParameterValue(0)
        fMinorPivotSense = 0.0

        ' Calculate base intrinsic trend
        If CIntrinsicTrendBase.CalculateIndicator(oDP, oIndicators, fMajorPivotSense, fMinorPivotSense, afCenter, afUpper, _
                                                  afLower, abLong, anCross, afR) = False Then
            Return False
        End If

        ' Calculate indicator
        If CalculateStability(afR, abLong, afStability) = False Then
            Return False
        End If

        ' Set indicator
        afLongIndicator = CType(afStability.Clone, Single())
        ' Each output gets its own copy of afStability, so changing one leaves the other
        ' unchanged. bSeperateArrays is then set False, since both arrays hold identical values.
        afShortIndicator = CType(afStability.Clone, Single())

        ' Set seperate array flag
        bSeperateArrays = False

        Return True
    End Function

    ''' <summary>
    ''' Output length follows afR, and abLong is indexed by the same bar numbers, so it must be at
    ''' least as long. ReDim allocates a fresh zeroed array, so bar 0, which the loop skips, stays
    ''' 0.
    ''' </summary>
    Private Function CalculateStability(ByVal afR() As Single, _
                                        ByVal abLong() As Boolean, _
                                        ByRef afStability() As Single) As Boolean
        '-------------------------------------------------------------------------------------------
        ' Calculate the trend stability.
        ' -
        ' Inputs:
        '   afR()           -   Input R-Values.
        '   abLong()        -   Array of long/short trend boolean states.
        ' -
        ' Outputs:
        '   afStability()   -   Trend stability values.
        ' -
        ' Returns:
        '   True if successful, False otherwise.
        '-------------------------------------------------------------------------------------------
        Dim nLast As Integer = afR.Length - 1
        Dim i As Integer

        ' Redim output arrays
        ReDim afStability(0 To nLast)

        ' Run through all the periods
        For i = 1 To nLast

            ' The sign carries the direction and the magnitude is R scaled by 100. For example, R
            ' = 0.75 gives 75 on a long bar and −75 on a short bar.
            If abLong(i) = True Then
                ' Long direction
                afStability(i) = afR(i) * 100
            Else
                afStability(i) = -afR(i) * 100
            End If
        Next i

        ' No path returns False.
        Return True
    End Function
End Class
