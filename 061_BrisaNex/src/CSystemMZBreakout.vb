''' <summary>
''' Generates breakout signals against an upper and a lower money-zone line. RunSignals, shared by
''' CreateSignals and CreatePlot, builds a CDevelopingMoneyZone or a CMoneyZone depending on the
''' Developing parameter. It copies this system's size, unit, lookbacks and line settings into that
''' indicator and takes the two series from its GetEntryFilterData. It then walks the requested
''' bars, adding a long signal on a close up through the upper line and a short signal on a close
''' down through the lower line. CreateSignals covers a caller-given range without drawing, while
''' CreatePlot covers every record and also draws the indicator.
''' </summary>
Public Class CSystemMZBreakout
    Inherits EldeLin.CSystemBase

    Sub New()

        Dim sName As String = "Money Zone Breakout System"

        Dim sDescription As String = "This system fires breakout signals based on the money zone indicator."

        Dim parmDisplay() As Boolean =                    {False, True, False, False, False}
        Dim parmDecimalPlaces() As Integer =              {0, 3, 0, 0, 0}
        ' Parameters 0 to 3 mirror CMoneyZone, except that zero lookbacks are allowed. Parameter
        ' 4, Developing, is Boolean with range -1..0 and default 0, and RunSignals treats any
        ' non-zero value as on.
        Dim alwMin() As Single =                          {0.1, 1, 0, 0, -1}
        Dim alwMax() As Single =                          {10, 3, 250, 20, 0}
        Dim alwDefault() As Single =                      {1, 1, 20, 1, 0}
        Dim parmOptimize() As Boolean =                   {False, False, False, False, False}
        Dim alwStep() As Single =                         {1, 1, 20, 5, 1}
        Dim alwMinForOpt() As Single =                    {0.1, 1, 0, 0, -1}
        Dim alwMaxForOpt() As Single =                    {10, 3, 250, 20, 0}

        Dim enuaParamType() As EldeLin.enuParamType = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeBoolean}
        Dim saParamName() As String = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)", "Developing"}

        Dim saPlottedSeriesNames() As String = {"Upper Money Zone", "Lower Money Zone"}
        Dim aColors() As System.Drawing.Color = {System.Drawing.Color.Blue, System.Drawing.Color.Blue}
        Dim aLineType() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        Dim alLineWidth() As Short = {1, 1}

        Dim afOptimizeIncrement() As Single       'Optimization Increment
        Dim anOffset() As Integer
        Dim aaComboBoxValues(4)() As Integer
        Dim aaComboBoxChoices(4)() As String
        Dim abFlagsBoxChecked() As Boolean

        Dim abUnit() As String = {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}

        aaComboBoxValues(0) = New Integer() {0, 0, 0}
        aaComboBoxValues(1) = New Integer() {1, 2, 3}
        aaComboBoxValues(2) = New Integer() {0, 0, 0}
        aaComboBoxValues(3) = New Integer() {0, 0, 0}
        aaComboBoxValues(4) = New Integer() {0, 0, 0}

        aaComboBoxChoices(0) = New String() {"", "", ""}
        aaComboBoxChoices(1) = abUnit
        aaComboBoxChoices(2) = New String() {"", "", ""}
        aaComboBoxChoices(3) = New String() {"", "", ""}
        aaComboBoxChoices(4) = New String() {"", "", ""}

        'Arrays That Do Need To Be Change. abFlagsBoxChecked() arrays are False by default
        abFlagsBoxChecked = parmOptimize
        anOffset = parmDecimalPlaces
        afOptimizeIncrement = alwStep

        InitializeSystem(EldeLin.enuSystemClass.enuSystemClassTrend)

        'Description, Symbol, Short Name
        InitializeDescription(sName, "MZ-B", sDescription)

        'Initializes Plotting Descriptors - Uses Pre-Filled Arrays
        InitializeDisplaySettings(saPlottedSeriesNames.Length, saPlottedSeriesNames, aColors, aLineType, alLineWidth)

        'Initializes Parameter Descriptors given Lower/Upper Bounds
        InitializeParameters(saParamName.Length, saParamName, enuaParamType, alwDefault)

        'Initializes Optimization Values - Uses Pre-Filled Arrays
        InitializeParameterDisplaySettings(alwMin, alwMax, parmDisplay, anOffset, aaComboBoxValues, aaComboBoxChoices)

        'Initializes the Optimization Update Constraints
        InitializeOptimization(alwMinForOpt, alwMaxForOpt, afOptimizeIncrement, abFlagsBoxChecked)
    End Sub

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' Reports no warm-up bars. RunSignals skips only bar 0, because each test reads the
        ' previous bar.
        Return 0
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        ' Without a plot object and with bPlot False, only signals for lStartRec..lEndRec are
        ' added.
        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        ' Covers the full record range and draws the indicator as well as the signals.
        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)

    End Sub

    Private Sub RunSignals(ByVal oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.IOTSystemPlot, ByVal bPlot As Boolean)

        'OTD Parameters and Variables
        Dim bOverNite As Boolean
        Dim afMZUpper() As Single, afMZLower() As Single


        ' An inverted range returns before any indicator is built.
        If nEndRec < nStartRec Then Return

        Dim oInd As EldeLin.CIndicatorBase

        ' -1 (Visual Basic True) or any other non-zero value selects the developing indicator.
        If ParameterValue(4) <> 0 Then
            oInd = New CDevelopingMoneyZone
        Else
            oInd = New CMoneyZone
            ' CMoneyZone's Levels to Plot is set to 100 instead of its default of 5; the
            ' developing branch leaves its own parameter 4 untouched.
            oInd.ParameterValue(4) = 100
        End If

        ' The loop bound comes from this system's two-entry style array, so the indicator must
        ' expose at least as many series.
        For ii As Integer = 0 To ArrLineStyle.Length - 1
            oInd.ArrLineWidth(ii) = ArrLineWidth(ii)
            oInd.ArrLineStyle(ii) = ArrLineStyle(ii)
            oInd.ArrLineColor(ii) = ArrLineColor(ii)
        Next
        ' Only the first four parameters are copied, in CMoneyZone's order. Index 4 is not copied
        ' because here it is the Developing switch.
        oInd.ParameterValue(0) = ParameterValue(0)
        oInd.ParameterValue(1) = ParameterValue(1)
        oInd.ParameterValue(2) = ParameterValue(2)
        oInd.ParameterValue(3) = ParameterValue(3)

        ' GetEntryFilterData sizes and fills the two unsized arrays. On False, no plot or signals
        ' are produced.
        If oInd.GetEntryFilterData(oDP, oIndicators, afMZUpper, afMZLower, bOverNite) = False Then Exit Sub

        ' Plotting happens only for CreatePlot. For CMoneyZone, Plot calls RunMZIndicator again,
        ' so the series are computed a second time.
        If bPlot Then oInd.Plot(oDP, oIndicators, oPlot, Nothing)

        oInd = Nothing

        Dim fClose() = oDP.ArrClose
        Dim fHigh() = oDP.ArrHigh
        Dim fLow() = oDP.ArrLow

        ' The loop starts no lower than 1 because both tests read bar i - 1.
        For i As Integer = Math.Max(1, nStartRec) To nEndRec
            ' This is a long breakout. For example, with an upper line at 100, a previous low of
            ' 99.5 and a close of 100.2, a long signal is placed at 100.2.
            If fLow(i - 1) < afMZUpper(i) And fClose(i) > afMZUpper(i) Then
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, fClose(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
            ElseIf fHigh(i - 1) > afMZLower(i) And fClose(i) < afMZLower(i) Then
                oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, fClose(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
            End If
        Next

    End Sub

End Class
