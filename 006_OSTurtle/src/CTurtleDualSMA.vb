' Generates long and short signals when a fast simple moving average of the close crosses a slow
' one, and can draw both averages. CreatePlot passes every record and its plot object to the
' shared RunSignals with drawing on. CreateSignals passes a caller-given range with Nothing for
' the plot and drawing off. RunSignals computes both averages over the same range, then compares
' each record with the previous one to find crossings.
Imports System.Drawing
Imports EldeLin


'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
'CTurtleDualSMA
'
'   
'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
Public Class CTurtleDualSMA
    Inherits CSystemBase


    Public Sub New()

        Dim sDescription As String

        '-------------------------------------------------------------------------------
        '   Define Default Display Settings
        '-------------------------------------------------------------------------------
        sDescription = "This system generates signals based on a two (simple) moving average crossover"

        Dim sName() As String = {"FastSMA", "SlowSMA"}
        Dim anColor() As Color = {Color.Blue, Color.Red}
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anWidth() As Int16 = {1, 1}

        '-------------------------------------------------------------------------------
        '   Define Default Parameter Settings
        '-------------------------------------------------------------------------------
        Dim sParamName() As String = {"Fast Periods", "Slow Periods"}
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        ' Parameter 0 feeds nFPeriods and parameter 1 feeds nSPeriods. The loop start and
        ' WarmupPeriod both take whichever of the two is larger.
        Dim afDefaultValue() As Single = {150, 250}

        '-------------------------------------------------------------------------------
        '   Define Parameter Display Settings
        '-------------------------------------------------------------------------------
        Dim afParamPlaces() As Single = {2, 2}
        Dim afParamMax() As Single = {500, 500}

        '-------------------------------------------------------------------------------
        '   Define Range Settings
        '-------------------------------------------------------------------------------
        Dim afParamStart() As Single = {2, 2}
        Dim afParamEnd() As Single = {500, 500}
        ' Both periods step by 10 across 2 to 500.
        Dim afParamStep() As Single = {10, 10}
        Dim abIsFixed() As Boolean = {0, 0}

        InitializeSystem(enuSystemClass.enuSystemClassMovingAverage)
        InitializeDescription("Turtle Dual SMA", "TT-2SMA",
                               sDescription)
        InitializeDisplaySettings(2, sName, anColor, aeStyle, anWidth)
        InitializeParameters(2, sParamName, aeParamType, afDefaultValue)
        InitializeParameterDisplaySettings(afParamPlaces, afParamMax)
        InitializeOptimization(afParamStart, afParamEnd, afParamStep, abIsFixed)

    End Sub

    '-------------------------------------------------------------------------------
    '   Plot the system signals and indicators
    '       -Runs through Signal Generation Code
    '       -Plots all indicators (moving averages)
    '       -Plots all indicator filters
    '-------------------------------------------------------------------------------
    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase,
                                    oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        ' CreatePlot always covers records 0 to NumRec - 1 with drawing on.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True,
                   manLineColor, manLineStyle, manLineWidth,
                   ParameterValue(0), ParameterValue(1))
    End Sub

    '-------------------------------------------------------------------------------
    '   Creates Signals
    '-------------------------------------------------------------------------------
    Public Overrides Sub CreateSignals(nStartRec As Integer, nEndRec As Integer,
                                       oDP As CNSDPBase, oSignals As CSignalsBase,
                                       oIndicators As CIndicatorLibBase)

        ' Nothing goes in for oPlot together with bPlot False, and RunSignals touches oPlot only
        ' inside its bPlot check.
        RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, Nothing, False,
                       manLineColor, manLineStyle, manLineWidth,
                       ParameterValue(0), ParameterValue(1))

    End Sub

    '--------------------------------------------------------------------------
    'Defines the highest period
    '--------------------------------------------------------------------------
    Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' This returns the larger of the maxima of both periods, rounded from Single
        ' to Integer.
        Return Math.Max(afMaxParam(0), afMaxParam(1))
    End Function

    '-------------------------------------------------------------------------------
    '   Main Routine For Signal Generation
    '-------------------------------------------------------------------------------
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                                  ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase,
                                  ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean,
                                  ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Int16,
                                  ByVal nFPeriods As Integer, ByVal nSPeriods As Integer)

        Dim nRange As Integer = 0
        Dim i As Integer = 0

        Dim afFastSMA() As Single
        Dim afSlowSMA() As Single

        'Get the range of prices 

        nRange = nEndRec - nStartRec + 1                 'Calc the range

        ' The range length is checked against the longer window. For example, 250 slow
        ' periods need 251 records.
        If (nRange < Math.Max(nFPeriods, nSPeriods) + 1) Then Exit Sub
        ' The arrays are indexed by absolute record number, the same indices the loop and
        ' AddSignal use.
        ReDim afFastSMA(0 To nEndRec + 1)                  'Allocate both sma arrays
        ReDim afSlowSMA(0 To nEndRec + 1)

        'Calculate SMA
        If oIndicators.indSimpleMovAvg(nStartRec, nRange, oDP.ArrClose,
                                       nFPeriods, afFastSMA) = False Then Exit Sub

        ' The slow average is computed only after the fast one succeeds, and either failure ends
        ' the run before any signal.
        If oIndicators.indSimpleMovAvg(nStartRec, nRange, oDP.ArrClose,
                                       nSPeriods, afSlowSMA) = False Then Exit Sub

        ' The start is tied to the longer window past the start record, so index i - 1 is always inside the arrays.
        For i = (nStartRec + Math.Max(nFPeriods, nSPeriods) + 1) To nEndRec

            ' determine the signals
            If afFastSMA(i) > afSlowSMA(i) And afFastSMA(i - 1) <= afSlowSMA(i - 1) Then
                ' For example, a fast average of 101 against a slow 100, after a fast 99 against a
                ' slow 100 on the previous record, gives a long at i.
                oSignals.AddSignal(enuSignals.enuSignalsLong, i)
            ElseIf afFastSMA(i) < afSlowSMA(i) And afFastSMA(i - 1) >= afSlowSMA(i - 1) Then
                ' The short signal mirrors the long one, and the ElseIf allows one signal per
                ' record. When the two averages are equal on a record, neither test passes and no
                ' signal is given.
                oSignals.AddSignal(enuSignals.enuSignalsShort, i)
            End If
        Next

        ' Only CreatePlot passes True with a real plot object. Drawing starts one record after the
        ' slow window past nStartRec, which is record 251 with the defaults and a start of 0.
        If bPlot = True Then
            oPlot.PlotPriceIndicator(nStartRec + nSPeriods + 1, nEndRec,
                                afFastSMA, anColor(0), anStyle(0), anWidth(0))
            oPlot.PlotPriceIndicator(nStartRec + nSPeriods + 1, nEndRec,
                                afSlowSMA, anColor(1), anStyle(1), anWidth(1))
        End If
    End Sub


End Class
