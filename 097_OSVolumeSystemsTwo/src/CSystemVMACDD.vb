' Builds a divergence system on a volume weighted MACD. It computes the MACD from two periods,
' finds pivots on the MACD and then on price with separate sensitivity and ATR settings, and
' passes both pivot sets to VolumeSystemsDivergence to place the signals. CreateSignals and
' CreatePlot share RunSignals, and the plot path also draws the MACD, the pivots and the signals.
' The order matters: the MACD must exist before either pivot pass, and both pivot passes must
' succeed before the divergence step reads their arrays.
Imports System.Drawing
Imports EldeLin


Public Class CSystemVMACDD
    Inherits CSystemBase

    Public Sub New()

        'Construct a new system and configure
        Dim sDESC As String = "The VMACD-D system fires in the direction of the Volume Weighted MACD indicator when it diverges from price direction."

        'Display settings
        Dim sLineNames As String() = {"VMACD", "Divergence", "Pivot Points"}
        ' Index 0 colors the MACD line and index 2 the pivot marks, and the full arrays go to
        ' VolumeSystemsDivergence.
        Dim manLineColor As Color() = {Color.Orange, Color.Cyan, Color.DarkGray}
        Dim manLineStyle As enuLineStyle() = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        'Parameter settings
        Dim sParamNames As String() = {"Short Periods", "Long Periods", "Sensitivity", "ATR Periods", "Price Sensitivity", "Price ATR Periods", "Pivot Tolerance"}
        ' Parameters 0 and 1 are the MACD periods, 2 and 3 drive the indicator pivot pass, and 4
        ' and 5 drive the price pivot pass. Parameter 6, rounded with CInt, is the pivot
        ' tolerance.
        Dim alParamTypes As enuParamType() = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod}
        Dim afParamDefaultValues As Single() = {14, 21, 1, 20, 1, 20, 5}

        'Optimization settings
        Dim afOptMaxStepValues As Single() = {1, 2, 0.1, 1, 0.1, 1, -1}
        Dim afOptMaxStartValues As Single() = {250, 250, 10, 250, 10, 250, 30}
        Dim afOptStepValues As Single() = {1, 2, 0.1, 1, 0.1, 1, -1}
        Dim afOptStartValues As Single() = {250, 250, 10, 250, 10, 250, 30}
        Dim afOptStoppValues As Single() = {20, 20, 1, 10, 1, 10, 1}
        Dim abOptRunFlags As Boolean() = {False, False, False, False, False, False, False}

        Call InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        Call InitializeDescription("Volume Weighted MACD - Divergence", "VMACD-D", sDESC)
        Call InitializeDisplaySettings(sLineNames.Length, sLineNames, manLineColor, manLineStyle, Nothing)
        Call InitializeParameters(sParamNames.Length, sParamNames, alParamTypes, afParamDefaultValues)
        Call InitializeOptimization(afOptStepValues, afOptStartValues, afOptStoppValues, abOptRunFlags)

    End Sub

    ''' <summary>
    ''' Warmup is the longer of the two MACD periods, 21 with the defaults 14 and 21, and the
    ''' sensitivity and ATR periods are not counted.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return Math.Max(ParameterValue(0), ParameterValue(1))

    End Function


    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    ''' <summary>
    ''' Creates a plot of the system for backtest and optimization charts.  
    ''' </summary>
    ''' <param name="oDP">Requires the OHLCV price array data.</param>
    ''' <param name="oIndicators">Requires the Indicator library.</param>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)


        ' Covers all records with drawing turned on.
        Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    'Purpose: Runs signals for either Plot or SIgnals.
    'Assumes: CNSDPBase is propertly sized.
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As IOTSignals, ByVal oIndicators As CIndicatorLibBase, oPlot As IOTSystemPlot, ByVal bPlot As Boolean)

        Dim afVMACD() As Single
        Dim alVMACDHSH(), alVMACDHBH(), alVMACDLSH(), alVMACDLBH() As Integer
        Dim oVMACD As CIndicatorBase
        Dim bTemp As Boolean

        ' Only an inverted range or one ending before record 0 stops the run, and the range is
        ' passed on without a warmup offset.
        If lStartRec > lEndRec OrElse lEndRec < 0 Then
            Exit Sub
        End If

        'Create the first indicator
        oVMACD = New CVolWeightedMACD
        ' Parameters 0 and 1 go straight into the indicator's settings 0 and 1. Unlike the
        ' crossover systems, nothing checks here that the first period is shorter.
        oVMACD.ParameterValue(0) = CInt(ParameterValue(0))
        oVMACD.ParameterValue(1) = CInt(ParameterValue(1))

        ' Get VWMACD data in afVMACD
        If Not oVMACD.GetEntryFilterData(oDP, oIndicators, afVMACD, afVMACD, bTemp) _
            Then Exit Sub


        'Divergence uses pivot points and thus needs 2 passes: on the indicator , then on price.
        'First the indicator
        ReDim alVMACDLSH(oDP.NumRec - 1)
        ' The pivot arrays are sized to every record, index 0 to NumRec - 1, regardless of the
        ' requested range.
        ReDim alVMACDLBH(oDP.NumRec - 1)
        ReDim alVMACDHBH(oDP.NumRec - 1)
        ReDim alVMACDHSH(oDP.NumRec - 1)

        If bPlot Then
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afVMACD, ManLineColor(0), ManLineStyle(0), ManLineWidth(0), afVMACD, afVMACD)
        End If

        'Indicator
        If Not GetWTPivots(oDP, afVMACD, oIndicators, ParameterValue(2), CInt(ParameterValue(3)), alVMACDLSH, alVMACDLBH, False,
                             oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then Exit Sub


        'Price
        If Not GetWTPivots(oDP, afVMACD, oIndicators, ParameterValue(4), CInt(ParameterValue(5)), alVMACDHSH, alVMACDHBH, True,
                             oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then Exit Sub


        ' The indicator pivots (the LSH and LBH arrays) are compared against the price pivots (HSH
        ' and HBH), with the high, low and ArrTBO data supplied. Any False from a pivot pass has
        ' already ended the run before this call.
        VolumeSystemsDivergence(lStartRec, lEndRec, afVMACD, oDP.ArrHigh, oDP.ArrLow, oDP.ArrTBO,
                      CInt(ParameterValue(6)), alVMACDLSH, alVMACDLBH, alVMACDHSH, alVMACDHBH, bPlot, afVMACD, afVMACD, oSignals, oPlot,
                      manLineColor, manLineStyle, manLineWidth)

        ' Scaling and signal drawing come last, so they include everything VolumeSystemsDivergence
        ' wrote into oSignals.
        If bPlot Then
            oPlot.PlotFullScaleAuto(afVMACD, afVMACD)
            oPlot.PlotFullSignals(oSignals, afVMACD, afVMACD)
        End If


    End Sub

End Class
