''' <summary>
''' Turns price bars into a zero-based trend direction line, using pivots judged against a Wilder
''' volatility series and two parameters, Sensitivity and ATR Period. Plot and GetEntryFilterData
''' both go through CalculateIndicator. It computes the volatility series, seeds pivot state with
''' indInitializeWTPivots, then advances that state bar by bar through indWTPivots. Each bar reports
''' the trend flag from that state, or 0 until enough pivot and trend history exists. Long and short
''' filters share one array.
''' </summary>
Public Class CPivotDirection
    Inherits EldeLin.CIndicatorBase

    Public Sub New()

        MyBase.InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeZeroBased)

        MyBase.InitializeDescription("Pivot Direction Indicator", "PD", "Pivot Direction Indicator")

        Dim sDisplayNames() As String = {"Pivot Direction"}
        Dim aclrLineColor() As Drawing.Color = {Drawing.Color.Gray}
        Dim aeLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Short = {1}
        MyBase.InitializeDisplaySettings(sDisplayNames.Length, sDisplayNames, aclrLineColor, aeLineStyle, anLineWidth)

        Dim sParamNames() As String = {"Sensitivity", "ATR Period"}
        Dim aeParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger}
        Dim afParamValue() As Single = {1.0!, 14}
        MyBase.InitializeParameters(sParamNames.Length, sParamNames, aeParamType, afParamValue)

        Dim afParamIncrement() As Single = {0.0!, 2.0!}
        Dim afParamMinimum() As Single = {5.0!, 100.0!}
        Dim afParamMaximum() As Single = {0.25!, 1.0!}
        Dim abParamOptimize() As Boolean = {False, False}
        Dim afParamStep() As Single = {0.0!, 2.0!}
        Dim afParamMin() As Single = {5.0!, 100.0!}
        MyBase.InitializeParameterDisplaySettings(afParamStep, afParamMin)
        MyBase.InitializeOptimization(afParamIncrement, afParamMinimum, afParamMaximum, abParamOptimize)

    End Sub

    ''' <summary>
    ''' Both values must be strictly positive, and one message serves either failure.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        If MyBase.ParameterValue(0) > 0 And MyBase.ParameterValue(1) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameter must be greater than zero."
            Return False
        End If
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afIndicator() As Single
        If (CalculateIndicator(0, oDP.NumRec, MyBase.ParameterValue(0), MyBase.ParameterValue(1), oDP, oIndicators, afIndicator) = True) Then
            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, afIndicator, manLineColor(0), LineStyle(0), LineWidth(0), Nothing, Nothing)
            oPlot.PlotFullScaleAuto()
        End If
    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        Dim afIndicator() As Single = Nothing
        Dim bReturn As Boolean
        bReturn = CalculateIndicator(0, oDP.NumRec, MyBase.ParameterValue(0), MyBase.ParameterValue(1), oDP, oIndicators, afLongIndicator)

        ' Both outputs refer to the one array, matching bSeperateArrays = False, so a change made
        ' through either shows in both.
        afShortIndicator = afLongIndicator
        bSeperateArrays = False
        Return bReturn
    End Function

    Private Function CalculateIndicator(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal fSense As Single, ByVal nATRPeriods As Integer, ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByRef afIndicator() As Single) As Boolean

        Dim bPivotFlag As Boolean
        Dim fTrendLevel As Single
        Dim nPivotFlag As Integer
        Dim nTrendFlag As Integer
        Dim anLastPivotBar() As Integer
        Dim afLastPivotLevel() As Single
        Dim nLoopCnt As Integer
        Dim nNumDays As Integer
        Dim afVolatility() As Single
        Dim anLastTrendBar() As Integer
        Dim afLastTrendLevel() As Single

        ' Both arrays are resized before the length check, so even a False result hands back a
        ' zero-filled array of NumRec elements.
        ReDim afVolatility(oDP.NumRec - 1)
        ReDim afIndicator(oDP.NumRec - 1)

        ' The series needs at least ATR Period + 2 records; with the default of 14, a 15-bar
        ' series returns False and a 16-bar series continues.
        If nATRPeriods + 1 > oDP.NumRec - 1 Then
            Return False
        End If

        nNumDays = 2

        ' With nNumDays = 2, each tracking array holds indices 0 to 3, and index 2 is the one the
        ' loop tests.
        ReDim anLastPivotBar(nNumDays + 1)
        ReDim afLastPivotLevel(nNumDays + 1)
        ReDim anLastTrendBar(nNumDays + 1)
        ReDim afLastTrendLevel(nNumDays + 1)

        If oIndicators.indWildersVolatility(0, oDP.NumRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nATRPeriods, afVolatility) = False Then
            Return False
        End If

        ' Seeds the trend and pivot state from the price arrays, with ATR Period + 1 as the last
        ' argument; a failure here aborts the calculation.
        If oIndicators.indInitializeWTPivots(oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nTrendFlag, fTrendLevel, nPivotFlag, _
                                             anLastPivotBar, afLastPivotLevel, anLastTrendBar, afLastTrendLevel, bPivotFlag, nNumDays, nATRPeriods + 1) = False Then
            Return False
        End If
        ' The start record passed in is replaced here. The loop begins at the later of the first
        ' pivot bar and the first trend bar, and earlier bars keep the zero written by ReDim.
        nStartRec = Math.Max(anLastPivotBar(0), anLastTrendBar(0))
        For nLoopCnt = nStartRec To nNumRec - 1

            ' The same state variables and tracking arrays go to every call in ascending bar
            ' order, so each bar continues from the state left by the one before.
            oIndicators.indWTPivots(oDP.ArrHigh(nLoopCnt), oDP.ArrLow(nLoopCnt), oDP.ArrClose(nLoopCnt), oDP.ArrClose, nLoopCnt, nTrendFlag, fTrendLevel, nPivotFlag, _
                         anLastPivotBar, afLastPivotLevel, anLastTrendBar, afLastTrendLevel, fSense, bPivotFlag, afVolatility)

            ' 0 means no confirmed direction yet, because both histories need a nonzero bar at
            ' index nNumDays.
            If (anLastTrendBar(nNumDays) = 0) Or (anLastPivotBar(nNumDays) = 0) Then
                afIndicator(nLoopCnt) = 0
            Else
                afIndicator(nLoopCnt) = nTrendFlag
            End If
        Next nLoopCnt

        Return True

    End Function

End Class
