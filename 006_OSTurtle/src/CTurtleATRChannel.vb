' Generates long and short signals when the close crosses bands set above and below a simple
' moving average of the close, each band a multiple of the indWildersVolatility series away. It
' can also draw the average and both bands. CreatePlot runs the shared RunSignals over every
' record with drawing on, and CreateSignals runs it over a caller-given range with no plot object.
' RunSignals needs both indicator calls to succeed before it builds the bands and tests for
' crossings in a single pass.
Imports System.Drawing
Imports EldeLin

'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
' CTurtleATRChannel
'
'   
'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
Public Class CTurtleATRChannel : Inherits CSystemBase


    Public Sub New()

        Dim sDescription As String

        '-------------------------------------------------------------------------------
        '   Define Default Display Settings
        '-------------------------------------------------------------------------------
        sDescription = "This system generates signals based on an ATR Channel Breakout"

        ' Line order is average, upper band, lower band, matching indices 0, 1 and 2 of the color,
        ' style and width arrays in the plotting calls of RunSignals.
        Dim sName() As String = {"Simple Moving Average",
                                 "Upper Band", "Lower Band"}
        Dim anColor() As Color = {Color.Black, Color.Blue, Color.Blue}
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anWidth() As Int16 = {1, 1, 1}

        '-------------------------------------------------------------------------------
        '   Define Default Parameter Settings
        '-------------------------------------------------------------------------------
        Dim sParamName() As String = {"Periods", "Upper Bandwidth",
                                      "Lower Bandwidth", "ATR Periods"}
        ' Parameters reach RunSignals in this order as nPeriods, fUpper, fLower and nATRPeriods,
        ' so the two band multiples are independent. The defaults put the upper band 7 and the
        ' lower band 3 volatility units from a 350-record average.
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat,
                                             enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}
        Dim afDefaultValue() As Single = {350, 7, 3, 14}

        '-------------------------------------------------------------------------------
        '   Define Parameter Display Settings
        '-------------------------------------------------------------------------------
        Dim afParamPlaces() As Single = {1, 0, 0, 1}
        Dim afParamMax() As Single = {500, 10, 10, 500}

        '-------------------------------------------------------------------------------
        '   Define Range Settings
        '-------------------------------------------------------------------------------
        Dim afParamStart() As Single = {1, 0, 0, 1}
        Dim afParamEnd() As Single = {500, 10, 10, 500}
        ' Periods steps by 10 and ATR periods by 20 across 1 to 500, and each band multiple steps
        ' by 2 across 0 to 10.
        Dim afParamStep() As Single = {10, 2, 2, 20}
        Dim abIsFixed() As Boolean = {0, 0, 0, 0}

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Turtle ATR Channel", "TT-ATRChannel",
                               sDescription)
        InitializeDisplaySettings(3, sName, anColor, aeStyle, anWidth)
        InitializeParameters(4, sParamName, aeParamType, afDefaultValue)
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
        ' CreatePlot always covers records 0 to NumRec - 1 and passes its own plot object with
        ' bPlot True.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True,
                   manLineColor, manLineStyle, manLineWidth,
                   ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3))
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
                       ParameterValue(0), ParameterValue(1), ParameterValue(2), ParameterValue(3))

    End Sub

    '--------------------------------------------------------------------------
    'Defines the highest period
    '--------------------------------------------------------------------------
    Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        ' The larger of the maxima of Periods and ATR Periods counts, and the Single is rounded
        ' to an Integer on return.
        Return Math.Max(afMaxParam(0), afMaxParam(3))
    End Function


    '-------------------------------------------------------------------------------
    '   Main Routine For Signal Generation
    '-------------------------------------------------------------------------------
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                                  ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase,
                                  ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean,
                                  ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Int16,
                                  ByVal nPeriods As Integer, ByVal fUpper As Single,
                                  ByVal fLower As Single, ByVal nATRPeriods As Integer)

        Dim nRange As Integer = 0
        Dim i As Integer = 0

        Dim afSMA() As Single
        Dim afATR() As Single
        Dim afUBand() As Single
        Dim afLBand() As Single

        'Get the range of prices 

        nRange = nEndRec - nStartRec + 1                 'Calc the range

        ' A range shorter than the longest lookback plus one record ends the run with no signals.
        ' With the defaults, 350 and 14 need at least 351 records.
        If (nRange < Math.Max(nPeriods, nATRPeriods) + 1) Then Exit Sub
        ' The arrays are indexed by absolute record number, so they run to nEndRec + 1 even when
        ' nStartRec is above 0. Band entries before the loop start stay 0.
        ReDim afSMA(0 To nEndRec + 1)                  'Allocate the indicator arrays
        ReDim afATR(0 To nEndRec + 1)
        ReDim afUBand(0 To nEndRec + 1)
        ReDim afLBand(0 To nEndRec + 1)

        'Calculate the Indicator: ATR
        If oIndicators.indWildersVolatility(nStartRec, nRange, oDP.ArrHigh, oDP.ArrLow,
                         oDP.ArrClose, nATRPeriods, afATR) = False Then
            ' If either indicator call fails, no bands are built and no signal is added.
            Exit Sub
        End If

        'Calculate SMA (the channel center)
        If oIndicators.indSimpleMovAvg(nStartRec, nRange, oDP.ArrClose,
            nPeriods, afSMA) = False Then Exit Sub

        ' The loop starts at the longest lookback after nStartRec and tests from the bar after,
        ' so index i - 1 is always inside the arrays and already calculated.
        For i = (nStartRec + Math.Max(nPeriods, nATRPeriods)) To nEndRec
            ' For an average of 100, a volatility of 2 and multiples of 7 and 3, the bands are 114
            ' and 94.
            afUBand(i) = afSMA(i) + (fUpper * afATR(i))
            afLBand(i) = afSMA(i) - (fLower * afATR(i))
            If i = nStartRec + Math.Max(nPeriods, nATRPeriods) Then Continue For
            ' determine the signals
            If oDP.ArrClose(i) > afUBand(i) And oDP.ArrClose(i - 1) <= afUBand(i - 1) Then
                ' A long needs the close above the upper band now and at or below it on the
                ' previous record, so a close that stays above the band signals only once.
                oSignals.AddSignal(enuSignals.enuSignalsLong, i)
            ElseIf oDP.ArrClose(i) < afLBand(i) And oDP.ArrClose(i - 1) >= afLBand(i - 1) Then
                ' The short signal mirrors the long one at the lower band, and the ElseIf gives
                ' each record at most one signal.
                oSignals.AddSignal(enuSignals.enuSignalsShort, i)
            End If
        Next

        ' Of the two callers, only CreatePlot passes True, and only it passes a real plot object.
        If bPlot = True Then
            ' Drawing starts at the first bar the loop tests, so unfilled leading entries are not
            ' drawn.
            oPlot.PlotPriceIndicator(nStartRec + Math.Max(nPeriods, nATRPeriods) + 1, nEndRec,
                                afSMA, anColor(0), anStyle(0), anWidth(0))
            oPlot.PlotPriceIndicator(nStartRec + Math.Max(nPeriods, nATRPeriods) + 1, nEndRec,
                                afUBand, anColor(1), anStyle(1), anWidth(1))
            oPlot.PlotPriceIndicator(nStartRec + Math.Max(nPeriods, nATRPeriods) + 1, nEndRec,
                                afLBand, anColor(2), anStyle(2), anWidth(2))
        End If


    End Sub

End Class
