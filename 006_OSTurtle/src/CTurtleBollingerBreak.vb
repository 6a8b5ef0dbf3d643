' Generates long and short signals when the close crosses bands placed a multiple of the standard
' deviation of closes above and below their simple moving average. It can also draw the average
' and both bands. Both bands use one multiple, and the standard deviation and the average share
' one lookback. CreatePlot sends every record to the shared RunSignals with drawing enabled, and
' CreateSignals sends a caller-given range with no plot object.
Imports System.Drawing
Imports EldeLin


'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
' CTurtleBollingerBreak
'
'   
'------------------------------------------------------------------------------
'------------------------------------------------------------------------------
Public Class CTurtleBollingerBreak
    Inherits CSystemBase


    Public Sub New()

        Dim sDescription As String

        '-------------------------------------------------------------------------------
        '   Define Default Display Settings
        '-------------------------------------------------------------------------------
        sDescription = "This system generates signals based on an Bollinger Band Breakout. "

        ' Line order is average, upper band, lower band, matching indices 0, 1 and 2 in the
        ' plotting calls of RunSignals.
        Dim sName() As String = {"Simple Moving Average",
                                 "Upper Band", "Lower Band"}
        Dim anColor() As Color = {Color.Black, Color.Blue, Color.Blue}
        Dim aeStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        Dim anWidth() As Int16 = {1, 1, 1}

        '-------------------------------------------------------------------------------
        '   Define Default Parameter Settings
        '-------------------------------------------------------------------------------
        Dim sParamName() As String = {"Periods", "Bandwidth"}
        ' Parameter 0 sets the lookback for both the average and the standard deviation and
        ' reaches RunSignals as nPeriods. Parameter 1 reaches it as the single band multiple
        ' fBandWidth.
        Dim aeParamType() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
        ' The defaults give bands 2.5 standard deviations from a 350-record average.
        Dim afDefaultValue() As Single = {350, 2.5}

        '-------------------------------------------------------------------------------
        '   Define Parameter Display Settings
        '-------------------------------------------------------------------------------
        Dim afParamPlaces() As Single = {1, 0}
        Dim afParamMax() As Single = {500, 10}

        '-------------------------------------------------------------------------------
        '   Define Range Settings
        '-------------------------------------------------------------------------------
        Dim afParamStart() As Single = {1, 0}
        Dim afParamEnd() As Single = {500, 10}
        Dim afParamStep() As Single = {10, 2}
        Dim abIsFixed() As Boolean = {0, 0}

        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Turtle Bollinger Breakout", "TT-BB",
                               sDescription)
        InitializeDisplaySettings(3, sName, anColor, aeStyle, anWidth)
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
        ' Only Periods sets the warm-up because both indicators use it. The Single value is
        ' rounded to an Integer on return.
        Return afMaxParam(0)
    End Function

    '-------------------------------------------------------------------------------
    '   Main Routine For Signal Generation
    '-------------------------------------------------------------------------------
    Private Shared Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer,
                                  ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase,
                                  ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean,
                                  ByVal anColor() As Integer, ByVal anStyle() As enuLineStyle, ByVal anWidth() As Int16,
                                  ByVal nPeriods As Integer, ByVal fBandWidth As Single)

        Dim nRange As Integer = 0
        Dim i As Integer = 0

        Dim afSMA() As Single
        Dim afSD() As Single
        Dim afUBand() As Single
        Dim afLBand() As Single

        'Get the range of prices 

        nRange = nEndRec - nStartRec + 1                 'Calc the range

        ' Fewer than nPeriods + 1 records end the run with no signals, because the loop needs a
        ' full window plus one more record to test.
        If (nRange < nPeriods + 1) Then Exit Sub
        ' The arrays are indexed by absolute record number up to nEndRec + 1. Band entries before
        ' the loop start stay 0.
        ReDim afSMA(0 To nEndRec + 1)                  'Allocate the indicator arrays
        ReDim afSD(0 To nEndRec + 1)
        ReDim afUBand(0 To nEndRec + 1)
        ReDim afLBand(0 To nEndRec + 1)

        'Calculate the Indicator: std dev
        If oIndicators.indStdDev(nStartRec, nRange, oDP.ArrClose,
                                 nPeriods, afSD) = False Then
            ' Either indicator call failing ends the run before any band or signal exists.
            Exit Sub
        End If
        'Calculate SMA (the channel center)
        If oIndicators.indSimpleMovAvg(nStartRec, nRange, oDP.ArrClose,
                                                   nPeriods, afSMA) = False Then Exit Sub

        ' Starting at the window past nStartRec and testing from the bar after keeps index i - 1
        ' valid and already calculated.
        For i = (nStartRec + nPeriods) To nEndRec
            ' The bands are symmetric: an average of 100, a deviation of 4 and a width of 2.5 give
            ' 110 and 90.
            afUBand(i) = afSMA(i) + (fBandWidth * afSD(i))
            afLBand(i) = afSMA(i) - (fBandWidth * afSD(i))
            If i = nStartRec + nPeriods Then Continue For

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
            oPlot.PlotPriceIndicator(nStartRec + nPeriods + 1, nEndRec,
                                afSMA, anColor(0), anStyle(0), anWidth(0))
            oPlot.PlotPriceIndicator(nStartRec + nPeriods + 1, nEndRec,
                                afUBand, anColor(1), anStyle(1), anWidth(1))
            oPlot.PlotPriceIndicator(nStartRec + nPeriods + 1, nEndRec,
                                afLBand, anColor(2), anStyle(2), anWidth(2))
        End If


    End Sub

End Class
