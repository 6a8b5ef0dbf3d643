' Computes a Bollinger Band width series, upper band minus lower band over the close prices, and
' either draws it as one line or returns it as entry filter data. Plot and GetEntryFilterData both
' go through BBBandwidth, which gets the bands from the indicator library and subtracts them. Its
' bPlot flag decides whether the series is drawn or only handed back.
Imports System.Drawing
Imports EldeLin

Public Class CBBBandwidth
    Inherits CIndicatorBase


    ''' <summary>
    ''' Parameter arrays are parallel by index: 0 is Periods (default 20, range 2 to 100, step 10)
    ''' and 1 is Deviations (default 2, range 0 to 10, step 1).
    ''' </summary>
    Public Sub New()

        Dim sName As String = "BB Bandwidth indicator"
        Dim asLineNames() As String = {"BB Bandwidth"}
        Dim acolLineColors() As Color = {Color.Violet}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim aiLineWidth() As Int16 = {1}
        Dim asParamNames() As String = {"Periods", "Deviations"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeFloat}
        Dim afParamDefaults() As Single = {20, 2.0F}
        Dim afParamMins() As Single = {2, 0}
        Dim afParamMaxs() As Single = {100, 10}
        Dim afOptMins() As Single = {2, 0}
        Dim afOptMaxs() As Single = {100, 10}
        Dim afOptSteps() As Single = {10, 1}
        Dim abDefaultOpt() As Boolean = {False, False}

        SeparateArrays = False
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeLevel)
        Call InitializeDescription("BB Bandwidth", "BB Bandwidth", sName)
        Call InitializeDisplaySettings(asLineNames.Length, asLineNames, acolLineColors, aenuLineStyle, aiLineWidth)
        Call InitializeParameters(asParamNames.Length, asParamNames, aenuParamTypes, afParamDefaults)
        Call InitializeParameterDisplaySettings(afParamMins, afParamMaxs)
        Call InitializeOptimization(afOptMins, afOptMaxs, afOptSteps, abDefaultOpt)


    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If Me.ParameterValue(0) < 1 Then
            sErrorDescription = "Invalid Periods"
            Return False
        End If

        If Me.ParameterValue(1) < 0 Then
            sErrorDescription = "Invalid Bandwidth"
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Nothing goes in for the output array because BBBandwidth reallocates it; here the values are
    ''' only drawn.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Call BBBandwidth(oDP, oIndicators, Nothing, oPlot, True)
    End Sub

    ''' <summary>
    ''' Long and short outputs get the same array, so both sides see identical values.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim afBandwidth() As Single

        bSeperateArrays = False

        If Not BBBandwidth(oDP, oIndicators, afBandwidth, Nothing, False) Then Return False

        afLongIndicator = afBandwidth
        afShortIndicator = afBandwidth

        Return True

    End Function

    Public Function BBBandwidth(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afBandwidth() As Single, _
                                ByVal oPlot As CSystemPlotExBase, ByVal bPlot As Boolean) As Boolean

        Dim i As Int32
        Dim afHistoricalIndicator() As Single
        Dim afUpperBand() As Single
        Dim afLowerBand() As Single

        ' Bands cover all NumRec close prices, and the third output is skipped with Nothing. A
        ' library failure returns False before afBandwidth is allocated.
        If Not oIndicators.indBollingerBands(0, oDP.NumRec, oDP.ArrClose, Me.ParameterValue(0), _
                                            Me.ParameterValue(1), afUpperBand, afHistoricalIndicator, _
                                            Nothing, afLowerBand) Then Return False

        ' A new array is zero-filled, so bars before the first full window stay 0.
        ReDim afBandwidth(0 To oDP.NumRec - 1)

        ' Starts at index Periods. If there are no more bars than that, the loop never runs and
        ' every value stays 0. Example: an upper band of 105 and a lower band of 95 give 10.
        For i = Me.ParameterValue(0) To oDP.NumRec - 1
            afBandwidth(i) = afUpperBand(i) - afLowerBand(i)
        Next i

        If bPlot Then
            ' The width series is passed again as both scale arrays, where CHATrend passes
            ' constant -1 and +1 arrays.
            Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afBandwidth, ArrLineColor(0), _
                                    LineStyle(0), LineWidth(0), afBandwidth, afBandwidth)
            Call oPlot.PlotFullScaleAuto(afBandwidth, afBandwidth)
        End If

        Return True

    End Function



End Class
