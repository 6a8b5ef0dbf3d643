' Builds a trading system that computes the Relative Strength Index over closing prices and looks
' for divergence between its pivots and price pivots. CreateSignals works on a caller-chosen
' record range with no drawing, and CreatePlot works over all records with drawing. Both delegate
' to RunSignals, so the indicator, both pivot passes and the divergence step run in the same order
' either way. The constructor registers parameters in the order RunSignals reads them from
' mafParamValue.
Imports EldeLin
Imports System.Drawing
Imports System.Math

Public Class CSystemRSIDS
    Inherits CSystemBase
    '---------------------------------------------------------------------------
    'The RSI-DS system fires in the direction of the Relative Strength Index
    '   when it diverges from price direction.
    '---------------------------------------------------------------------------
    Public Sub New()
        Const sDESCRIPTION = "The RSI-DS system fires in the direction of the Relative Strength Index indicator when it diverges from price direction."
        ' Display entry 0 styles the RSI line and entry 2 the pivot points. The whole colour,
        ' style and width arrays also go to the divergence routine.
        Dim sDescriptions() As String = {"RSI-DS", "Divergence", "Pivot Points"}
        Dim laLineColor() As System.Drawing.Color = {Color.Orange, _
            Color.Cyan, Color.DarkGray}
        Dim laLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleDot, _
            enuLineStyle.enuLineStyleDot, enuLineStyle.enuLineStyleDot}
        ' Labels, types, defaults and ranges are parallel arrays. Index 0 feeds the RSI length, 1
        ' and 2 the RSI pivots, 3 and 4 the price pivots, and 5 the pivot tolerance.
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
        ' All flags are False, so an optimizer varies nothing unless the user enables a parameter.
        Dim abOptParam() As Boolean = {False, False, False, False, False, False}
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Relative Strength Index - Divergence", "RSI-DS", sDESCRIPTION)
        InitializeDisplaySettings(sDescriptions.Length, sDescriptions, laLineColor, laLineStyle, Nothing)
        InitializeParameters(sParamLabels.Length, sParamLabels, eParamTypes, afParamDefaults)
        InitializeOptimization(afParamMinRange, afParamOptMaxRange, afParamOptStep, abOptParam)
    End Sub
    ''' <summary>
    ''' For example, a maximum Periods of 30 yields a 30-record warmup. The pivot ATR settings are
    ''' not counted.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Warmup is the largest Periods the caller may use (afMaxParm(0)), converted from Single to
        ' Integer.
        Return afMaxParm(0)
    End Function
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' No plot object is passed here, so RunSignals must skip every oPlot call when bPlot is
        ' False.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' The range 0 to NumRec - 1 covers all data. Empty data makes lEndRec -1, and RunSignals
        ' exits.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub
    ''' <summary>
    ''' The divergence call casts oDP to COTDPBase for ArrTBO, so any other data provider type makes
    ''' CType throw.
    ''' </summary>
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        'plot recs
        If lStartRec > lEndRec OrElse lEndRec < 0 Then
            Exit Sub
        End If
        'get the indicator
        Dim afRSI() As Single
        ' The length argument is inclusive: start 20 and end 49 request 30 values. If the library
        ' returns False, nothing is plotted or signalled.
        If Not oIndicators.indRelStrengthIndex(lStartRec, lEndRec - lStartRec + 1, oDP.ArrClose, mafParamValue(0), afRSI) Then
            Exit Sub
        End If
        'create the forward backward pivots
        Dim alRSIPivotsInx(oDP.NumRec - 1) As Integer
        Dim alRSIPivotsTyp(oDP.NumRec - 1) As Integer
        Dim alPricePivotsInx(oDP.NumRec - 1) As Integer
        Dim alPricePivotsTyp(oDP.NumRec - 1) As Integer
        Dim afUpperDivLine(oDP.NumRec - 1) As Single
        Dim afLowerDivLine(oDP.NumRec - 1) As Single
        'plot the indicator
        If bPlot Then
            Call oPlot.PlotFullIndicator(lStartRec, lEndRec, afRSI, manLineColor(0), manLineStyle(0), manLineWidth(0))
        End If
        'get the pivots
        If Not modVolumeSystemSignals.GetWTPivots(oDP, afRSI, oIndicators, mafParamValue(1), mafParamValue(2), _
            alRSIPivotsInx, alRSIPivotsTyp, False, oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then
            Exit Sub
        End If
        ' Runs with the price sensitivity and ATR settings. Returning on either failure keeps the
        ' divergence step from running with incomplete pivots.
        If Not modVolumeSystemSignals.GetWTPivots(oDP, afRSI, oIndicators, mafParamValue(3), mafParamValue(4), _
            alPricePivotsInx, alPricePivotsTyp, True, oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then
            Exit Sub
        End If
        'generate signals on divergence
        Call VolumeSystemsDivergence(lStartRec, lEndRec, afRSI, oDP.ArrHigh, oDP.ArrLow, CType(oDP, COTDPBase).ArrTBO, mafParamValue(5), _
            alRSIPivotsInx, alRSIPivotsTyp, alPricePivotsInx, alPricePivotsTyp, _
            bPlot, afUpperDivLine, afLowerDivLine, oSignals, oPlot, manLineColor, manLineStyle, manLineWidth)
        'plot the scale to auto
        If bPlot Then
            ' Scaling and signal drawing come after the divergence step so the chart shows the
            ' signals it just created.
            oPlot.PlotFullScaleAuto()
            oPlot.PlotFullSignals(oSignals)
        End If
    End Sub
End Class
