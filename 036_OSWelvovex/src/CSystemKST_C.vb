' Builds a trading system that computes a KST series from closing prices, smooths it with a simple
' moving average, and fires long and short signals where the KST crosses that average.
' CreateSignals and CreatePlot both hand off to RunSignals. RunSignals computes the indicator,
' then the average, then the crossovers, and in the plot path also scales and draws both lines and
' the signals. The warmup that offsets the average and the plots uses the same formula
' WarmupPeriod reports, so a change to one must be mirrored in the other.
Option Strict Off
Option Explicit On

Imports EldeLin.modOTError
Imports EldeLin
Imports EldeLin.BasicFunctions
Imports System.Drawing

Public Class CSystemKST_C
    Inherits CSystemBase

    ''' <summary>
    ''' Helper library that supplies the KST calculation; the simple average and the min/max arrays
    ''' come from the library passed into each call instead.
    ''' </summary>
    Private oIndicators2 As New CIndicators2Lib


    '-------------------------------- System Parameters ----------------------------------
    Private Const mnPARAM_PERIODS As Integer = 0
    ''' <summary>
    ''' Indexes 1 to 4 are the rate-of-change periods and 5 and 6 the smoothing lengths; they must
    ''' stay in the same order as the names given to InitializeParameters.
    ''' </summary>
    Private Const mnPARAM_P1 As Integer = 1
    Private Const mnPARAM_P2 As Integer = 2
    Private Const mnPARAM_P3 As Integer = 3
    Private Const mnPARAM_P4 As Integer = 4
    Private Const mnPARAM_P5 As Integer = 5
    Private Const mnPARAM_P6 As Integer = 6
    '-----------------------------------------------------------------------------------

    '---------------------------------- Functions ------------------------------------------------

    Public Sub New()

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("KST Moving Average Crossover", "KST-C", "Signals fire when KST Crosses Moving Average of KST")

        ' Two lines: index 0 draws the KST and index 1 its average, read back through
        ' manLineColor, manLineStyle and manLineWidth in RunSignals.
        InitializeDisplaySettings(2, Nothing, _
                                  New Color() {Color.Orange, _
                                               Color.White}, _
                                  New enuLineStyle() {enuLineStyle.enuLineStyleSolid, _
                                                      enuLineStyle.enuLineStyleSolid}, _
                                  Nothing)

        ' Index 0 is the MA period, 1 to 4 are the ROC periods, and 5 and 6 are the two SMAs. The
        ' SMAs are typed Float but read into Integer, so fractional values are rounded.
        InitializeParameters(7, _
                             New String() {"Moving Average Period", "Rate of Change Periods 1", "Rate of Change Periods 2", "Rate of Change Periods 3", "Rate of Change Periods 4", "Simple Moving Average 1", "Simple Moving Average 2"}, _
             New enuParamType() {enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeFloat, _
                                 enuParamType.enuParamTypeFloat}, _
                             New Single() {10, 10, 15, 20, 30, 10, 15})

        ' The arrays line up by parameter index; only the MA period and the two smoothing lengths
        ' are flagged True in the last array, and P4 alone has 30 in the second array, matching
        ' its default of 30.
        InitializeOptimization(New Single() {3, 3, 3, 3, 3, 3, 3}, _
                               New Single() {22, 22, 22, 22, 30, 22, 22}, _
                               New Single() {4, 5, 5, 5, 5, 5, 5}, _
                               New Boolean() {True, False, False, False, False, True, True})
    End Sub

    ''' <summary>
    ''' Returns the longest ROC-plus-smoothing pair plus the MA period, with P1 to P3 paired with P5
    ''' and P4 paired with P6; the defaults give max(20, 25, 30, 45) + 10 = 55 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer
        Dim lP4 As Integer
        Dim lP5 As Integer
        Dim lP6 As Integer
        Dim nPeriods As Integer

        'Get parameters
        lP1 = afMaxParm(mnPARAM_P1)
        lP2 = afMaxParm(mnPARAM_P2)
        lP3 = afMaxParm(mnPARAM_P3)
        lP4 = afMaxParm(mnPARAM_P4)
        lP5 = afMaxParm(mnPARAM_P5)
        lP6 = afMaxParm(mnPARAM_P6)
        nPeriods = afMaxParm(mnPARAM_PERIODS)

        WarmupPeriod = Math.Max(Math.Max(lP1 +
                                         lP5, lP2 +
                                         lP5),
                                Math.Max(lP3 +
                                         lP5, lP4 +
                                              lP6)) +
                       nPeriods
    End Function

    Public Overrides ReadOnly Property AdvisorText() As String
        Get


            Return "KST Crosses Moving Avg"

        End Get
    End Property

    ''' <summary>
    ''' Signal-only path: with no plot object and the flag False, RunSignals skips all drawing.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        'Create the signals
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' The plot path always covers the whole data set, from record 0 to NumRec - 1.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'Create the signals
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#Region "Utility Routines"

    ''' <summary>
    ''' Fills afKST over nStartRec..nEndRec, averages it only past the warmup, then hands both
    ''' series to CrossoverSignals over the full range; that routine skips any bar where either
    ''' value, or either value on the bar before, is zero. A failed indicator call ends the run
    ''' before any signal is added.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bShouldPlot As Boolean)

        Dim bResult As Boolean
        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer
        Dim lP4 As Integer
        Dim lP5 As Integer
        Dim lP6 As Integer
        Dim nPeriods As Integer

        Dim lWarmup As Integer
        Dim lNumRecs As Integer

        Dim afMin() As Single
        Dim afMax() As Single
        Dim afSMA() As Single
        Dim afKST() As Single

        'Return the number of records for signal creation
        lNumRecs = nEndRec - nStartRec + 1

        'Get parameters
        lP1 = mafParamValue(mnPARAM_P1)
        lP2 = mafParamValue(mnPARAM_P2)
        lP3 = mafParamValue(mnPARAM_P3)
        lP4 = mafParamValue(mnPARAM_P4)
        lP5 = mafParamValue(mnPARAM_P5)
        lP6 = mafParamValue(mnPARAM_P6)
        nPeriods = mafParamValue(mnPARAM_PERIODS)

        'Create the KST indicator
        bResult = oIndicators2.indKnowSureThing(nStartRec, lNumRecs, oDP.ArrClose, lP1, lP2, lP3, lP4, lP5, lP6, afKST, oIndicators)
        If bResult = False Then
            Exit Sub
        End If

        'Create the SMA of the KST
        lWarmup = Math.Max(Math.Max(lP1 + lP5, lP2 + lP5), Math.Max(lP3 + lP5, lP4 + lP6))
        ' The average starts lWarmup records after nStartRec and covers lNumRecs - lWarmup
        ' records, so it reads only KST values past the warmup; with the defaults it starts 45
        ' records in.
        bResult = oIndicators.indSimpleMovAvg(nStartRec + lWarmup, lNumRecs - lWarmup, afKST, nPeriods, afSMA)
        If bResult = False Then
            Exit Sub
        End If

        'Then create the KST signals
        Call CrossoverSignals(nStartRec, nEndRec, afKST, afSMA, oSignals)

        'Then plot the indicators
        If bShouldPlot Then

            'Do the pre-calculation
            afMin = oIndicators.indMinArray(nStartRec, lNumRecs, afSMA, afKST)
            ' The min and max arrays take both series into account, so one scale fits the KST and
            ' its average together; the KST is drawn from nStartRec + lWarmup and the average
            ' nPeriods later, 45 and 55 records in with the defaults.
            afMax = oIndicators.indMaxArray(nStartRec, lNumRecs, afSMA, afKST)

            'Set settings before plotting so that we can set the histogram zero line
            oPlot.PlotFullScaleAuto(afMin, afMax)

            'Set the upper plot
            oPlot.PlotFullIndicator(nStartRec + lWarmup, nEndRec, _
                            afKST, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                            afMin, afMax)

            'Set the plot value
            oPlot.PlotFullIndicator(nStartRec + lWarmup + nPeriods, nEndRec, _
                            afSMA, manLineColor(1), manLineStyle(1), manLineWidth(1), _
                            afMin, afMax)

            'Set the signals
            oPlot.PlotFullSignals(oSignals, afMin, afMax)

        End If 'Plot

    End Sub
#End Region

End Class
