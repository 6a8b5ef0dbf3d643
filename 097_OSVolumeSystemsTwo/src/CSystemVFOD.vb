' Builds a divergence system on the Volume Flow Oscillator. It computes the oscillator, finds
' pivots on the oscillator and then on price, and hands both pivot sets to
' VolumeSystemsDivergence, which places the signals. CreateSignals and CreatePlot both call
' RunSignals, and the plot path also draws the oscillator, the pivots and the signals. Both
' GetWTPivots passes must fill their arrays before the divergence step reads them, and if either
' pass returns False the run ends.
Imports System.Drawing
Imports EldeLin

Public Class CSystemVFOD
    Inherits CSystemBase

    Public Sub New()

        'Construct a new system and configure
        Dim sDESC As String = "The VFO-D system fires in the direction of the Volume Weighted VFO indicator when it diverges from price direction."

        'Display settings
        Dim sLineNames As String() = {"VFO", "Divergence", "Pivot Points"}
        ' Index 0 colors the oscillator line and index 2 the pivot marks passed to GetWTPivots,
        ' while the whole arrays go to VolumeSystemsDivergence.
        Dim manLineColor As Color() = {Color.Blue, Color.Cyan, Color.DarkGray}
        Dim manLineStyle As enuLineStyle() = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}

        'Parameter settings
        Dim sParamNames As String() = {"Periods", "Smoothing", "Sensitivity", "ATR Periods", "Price Sensitivity", "Price ATR Periods", "Pivot Tolerance"}
        ' Parameters 0 and 1 configure the oscillator, 2 and 3 the indicator pivot pass, and 4 and
        ' 5 the price pivot pass. Parameter 6, rounded with CInt, is the pivot tolerance given to
        ' VolumeSystemsDivergence.
        Dim alParamTypes As enuParamType() = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypePeriod}
        Dim afParamDefaultValues As Single() = {20, 10, 1, 20, 1, 20, 5}

        'Optimization settings
        Dim afOptMaxStepValues As Single() = {1, 0, 0.1, 1, 0.1, 1, -1}
        Dim afOptMaxStartValues As Single() = {250, 250, 10, 250, 10, 250, 30}
        Dim afOptStepValues As Single() = {2, 0, 0.1, 1, 0.1, 1, -1}
        Dim afOptStartValues As Single() = {250, 250, 10, 250, 10, 250, 30}
        Dim afOptStoppValues As Single() = {20, 10, 1, 10, 1, 10, 1}
        Dim abOptRunFlags As Boolean() = {False, False, False, False, False, False, False}

        Call InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        Call InitializeDescription("Volume Flow Oscillator - Divergence", "VFO-D", sDESC)
        Call InitializeDisplaySettings(sLineNames.Length, sLineNames, manLineColor, manLineStyle, Nothing)
        Call InitializeParameters(sParamNames.Length, sParamNames, alParamTypes, afParamDefaultValues)
        Call InitializeOptimization(afOptStepValues, afOptStartValues, afOptStoppValues, abOptRunFlags)

    End Sub


    ''' <summary>
    ''' Only the oscillator's first period counts toward warmup, 20 by default, and the smoothing
    ''' and ATR periods are left out.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Return ParameterValue(0)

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

        Dim afVFO() As Single
        Dim alHSH(), alHBH(), alLSH(), alLBH() As Integer
        Dim oVFO As CIndicatorBase

        Dim bTemp As Boolean

        ' Stops on an inverted range or one that ends before record 0. No warmup offset is
        ' applied, so the range goes on unchanged to the plotting and divergence calls.
        If lStartRec > lEndRec OrElse lEndRec < 0 Then
            Exit Sub
        End If

        'Create the first indicator
        oVFO = New CVolumeFlowOscillator
        oVFO.ParameterValue(0) = CInt(ParameterValue(0))
        oVFO.ParameterValue(1) = CInt(ParameterValue(1))

        ' Get VW VFO data in afVFO
        If Not oVFO.GetEntryFilterData(oDP, oIndicators, afVFO, afVFO, bTemp) _
            Then Exit Sub


        'Divergence uses pivot points and thus needs 2 passes: on the indicator , then on price.
        'First the indicator
        ReDim alLSH(oDP.NumRec - 1)
        ' All four pivot arrays span every record, index 0 to NumRec - 1, whatever lStartRec and
        ' lEndRec are.
        ReDim alLBH(oDP.NumRec - 1)
        ReDim alHBH(oDP.NumRec - 1)
        ReDim alHSH(oDP.NumRec - 1)


        If bPlot Then
            oPlot.PlotFullIndicator(lStartRec, lEndRec, afVFO, ManLineColor(0), ManLineStyle(0), ManLineWidth(0), afVFO, afVFO)
        End If

        'Indicator
        If Not GetWTPivots(oDP, afVFO, oIndicators, ParameterValue(2), CInt(ParameterValue(3)), alLSH, alLBH, False,
                             oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then Exit Sub


        'Price
        If Not GetWTPivots(oDP, afVFO, oIndicators, ParameterValue(4), CInt(ParameterValue(5)), alHSH, alHBH, True,
                             oPlot, bPlot, manLineColor(2), manLineStyle(2), manLineWidth(2)) Then Exit Sub


        ' The indicator pivots in alLSH and alLBH are compared against the price pivots in alHSH
        ' and alHBH, with the high, low and ArrTBO arrays of the data passed along. Signals go
        ' into oSignals over the unchanged lStartRec to lEndRec range.
        VolumeSystemsDivergence(lStartRec, lEndRec, afVFO, oDP.ArrHigh, oDP.ArrLow, oDP.ArrTBO,
                      CInt(ParameterValue(6)), alLSH, alLBH, alHSH, alHBH, bPlot, afVFO, afVFO, oSignals, oPlot,
                      manLineColor, manLineStyle, manLineWidth)

        ' Signals are drawn last, after VolumeSystemsDivergence has filled oSignals.
        If bPlot Then
            oPlot.PlotFullScaleAuto(afVFO, afVFO)
            oPlot.PlotFullSignals(oSignals, afVFO, afVFO)
        End If


    End Sub

End Class
