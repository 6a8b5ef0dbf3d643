''' <summary>
''' The money zone as it develops: on each bar the value area high (upper, long array) and low
''' (lower, short array) of the session so far, with the lookback days before it. The Money Zone
''' systems use it when their Developing box is checked.
''' </summary>
Public Class CDevelopingMoneyZone
    Inherits EldeLin.CIndicatorBase

    ''' <summary>
    ''' The parameter arrays below are positional and share one order, so index 0 is Size, 1 Unit, 2
    ''' Lookback EOD and 3 Lookback RT. ParameterValue(n) in the other methods reads the slot at
    ''' that same index.
    ''' </summary>
    Sub New()

        Dim sName As String = "Developing Money Zone"
        Dim abUnit() As String = {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}
        ' Only the Unit slot has real combo entries; its values 1, 2 and 3 are later cast straight
        ' to enuMoneyZoneUnit, so they must stay in step with that enum.
        Dim aaComboBoxValues()() As Integer = {New Integer() {0, 0, 0}, New Integer() {1, 2, 3}, New Integer() {0, 0, 0}, New Integer() {0, 0, 0}}
        Dim aaComboBoxChoices()() As String = {New String() {"", "", ""}, abUnit, New String() {"", "", ""}, New String() {"", "", ""}}
        Dim enuaParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger}
        Dim saParamName() As String = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)"}
        Dim saPlottedSeriesNames() As String = {"Upper " & sName, "Lower " & sName}
        Dim aColors() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Blue}
        Dim aLineType() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}

        ' GetEntryFilterData also sets bSeperateArrays to True, so the upper and lower results
        ' always travel as two separate arrays.
        SeparateArrays = True
        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)
        InitializeDescription(sName, "DMZ", sName)
        InitializeDisplaySettings(saPlottedSeriesNames.Length, saPlottedSeriesNames, aColors, aLineType, New Short() {1, 1})
        ' The defaults give a Size of 1, Unit 1 (ticks per increment), and zero for both
        ' lookbacks, which means the open session only.
        InitializeParameters(saParamName.Length, saParamName, enuaParamType, New Single() {1, 1, 0, 0})
        ' The first two arrays are the lower and upper bounds: Size runs from 0.1 to 10, Unit from
        ' 1 to 3, the EOD lookback from 0 to 250 days and the RT lookback from 0 to 20 days. Only
        ' Unit is flagged True, matching the one parameter shown as a combo box.
        InitializeParameterDisplaySettings(New Single() {0.1, 1, 0, 0}, New Single() {10, 3, 250, 20}, New Boolean() {False, True, False, False}, New Integer() {0, 3, 0, 0}, aaComboBoxValues, aaComboBoxChoices)
        InitializeOptimization(New Single() {0.1, 1, 0, 0}, New Single() {10, 3, 250, 20}, New Single() {1, 1, 20, 5}, New Boolean() {False, False, False, False})

    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        ' Size feeds indMoneyZoneScale, so zero or a negative value is refused before any
        ' calculation. The Unit parameter is not checked here.
        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        ElseIf ParameterValue(2) < 0 OrElse ParameterValue(3) < 0 Then
            sErrorDescription = "Lookback cannot be negative."
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Plot draws nothing when GetEntryFilterData returns False, which happens for data that is not
    ''' time based.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afUpper() As Single = Nothing, afLower() As Single = Nothing
        Dim bSeparate As Boolean

        If Not GetEntryFilterData(oDP, oIndicators, afUpper, afLower, bSeparate) Then Exit Sub
        ' Both lines cover every record. A bar that got no zone still holds 0 from the ReDim and
        ' is drawn at that value.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afUpper, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0))
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLower, Me.ArrLineColor(1), Me.ArrLineStyle(1), Me.ArrLineWidth(1))

    End Sub

    ''' <summary>
    ''' For each bar, the method finds that bar's record range, builds a price scale over it, and
    ''' then reads the value area from that scale. The long array gets the high and the short array
    ''' gets the low.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim nLookback As Integer
        Dim nStartRec As Integer, nEndRec As Integer
        ' The scale and count buffers are allocated once at NumRec and reused by every bar's call,
        ' rather than being reallocated inside the loop.
        Dim afScale() As Single = New Single(oDP.NumRec - 1) {}
        Dim afCount() As Single = New Single(oDP.NumRec - 1) {}
        Dim fLow As Single, fPoc As Single, fHigh As Single
        Dim nLowIndex As Integer, nPocIndex As Integer, nHighIndex As Integer

        ' The output arrays are sized and zero-filled before the time-based check, so even a False
        ' return hands back arrays of NumRec length.
        ReDim afLongIndicator(oDP.NumRec - 1)
        ReDim afShortIndicator(oDP.NumRec - 1)
        bSeperateArrays = True
        If Not oDP.Period().TimeBased Then Return False

        ' Intraday data takes the RT lookback, daily and longer bars the EOD one.
        nLookback = CInt(ParameterValue(If(oDP.Periodicity < EldeLin.enuPeriodicity.enuPeriodDaily, 3, 2)))

        ' Each bar asks for its own range, passing i + 1, so every bar's values come only from the
        ' range it gets and not from the last bar's.
        For i As Integer = 0 To oDP.NumRec - 1
            ' A zero lookback takes the open session only, else the lookback days up to this bar.
            oIndicators.indDetermineMoneyZoneRecordRange(oDP, nLookback, If(nLookback = 0, EldeLin.enuMoneyZoneHistorical.enuHistorical, EldeLin.enuMoneyZoneHistorical.enuAll), i + 1, nStartRec, nEndRec)
            ' A negative start or a start past the end means no usable range. That bar is skipped
            ' and keeps 0 in both arrays; for example, nStartRec = -1 leaves bar i at 0.
            If nStartRec >= 0 AndAlso nStartRec <= nEndRec Then
                ' AndAlso means indMoneyZoneData runs only after the scale has been built. If
                ' either call fails, the bar is left at 0.
                If oIndicators.indMoneyZoneScale(oDP, nStartRec, nEndRec, ParameterValue(0), CType(CInt(ParameterValue(1)), EldeLin.enuMoneyZoneUnit), afScale) AndAlso _
                   oIndicators.indMoneyZoneData(oDP, nStartRec, nEndRec, afScale, afCount, fLow, fPoc, fHigh, nLowIndex, nPocIndex, nHighIndex) Then
                    afLongIndicator(i) = fHigh
                    afShortIndicator(i) = fLow
                End If
            End If
        Next i

        ' True is returned once the loop finishes, even if no bar received a value.
        Return True

    End Function

End Class
