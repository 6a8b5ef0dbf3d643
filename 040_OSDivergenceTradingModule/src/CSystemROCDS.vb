' Builds a trading system that takes the Price Rate of Change of closing prices, finds pivots, and
' passes them to a shared divergence routine that writes signals. CreateSignals covers a given
' record range without drawing. CreatePlot covers the whole history and draws. Both go through
' RunSignals, so signals come out the same on either path. The constructor's parameter arrays must
' keep the order that RunSignals reads from mafParamValue.
Imports EldeLin
Imports System.Drawing
Imports System.Math

Public Class CSystemROCDS
    Inherits CSystemBase
    '---------------------------------------------------------------------------
    'The ROC-DS system fires in the direction of the Price Rate of Change when 
    '   the indicator diverges from price direction.
    '---------------------------------------------------------------------------
    Public Sub New()
        Const sDESCRIPTION = "The ROC-DS system fires in the direction of the Price Rate of Change indicator when it diverges from price direction."
        ' There are three display entries. Index 0 styles the indicator line and index 2 the pivot
        ' points, and every entry uses a dotted line.
        Dim sDescriptions() As String = {"ROC-DS", "Divergence", "Pivot Points"}
        Dim laLineColor() As System.Drawing.Color = {Color.Orange, _
            Color.Cyan, Color.DarkGray}
        Dim laLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleDot, _
            enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleDot}
        ' Order matters: mafParamValue(0) is Periods, (1) and (2) set the indicator pivots, (3)
        ' and (4) set the price pivots, and (5) is the pivot tolerance.
        Dim sParamLabels() As String = {"Periods", "Sensitivity", "ATR Periods", _
            "Price Sensitivity", "Price ATR Periods", "Pivot Tolerance"}
        Dim eParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, _
            enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}
        Dim afParamDefaults() As Single = {14, 1, 20, 1, 20, 5}
        Dim afParamIncrStep() As Single = {1, 0.1, 1, 0.1, 1, -1}
        Dim afParamMaxRange() As Single = {250, 10, 250, 10, 250, 30}
        Dim afParamMinRange() As Single = {1, 0.1, 1, 0.1, 1, -1}
        Dim afParamOptMaxRange() As Single = {250, 10, 250, 10, 250, 30}
        Dim afParamOptStep() As Single = {20, 1, 10, 1, 10, 1}
        ' No parameter is flagged for optimization by default, but each optimizer array still
        ' needs one entry per parameter.
        Dim abOptParam() As Boolean = {False, False, False, False, False, False}
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Price Rate of Change - Divergence", "ROC-DS", sDESCRIPTION)
        InitializeDisplaySettings(sDescriptions.Length, sDescriptions, laLineColor, laLineStyle, Nothing)
        InitializeParameters(sParamLabels.Length, sParamLabels, eParamTypes, afParamDefaults)
        InitializeOptimization(afParamMinRange, afParamOptMaxRange, afParamOptStep, abOptParam)
    End Sub
    ''' <summary>
    ''' Only Periods drives the warmup, so a maximum Periods of 250 gives 250 records. The ATR
    ''' periods used for pivots add nothing.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is the largest Periods the caller may use (afMaxParm(0)), converted from Single to
        ' Integer.
        Return afMaxParm(0)
    End Function
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Covers the whole history. With no records, lEndRec is -1 and RunSignals returns without
        ' drawing.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    ''' <summary>
    ''' oDP must also be a COTDPBase, because the divergence step casts it with CType to read ArrTBO
    ''' and that cast throws otherwise. oPlot may be Nothing only when bPlot is False.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        'plot recs
        If lStartRec > lEndRec OrElse lEndRec < 0 Then
            ' An empty or reversed range, such as start 10 and end 9, produces nothing.
            Exit Sub
        End If
        'get the indicator
        Dim afROC() As Single
        ' The count is inclusive, so records 0 to 99 request 100 values. A False result stops the
        ' run with no signals or plot.
        If Not oIndicators.indPriceRateOfChange(lStartRec, lEndRec - lStartRec + 1, oDP.ArrClose, mafParamValue(0), afROC) Then
            Exit Sub
        End If
        'create the forward backward pivots
        Dim alROCPivotsInx(oDP.NumRec - 1) As Integer
        Dim alROCPivotsTyp(oDP.NumRec - 1) As Integer
        Dim alPricePivotsInx(oDP.NumRec - 1) As Integer
        Dim alPricePivotsTyp(oDP.NumRec - 1) As Integer
        Dim afUpperDivLine(oDP.NumRec - 1) As Single
        Dim afLowerDivLine(oDP.NumRec - 1) As Single
        'plot the indicator
        If bPlot Then
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afROC, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If
        'get the pivots
        If Not modVolumeSystemSignals.GetWTPivots(oDP, afROC, oIndicators, mafParamValue(1), mafParamValue(2), _
            alROCPivotsInx, alROCPivotsTyp, False, oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then
            Exit Sub
        End If
        ' This second pass uses its own sensitivity and ATR settings. A failure in either pass
        ' stops before any signal is written.
        If Not modVolumeSystemSignals.GetWTPivots(oDP, afROC, oIndicators, mafParamValue(3), mafParamValue(4), _
            alPricePivotsInx, alPricePivotsTyp, True, oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then
            Exit Sub
        End If
        'generate signals on divergence
        Call VolumeSystemsDivergence(lStartRec, lEndRec, afROC, oDP.ArrHigh, oDP.ArrLow, CType(oDP, COTDPBase).ArrTBO, mafParamValue(5), _
            alROCPivotsInx, alROCPivotsTyp, alPricePivotsInx, alPricePivotsTyp, _
            bPlot, afUpperDivLine, afLowerDivLine, oSignals, oPlot, manLineColor, manLineStyle, manLineWidth)
        'plot the scale to auto
        If bPlot Then
            ' Autoscale and signal drawing run last, so the plot includes every signal the
            ' divergence routine added.
            oPlot.PlotFullScaleAuto()
            oPlot.PlotFullSignals(oSignals)
        End If
    End Sub
End Class
