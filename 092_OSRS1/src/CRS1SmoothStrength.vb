' Computes an oscillator that compares the chart's closes with the closes of a reference symbol,
' which defaults to "$SPX". The constructor registers four parameters: periods, smoothing periods,
' units and the symbol. Plot draws the result, and GetEntryFilterData returns it as filter data;
' both call PlotIndicator. PlotIndicator first takes a simple moving average of each close series
' over the smoothing periods. It then passes both averages to indRelativeStrength and pads the
' result to one value per bar.
Imports EldeLin
Imports OSIndi


Public NotInheritable Class CRS1SmoothStrength
    Inherits CIndicatorBase

#Region " Parameter Constant "
    Private Const mnPARAM_PERIOD As Integer = 0
    Private Const mnPARAM_SMOOTH As Integer = 1
    Private Const mnPARAM_UNIT As Integer = 2
    Private Const mnPARAM_SYMBOL As Integer = 3
#End Region

    ''' <summary>
    ''' The lowest finite Single, written into bars that have no computed value.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38

    Public Sub New()
        MyBase.New()


        Call InitializeIndicator(enuIndicatorType.enuIndicatorTypeOscillator)

        Call InitializeDescription("RS1 Smooth Strength", "RSS", "")


        'display settings
        Dim asPlot() As String = New String() {"Indicator"}
        ' One entry per array gives one plotted line, so anPlotColor.Length passes a count of 1.
        Dim anPlotColor() As System.Drawing.Color = New System.Drawing.Color() {System.Drawing.Color.Orange}
        Dim anPlotStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid}

        Call InitializeDisplaySettings(anPlotColor.Length, asPlot, anPlotColor, anPlotStyle, Nothing)


        'parameter settings
        Dim asParamNames() As String = New String() {"Periods", "Smoothing Periods", "Units", "Reference Symbol"}
        Dim anParamTypes() As enuParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeString}
        ' Defaults are 20 periods, 10 smoothing periods and unit 2; the symbol's default text is
        ' set separately through InitializeParametersString.
        Dim afParam() As Single = New Single() {20, 10, 2, 0}

        Call InitializeParameters(asParamNames.Length, asParamNames, anParamTypes, afParam)


        ' These arrays hold one value per parameter, in the order of the constants above, for
        ' InitializeOptimization.
        Dim afParamM() As Single = New Single() {2, 0, 1, 0}
        Dim afParamX() As Single = New Single() {30, 100, 2, 0}
        Dim afParamS() As Single = New Single() {4, 1, 1, 0}
        Dim abParamI() As Boolean = New Boolean() {False, False, False, False}


        Dim afParamDef() As Single = New Single() {2, 0, 1, 0}
        Dim afParamInc() As Single = New Single() {100, 100, 2, 0}

        ' Index 3 is mnPARAM_SYMBOL, so "$SPX" becomes the reference symbol's default text.
        Dim anParamString() As Integer = New Integer() {3}
        Dim asParamString() As String = New String() {"$SPX"}

        Dim abSysParam() As Boolean = New Boolean() {False, False, True, False} '- this determines which parameter will get listed in the system settings screen


        Call InitializeParametersString(anParamString.Length, anParamString, asParamString)

        ' New Integer(3) makes four elements, indices 0 to 3, one for each parameter constant.
        Dim anParamScrType() As Integer = New Integer(3) {}
        anParamScrType(mnPARAM_PERIOD) = 0             '- set 0 if Nothing (Scale factor is Year)
        anParamScrType(mnPARAM_SMOOTH) = 0             '- set 0 if Nothing (Scale factor is Year)
        anParamScrType(mnPARAM_UNIT) = 2             '- set 2 if Day
        anParamScrType(mnPARAM_SYMBOL) = 0             '- set 0 if Nothing (Scale factor is Year)

        '--- default Numerator
        Dim anDefaultNumeratorNDenominators As Int32()() = New Int32()() {New Int32() {0, 0}, New Int32() {0, 0}, New Int32() {1, 2}, New Int32() {0, 0}}

        Dim asDefaultNumeratorNDenominators As String()() = New String()() {New String() {"", ""}, New String() {"", ""}, New String() {"Price", "Return"}, New String() {"", ""}}

        Call InitializeParameterDisplaySettings(afParamDef, afParamInc, abSysParam, anParamScrType, anDefaultNumeratorNDenominators, asDefaultNumeratorNDenominators)

        Call InitializeOptimization(afParamM, afParamX, afParamS, abParamI)
    End Sub


    ''' <summary>
    ''' Accepts periods 2 to 100, smoothing of one or more, and unit 1 or 2; any other case leaves
    ''' the result False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        ' The checks run in order and only the first failing one sets sErrorDescription.
        If ParameterValue(mnPARAM_PERIOD) < 2 Then
            sErrorDescription = "Period must be greater than two (2)."
        ElseIf ParameterValue(mnPARAM_SMOOTH) <= 0 Then
            sErrorDescription = "Smoothing Period must be positive."
        ElseIf ParameterValue(mnPARAM_PERIOD) > 100 Then
            sErrorDescription = "Period must be less than one hundred (100)."
        ElseIf ParameterValue(mnPARAM_UNIT) < 1 Or ParameterValue(mnPARAM_UNIT) > 2 Then
            sErrorDescription = "Invalid Unit value!"
        Else
            ValidParameters = True
        End If
    End Function


    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)
        Dim afNotUsed() As Single = Nothing

        ' PlotIndicator fills afNotUsed ByRef; the array is discarded here because only the
        ' drawing is wanted.
        Call PlotIndicator(oDP, afNotUsed, oIndicators, oPlot, True)
    End Sub


    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        bSeperateArrays = False

        ' The same calculation runs with no plot object, and the caller receives the filled array.
        If Not PlotIndicator(oDP, afLongIndicator, oIndicators, Nothing, False) Then Return False

        ' Long and short get the same array reference, which matches bSeperateArrays = False.
        afShortIndicator = afLongIndicator
        Return True
    End Function


    Private Function PlotIndicator(ByVal oDP As CNSDPBase, ByRef afIndicator() As Single, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bShouldPlot As Boolean) As Boolean
        ' The Single parameter converts to the enum, so 2 becomes the member with value 2.
        Dim nUnit As enuUnitType = ParameterValue(mnPARAM_UNIT)
        Dim bResult As Boolean

        '--- Validate...
        If oDP.NumRec <= 0 Then Return False


        Dim nPeriods As Integer = ParameterValue(mnPARAM_PERIOD)
        Dim nSmoothPeriods As Integer = ParameterValue(mnPARAM_SMOOTH)


        ' The lookback must be shorter than the bar count; for example, 20 periods need at least
        ' 21 bars.
        If nPeriods >= oDP.NumRec Then Return False

        Dim sSymbol As String = ParameterValueString(mnPARAM_SYMBOL)
        Dim oNSDP As CNSDPBase = oDP
        ' The reference series is requested as a US stock with the same periodicity and
        ' compression as the chart, so that its bars line up with oDP.
        Dim oDPEx As CNSDPBase = oNSDP.GetDPEx(sSymbol, "US", "", enuSymbolType.enuSymbolTypeStock, oDP.Periodicity, oDP.Compression)

        If IsNothing(oDPEx) Then Return False
        If oDPEx.NumRec <= 0 Then Return False


        '--- Initialize...
        Dim nArraySize As Integer = oDP.NumRec


        '--- Calculate...
        Dim afClose As Single()
        Dim nValidBegin As Integer

        ' The code afterwards reads afClose, nValidBegin and nArraySize as the range to compute.
        ' When this call returns False nothing is computed and bResult stays False.
        If CIndicatorLib.GetCloseArrays(oDP, oDPEx, afClose, nValidBegin, nArraySize) Then
            Dim afSmoothSymbol() As Single
            Dim afSmooth() As Single

            ' The first average uses the chart's own closes and the second uses afClose;
            ' indRelativeStrength receives them in that order.
            If Not oIndicators.indSimpleMovAvg(nValidBegin, nArraySize, oDP.ArrClose, nSmoothPeriods, afSmoothSymbol) Then Return False
            If Not oIndicators.indSimpleMovAvg(nValidBegin, nArraySize, afClose, nSmoothPeriods, afSmooth) Then Return False

            bResult = oIndicators.indRelativeStrength(nValidBegin, nArraySize, nPeriods, nUnit, afSmoothSymbol, afSmooth, afIndicator)


            '--- If necessary, set all bars after the calculated range to unspecified
            If afIndicator.Length < oDP.NumRec Then
                ' ReDim Preserve keeps the computed values and extends the array to one slot per
                ' chart bar.
                ReDim Preserve afIndicator(oDP.NumRec - 1)

                ' Padding starts on the first bar after the computed range. For example, with 100
                ' bars and a range ending at 97, bars 98 and 99 are padded.
                For i As Integer = nValidBegin + nArraySize To oDP.NumRec - 1
                    afIndicator(i) = FLT_FLOOR
                    ' The final bar copies its neighbour. If only bar 99 is padded, it repeats the
                    ' last computed value; otherwise it repeats FLT_FLOOR.
                    If i > 0 AndAlso i + 1 = oDP.NumRec Then afIndicator(i) = afIndicator(i - 1)
                Next
            End If


            '--- Plot indicator
            If bResult And bShouldPlot And Not IsNothing(oPlot) Then
                ' Parentheses pass the array by value, so the callee cannot replace the reference.
                ' Drawing starts nPeriods bars into the range, so a range beginning at 0 with 20
                ' periods draws from bar 20.
                Call oPlot.PlotFullIndicator(nValidBegin + nPeriods, nArraySize + nValidBegin - 1, (afIndicator), manLineColor(0), manLineStyle(0), manLineWidth(0), (afIndicator), (afIndicator))

                Call oPlot.PlotFullScaleAuto((afIndicator), (afIndicator))
            End If
        End If


        '--- Cleanup...
        oNSDP = Nothing


        ' This result reflects only indRelativeStrength; any earlier failure returns False.
        Return bResult
    End Function

End Class
