' Produces a trend series that is +1 when a Heiken Ashi close lies above the midpoint of the
' highest high and lowest low over Periods bars, and -1 otherwise. GetEntryFilterData does the
' work: it builds Heiken Ashi bars, or uses the raw bars when Periodicity is -7. It then gets
' rolling extremes from the indicator library and returns the series as both long and short data.
' Plot reuses that method and draws the result with constant -1 and +1 arrays.
Imports System.Drawing
Imports EldeLin

Public Class CHATrend
    Inherits CIndicatorBase

    ''' <summary>
    ''' One parameter, Periods: default 14, editable from 2 to 36, but optimized from 1 to 250 in
    ''' steps of 4.
    ''' </summary>
    Public Sub New()

        Dim sName As String = "Heiken Ashi Trend indicator"
        Dim asLineNames() As String = {"HA Trend"}
        Dim acolLineColors() As Color = {Color.Black}
        Dim aenuLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim aiLineWidth() As Int16 = {1}
        Dim asParamNames() As String = {"Periods"}
        Dim aenuParamTypes() As enuParamType = {enuParamType.enuParamTypePeriod}
        Dim afParamDefaults() As Single = {14}
        Dim afParamMins() As Single = {2}
        Dim afParamMaxs() As Single = {36}
        Dim afOptMins() As Single = {1}
        Dim afOptMaxs() As Single = {250}
        Dim afOptSteps() As Single = {4}
        Dim abDefaultOpt() As Boolean = {False}
        Dim abDefaultPaint() As Boolean = {False}

        SeparateArrays = False
        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)
        Call InitializeDescription("HA Trend", "HA Trend", sName)
        Call InitializeDisplaySettings(1, asLineNames, acolLineColors, aenuLineStyle, aiLineWidth)
        Call InitializeParameters(1, asParamNames, aenuParamTypes, afParamDefaults)
        Call InitializeParameterDisplaySettings(afParamMins, afParamMaxs, abDefaultPaint)
        Call InitializeOptimization(afOptMins, afOptMaxs, afOptSteps, abDefaultOpt)

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If Me.ParameterValue(0) < 1 Then
            sErrorDescription = "Invalid period"
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        Dim bOK As Boolean
        Dim afDummyOpen() As Single = New Single(0 To oDP.NumRec - 1) {}
        Dim afDummyHistogram() As Single = New Single(0 To oDP.NumRec - 1) {}
        Dim afTred() As Single = New Single(0 To oDP.NumRec - 1) {}
        Dim afHead() As Single = New Single(0 To oDP.NumRec - 1) {}
        Dim i As Int32

        ' bOK is passed as the separate-arrays flag and then overwritten by the return value, so
        ' only the return value gates drawing. The preallocated arrays are replaced by the
        ' returned series.
        bOK = GetEntryFilterData(oDP, oIndicators, afDummyOpen, afDummyHistogram, bOK)

        If Not bOK Then Exit Sub

        ' Fill arrays with -1 and +1, the two nonzero values the trend can take, for the plot's
        ' extra arrays and the scale.
        For i = 0 To oDP.NumRec - 1
            afTred(i) = -1
            afHead(i) = 1
        Next i

        Call oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afDummyOpen, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0), afTred, afHead)
        Call oPlot.PlotFullScaleAuto(afTred, afHead)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim i As Int32
        Dim iLast As Int32
        Dim iPeriods As Int32
        Dim bChart As Boolean
        Dim afCloseBars() As Single
        Dim afOpenBars() As Single
        Dim afHighBars() As Single
        Dim afLowBars() As Single
        Dim afHACloseBars() As Single
        Dim afBuff() As Single
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afHighest() As Single
        Dim afLowest() As Single
        Dim fHAClose As Single
        Dim fHAOpen As Single
        Dim fPrevHAClose As Single
        Dim fPrevHAOpen As Single

        iLast = oDP.NumRec - 1
        bChart = (oDP.Periodicity = -7)

        ReDim afBuff(0 To iLast)
        ReDim afHigh(0 To iLast)
        ReDim afLow(0 To iLast)
        ReDim afHACloseBars(0 To iLast)

        afCloseBars = oDP.ArrClose
        afOpenBars = oDP.ArrOpen
        afHighBars = oDP.ArrHigh
        afLowBars = oDP.ArrLow

        ' CInt rounds the Single parameter to a whole number, with halves going to the even value.
        iPeriods = CInt(Me.ParameterValue(0))

        If bChart Then
            ' Array assignment shares the data provider's arrays rather than copying them, so the
            ' buffers from ReDim are dropped on this path.
            afHigh = afHighBars
            afLow = afLowBars
            afHACloseBars = afCloseBars
        Else
            ' Starts at 1 because bar 0 has no previous bar, so index 0 of the high, low and close
            ' arrays stays 0 here.
            For i = 1 To iLast
                ' Example: O=10, H=12, L=9, C=11 gives a close of 10.5. With a previous open of 10
                ' and close of 10.4, the open is 10.2, the high is max(12, 10.2, 10.5)=12 and the
                ' low is min(9, 10.2, 10.5)=9.
                fHAClose = (afCloseBars(i) + afOpenBars(i) + afHighBars(i) + afLowBars(i)) / 4   ' Heiken Ashi Close
                ' While a previous Heiken Ashi value is 0, as on the first pass, the real previous
                ' bar's open or close is used instead.
                If fPrevHAOpen = 0 Then fPrevHAOpen = afOpenBars(i - 1)
                If fPrevHAClose = 0 Then fPrevHAClose = afCloseBars(i - 1)
                fHAOpen = (fPrevHAOpen + fPrevHAClose) / 2          ' Heiken Ashi Open
                afHigh(i) = System.Math.Max(afHighBars(i), System.Math.Max(fHAOpen, fHAClose))          ' Heiken Ashi High
                afLow(i) = System.Math.Min(afLowBars(i), System.Math.Min(fHAOpen, fHAClose))             ' Heiken Ashi Low
                afHACloseBars(i) = fHAClose
                fPrevHAClose = fHAClose
                fPrevHAOpen = fHAOpen
            Next i
        End If

        ' Extremes come from the Heiken Ashi highs and lows, or from the raw ones on the -7 path.
        ' A library failure returns False with the outputs untouched.
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, afHigh, iPeriods, afHighest) Then Return False
        If Not oIndicators.indLowestLow(0, oDP.NumRec, afLow, iPeriods, afLowest) Then Return False
        ' Bars before iPeriods stay 0. Example: a highest of 110 and a lowest of 90 give a
        ' midpoint of 100. A close of 101 yields 1, and exactly 100 yields -1 because the test is
        ' strictly greater.
        For i = iPeriods To iLast
            afBuff(i) = CInt(IIf(afHACloseBars(i) > (afHighest(i) + afLowest(i)) / 2, 1, -1))
        Next i

        afLongIndicator = afBuff
        afShortIndicator = afBuff
        bSeperateArrays = False
        GetEntryFilterData = True

    End Function


End Class
