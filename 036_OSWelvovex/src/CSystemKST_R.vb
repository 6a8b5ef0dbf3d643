' Builds a trading system that computes a KST series from closing prices and flags reversals. It
' gives a long signal on each bar where KST rises while still below zero, and a short signal on
' each bar where it falls while above zero. CreateSignals and CreatePlot both hand off to
' RunSignals, and only the plot path, which covers every record, draws the line and signals.
' WarmupPeriod reports the same formula RunSignals uses to pick its first signal bar.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports System.Drawing

Public Class CSystemKST_R
    Inherits CSystemBase

    ''' <summary>
    ''' Supplies the KST calculation; the library passed into each call is only handed on to it.
    ''' </summary>
    Private oIndicators2 As New CIndicators2Lib


    '-------------------------------- System Parameters ----------------------------------
    Private Const mnPARAM_P1 As Integer = 0
    ''' <summary>
    ''' Indexes 0 to 3 are rate-of-change periods and 4 and 5 smoothing lengths; there is no
    ''' moving-average parameter here, so each index is one lower than in the KST-C system.
    ''' </summary>
    Private Const mnPARAM_P2 As Integer = 1
    Private Const mnPARAM_P3 As Integer = 2
    Private Const mnPARAM_P4 As Integer = 3
    Private Const mnPARAM_P5 As Integer = 4
    Private Const mnPARAM_P6 As Integer = 5
    '-----------------------------------------------------------------------------------

    '---------------------------------- Functions ------------------------------------------------

    Public Sub New()

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("KST Trend Reversal", "KST-R", "Signals fire when KST is above yesterday's KST and below zero.")

        InitializeDisplaySettings(1, Nothing, _
                                  New Color() {Color.Orange}, _
                                  New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, _
                                  Nothing)

        InitializeParameters(6, _
                             New String() {"Rate of Change Periods 1", "Rate of Change Periods 2", "Rate of Change Periods 3", "Rate of Change Periods 4", "Simple Moving Average 1", "Simple Moving Average 2"}, _
             New enuParamType() {enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeInteger, _
                                 enuParamType.enuParamTypeFloat, _
                                 enuParamType.enuParamTypeFloat}, _
                             New Single() {10, 15, 20, 30, 10, 15})

        ' Only the two smoothing lengths are flagged True in the last array, and P4 alone reaches
        ' 30 in the second array.
        InitializeOptimization(New Single() {3, 3, 3, 3, 3, 3}, _
                               New Single() {22, 22, 22, 30, 22, 22}, _
                               New Single() {5, 5, 5, 5, 5, 5}, _
                               New Boolean() {False, False, False, False, True, True})
    End Sub

    ''' <summary>
    ''' Longest ROC-plus-smoothing pair, with P1 to P3 paired with P5 and P4 paired with P6; the
    ''' defaults give max(20, 25, 30, 45) = 45 bars.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer
        Dim lP4 As Integer
        Dim lP5 As Integer
        Dim lP6 As Integer

        'Get parameters
        lP1 = afMaxParm(mnPARAM_P1)
        lP2 = afMaxParm(mnPARAM_P2)
        lP3 = afMaxParm(mnPARAM_P3)
        lP4 = afMaxParm(mnPARAM_P4)
        lP5 = afMaxParm(mnPARAM_P5)
        lP6 = afMaxParm(mnPARAM_P6)

        WarmupPeriod = Math.Max(Math.Max(lP1 + lP5, lP2 + lP5), Math.Max(lP3 + lP5, lP4 + lP6))
    End Function

    Public Overrides ReadOnly Property AdvisorText() As String
        Get

            Return "KST Trend Reversal"

        End Get
    End Property

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)

        'Create the signals
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' The plot path runs from record 0 to NumRec - 1.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)

        'Create the signals
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

#Region "Utility Routines"

    ''' <summary>
    ''' Signals are tested on every bar, not only at turning points, so KST values of -8, -5, -3
    ''' give longs at both -5 and -3; a value of exactly zero gives neither signal.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bShouldPlot As Boolean)

        Dim bResult As Boolean
        Dim lP1 As Integer
        Dim lP2 As Integer
        Dim lP3 As Integer
        Dim lP4 As Integer
        Dim lP5 As Integer
        Dim lP6 As Integer

        Dim lRec As Integer
        Dim lWarmup As Integer
        Dim lNumRecs As Integer

        Dim afZero() As Single
        Dim afKST() As Single

        'Get parameters
        lP1 = mafParamValue(mnPARAM_P1)
        lP2 = mafParamValue(mnPARAM_P2)
        lP3 = mafParamValue(mnPARAM_P3)
        lP4 = mafParamValue(mnPARAM_P4)
        lP5 = mafParamValue(mnPARAM_P5)
        lP6 = mafParamValue(mnPARAM_P6)

        ' Computed once so the signal loop and the plotted line share one start offset; 45 records
        ' with the defaults.
        lWarmup = Math.Max(Math.Max(lP1 + lP5, lP2 + lP5), Math.Max(lP3 + lP5, lP4 + lP6))

        'Return the number of records for signal creation
        lNumRecs = nEndRec - nStartRec + 1

        'Create the KST indicator
        bResult = oIndicators2.indKnowSureThing(nStartRec, lNumRecs, oDP.ArrClose, lP1, lP2, lP3, lP4, lP5, lP6, afKST, oIndicators)
        If bResult = False Then
            Exit Sub
        End If

        'Long when the KST rises below zero, short when it falls above zero
        For lRec = nStartRec + lWarmup To nEndRec
            ' Each test compares with the previous bar, so the first bar checked, nStartRec +
            ' lWarmup, also reads the KST value just before it.
            If afKST(lRec) > afKST(lRec - 1) And afKST(lRec) < 0 Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afKST(lRec), enuPCDChartZone.enuChartZoneNone)
            ElseIf afKST(lRec) < afKST(lRec - 1) And afKST(lRec) > 0 Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afKST(lRec), enuPCDChartZone.enuChartZoneNone)
            End If
        Next lRec

        'Then plot the indicator
        If bShouldPlot Then

            ' ReDim with upper bound lNumRecs yields lNumRecs + 1 zero values, passed as the low
            ' array against afKST as the high array for the line, the signals and the scale.
            ReDim afZero(lNumRecs)

            'Set the plot value
            oPlot.PlotFullIndicator(nStartRec + lWarmup, nEndRec, _
                            afKST, manLineColor(0), manLineStyle(0), manLineWidth(0), _
                            afZero, afKST)

            'Set the signals
            oPlot.PlotFullSignals(oSignals, afZero, afKST)

            ' Here the scale is set after the line and signals are plotted, whereas the KST-C
            ' system sets it first.
            oPlot.PlotFullScaleAuto(afZero, afKST)

        End If 'Plot

    End Sub
#End Region

End Class
