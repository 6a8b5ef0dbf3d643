' Builds a trading system that takes the RSI moving-average series from the helper library,
' averages that series again with a simple moving average, and fires signals where the two cross.
' CreateSignals and CreatePlot both hand off to RunSignals, and only the plot path draws the two
' lines and the signals. WarmupPeriod adds the three periods together, matching the offsets
' RunSignals uses to start the second average and each plotted line.
Option Strict Off
Option Explicit On

Imports EldeLin.modOTError
Imports EldeLin
Imports EldeLin.BasicFunctions
Imports System.Drawing

Public Class CSystemRSM_C
    Inherits CSystemBase

    ''' <summary>
    ''' Provides the RSI moving-average calculation used as the first series.
    ''' </summary>
    Private oIndicators2 As New CIndicators2Lib


    '-------------------------------- System Parameters ----------------------------------
    Private Const mnPARAM_RSIPERIODS As Integer = 0
    ''' <summary>
    ''' The RSI and MA periods feed the first series; the crossover period is the length of the
    ''' second average.
    ''' </summary>
    Private Const mnPARAM_MOVPERIODS As Integer = 1
    Private Const mnPARAM_CROSSPERIODS As Integer = 2
    '-----------------------------------------------------------------------------------

    '---------------------------------- Functions ------------------------------------------------

    Public Sub New()

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("RSI Moving Average Crossover", "RSM-C", "Signals fire when RSI Crosses Moving Average of RSI")

        InitializeDisplaySettings(2, Nothing, _
                                  New Color() {Color.Orange, Color.White}, _
                                  New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}, _
                                  Nothing)

        InitializeParameters(3, New String() {"RSI Periods", "Moving Average Periods", "Crossover Periods"}, _
                             New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
                             New Single() {10, 12, 14})

        InitializeOptimization(New Single() {3, 3, 3}, _
                               New Single() {22, 22, 22}, _
                               New Single() {4, 4, 4}, _
                               New Boolean() {True, True, True})
    End Sub

    ''' <summary>
    ''' The defaults give 10 + 12 + 14 = 36 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer

        'Get parameters
        lP1 = afMaxParm(mnPARAM_RSIPERIODS)
        lP2 = afMaxParm(mnPARAM_MOVPERIODS)
        lP3 = afMaxParm(mnPARAM_CROSSPERIODS)

        '                      - Simple RSI period used to calculate the first value of the formula
        WarmupPeriod = lP1 +
                       lP2 +
                       lP3

    End Function

    Public Overrides ReadOnly Property AdvisorText() As String
        Get

            Return "RSI Crosses Moving Avg"

        End Get
    End Property

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        'Create the signals
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'Create the signals
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#Region "Utility Routines"

    ''' <summary>
    ''' The first series is filled over nStartRec..nEndRec and the second average starts P1 + P2
    ''' records in. CrossoverSignals then runs over the full range and skips any bar where a value
    ''' or its predecessor is zero.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bShouldPlot As Boolean)

        Dim bResult As Boolean
        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer

        Dim lWarmup As Integer
        Dim lNumRecs As Integer

        Dim afMin() As Single
        Dim afMax() As Single
        Dim afRSIMA() As Single
        Dim afRSI() As Single

        'Return the number of records for signal creation
        lNumRecs = nEndRec - nStartRec + 1

        'Get parameters
        lP1 = mafParamValue(mnPARAM_RSIPERIODS)
        lP2 = mafParamValue(mnPARAM_MOVPERIODS)
        lP3 = mafParamValue(mnPARAM_CROSSPERIODS)

        'Create the RSI indicator
        bResult = oIndicators2.indRelativeStrengthIndexMovingAverage(nStartRec, lNumRecs, oDP.ArrClose, lP1, lP2, afRSI, oIndicators)
        If bResult = False Then
            Exit Sub
        End If

        ' Stops when the range is shorter than P1 + P2; a range exactly that long passes with zero
        ' records left for the average.
        If lNumRecs - (lP1 + lP2) < 0 Then Exit Sub
        'Create the RSI signals
        bResult = oIndicators.indSimpleMovAvg(nStartRec + lP1 + lP2, lNumRecs - (lP1 + lP2), afRSI, lP3, afRSIMA)
        If bResult = False Then
            Exit Sub
        End If

        ' The first series is the crossing line: a long fires when it moves above its own average,
        ' a short when it moves below.
        Call CrossoverSignals(nStartRec, nEndRec, afRSI, afRSIMA, oSignals)

        'Then plot the indicators
        If bShouldPlot Then

            'Do the pre-calculation
            afMin = oIndicators.indMinArray(nStartRec, lNumRecs, afRSIMA, afRSI)
            ' Combined min/max of both series give one scale for both lines; with the defaults the
            ' lines start 22 and 36 records after nStartRec.
            afMax = oIndicators.indMaxArray(nStartRec, lNumRecs, afRSIMA, afRSI)

            'Set settings before plotting so that we can set the histogram zero line
            oPlot.PlotFullScaleAuto(afMin, afMax)

            'Set the upper plot
            oPlot.PlotFullIndicator(nStartRec + lP1 + lP2, nEndRec, _
                            afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                            afMin, afMax)

            'Set the plot value
            oPlot.PlotFullIndicator(nStartRec + lP1 + lP2 + lP3, nEndRec, _
                            afRSIMA, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                            afMin, afMax)

            'Set the signals
            oPlot.PlotFullSignals(oSignals, afMin, afMax)

        End If 'Plot

    End Sub
#End Region

End Class
