' Computes a historical volatility line from closing prices alone: a one-bar rate of change
' divided by 100, then a 10-bar standard deviation, then a multiplication by the square root of
' 260. Unlike the option indicators, it needs no option data. The constructor registers one blue
' plot, ValidParameters accepts anything, and Plot draws the result of GetEntryFilterData as a
' line over all bars, then auto-scales on it.
Imports System.Drawing
Imports EldeLin

Public Class CHistoricalVolatility
    Inherits CIndicatorBase

    Public Sub New()
        MyBase.New()

        Dim sDescription As String
        Dim asparameters(), asPlotName() As String
        Dim astrColors() As Color
        Dim styles() As enuLineStyle
        Dim widths() As Short
        Dim aenuTypes() As enuParamType
        Dim afMin(), afMax() As Single, bAllOptimizes() As Boolean, bAllDisplay() As Boolean
        Dim afStep() As Single
        Dim afDefault(), afDisplayMin(), afDisplayMax() As Single

        sDescription = "Historical Volatility indicator"

        ReDim asPlotName(0)
        asPlotName(0) = "Historical Volatility"

        ReDim astrColors(0)
        astrColors(0) = Color.Blue

        ReDim styles(0)
        styles(0) = enuLineStyle.enuLineStyleSolid

        ReDim widths(0)
        widths(0) = 1

        ReDim asparameters(1)
        asparameters(0) = "Multiplier"
        asparameters(1) = "ATR Periods"

        ReDim aenuTypes(1)
        aenuTypes(0) = enuParamType.enuParamTypeFloat
        aenuTypes(1) = enuParamType.enuParamTypeInteger

        ReDim afDefault(1)
        afDefault(0) = 10.0!
        afDefault(1) = 14.0!

        ReDim afDisplayMin(1)
        afDisplayMin(0) = 2.0!
        afDisplayMin(1) = 2.0!

        ReDim afDisplayMax(1)
        afDisplayMax(0) = 20.0!
        afDisplayMax(1) = 36.0!

        ReDim afMin(1)
        afMin(0) = 1.0!
        afMin(1) = 1.0!

        ReDim afMax(1)
        afMax(0) = 100.0!
        afMax(1) = 250.0!

        ReDim afStep(1)
        afStep(0) = 1.0!
        afStep(1) = 4.0!

        ReDim bAllOptimizes(1)
        bAllOptimizes(0) = False
        bAllOptimizes(1) = False

        ReDim bAllDisplay(1)
        bAllDisplay(0) = False
        bAllDisplay(1) = False

        MyBase.SeparateArrays = False

        MyBase.InitializeIndicator(enuIndicatorType.enuIndicatorTypeZeroBased)

        MyBase.InitializeDescription("Historical Volatility", "HistVol", sDescription)

        MyBase.InitializeDisplaySettings(1, asPlotName, astrColors, _
            styles, widths)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        Return True


    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afLong(oDP.NumRec - 1) As Single
        Dim afShort(oDP.NumRec - 1) As Single
        Dim bSeperate As Boolean

        If Not Me.GetEntryFilterData(oDP, oIndicators, afLong, afShort, bSeperate) Then
            Exit Sub
        End If

        oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afLong, Me.ArrLineColor(0), _
            Me.ArrLineStyle(0), Me.ArrLineWidth(0), afLong, afLong)

        oPlot.PlotFullScaleAuto(afLong, afLong)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByRef afLongIndicator() As Single, _
            ByRef afShortIndicator() As Single, _
            ByRef bSeperateArrays As Boolean) As Boolean

        Dim nLastRec As Integer = oDP.NumRec - 1
        ' ReDim starts the output at all zeros, so any bar the standard deviation call leaves
        ' unwritten plots as 0.
        ReDim afLongIndicator(nLastRec)

        Dim afTemp(nLastRec) As Single
        ' Rate of change is taken over all nLastRec + 1 closes with a period of 1, into a scratch
        ' array; a False result stops the method.
        If Not oIndicators.indPriceRateOfChange(0, nLastRec + 1, oDP.ArrClose(), 1, afTemp) Then Return False

        ' Starting at 1 leaves index 0 as returned; each later value is divided by 100, so 2.5
        ' becomes 0.025.
        For i As Integer = 1 To nLastRec
            afTemp(i) /= 100
        Next

        ' The period-10 standard deviation starts at index 10 and covers nLastRec + 1 - 10 bars,
        ' so it ends on the last bar; with 100 bars it covers indices 10 to 99.
        If Not oIndicators.indStdDev(10, nLastRec + 1 - 10, afTemp, 10, afLongIndicator) Then Return False

        ' The square root of 260 is about 16.12, so a deviation of 0.01 becomes about 0.161 after
        ' the loop below.
        Dim fRootOfTradeYears As Single = System.Math.Sqrt(260)

        For i As Integer = 0 To nLastRec
            afLongIndicator(i) *= fRootOfTradeYears
        Next
        ' The long and short outputs share this one array.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False

        Return True

    End Function


End Class
