''' <summary>
''' Registers the Money Zone indicator's five parameters and its upper and lower series, then hands
''' all computation to RunMZIndicator, which the class inherits. Plot and GetEntryFilterData make
''' the same call with the instance's parameter values and line settings. They differ only in
''' whether a plot object and the plotting flag are supplied, so the drawn lines and the data handed
''' to systems come from one routine.
''' </summary>
Public Class CMoneyZone
    Inherits EldeLin.CIndicatorBase

    Sub New()

        Dim sName As String = "Money Zone"

        ' Each array holds one entry per parameter in saParamName order. Index 4, Levels to Plot,
        ' is an integer from 1 to 20, and only Unit at index 1 is flagged for display.
        Dim parmDisplay() As Boolean =                    {False, True, False, False, False}
        Dim parmDecimalPlaces() As Integer =              {0, 3, 0, 0, 0}
        Dim alwMin() As Single =                          {0.1, 1, 1, 1, 1}
        Dim alwMax() As Single =                          {10, 3, 250, 20, 20}
        ' The defaults are size 1, unit 1 (the first abUnit choice), EOD lookback 20 days, RT
        ' lookback 1 day and 5 levels.
        Dim alwDefault() As Single =                      {1, 1, 20, 1, 5}
        Dim parmOptimize() As Boolean =                   {False, False, False, False, False}
        Dim alwStep() As Single =                         {1, 1, 20, 5, 1}
        Dim alwMinForOpt() As Single =                    {0.1, 1, 1, 1, 1}
        Dim alwMaxForOpt() As Single =                    {10, 3, 250, 20, 20}

        Dim enuaParamType() As EldeLin.enuParamType = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger}
        Dim saParamName() As String = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)", "Levels to Plot"}

        Dim saPlottedSeriesNames() As String = {"Upper " & sName, "Lower " & sName}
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

        ' True means the upper and lower series carry different values, unlike the single line of
        ' CDevelopingVolumeAtPrice.
        SeparateArrays = True
        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)

        'Description, Symbol, Short Name
        InitializeDescription(sName, "MZ", sName)

        'Initializes Plotting Descriptors - Uses Pre-Filled Arrays
        InitializeDisplaySettings(saPlottedSeriesNames.Length, saPlottedSeriesNames, aColors, aLineType, alLineWidth)

        'Initializes Parameter Descriptors given Lower/Upper Bounds
        InitializeParameters(saParamName.Length, saParamName, enuaParamType, alwDefault)

        'Initializes Optimization Values - Uses Pre-Filled Arrays
        InitializeParameterDisplaySettings(alwMin, alwMax, parmDisplay, anOffset, aaComboBoxValues, aaComboBoxChoices)

        'Initializes the Optimization Update Constraints
        InitializeOptimization(alwMinForOpt, alwMaxForOpt, afOptimizeIncrement, abFlagsBoxChecked)


    End Sub

    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        ElseIf ParameterValue(2) <= 0 OrElse ParameterValue(3) <= 0 Then
            sErrorDescription = "Lookback must be positive."
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afTempL(oDP.NumRec - 1) As Single   'Temporary array for future indicator calculation
        Dim afTempS(oDP.NumRec - 1) As Single   'Temporary array for future indicator calculation
        Dim bOverNite As Boolean

        ' Passes oPlot with the plotting flag True so the routine draws the lines. afTempL and
        ' afTempS receive the computed series but are dropped when Plot returns.
        RunMZIndicator(oDP, oIndicators, oPlot, True, 0, False, afTempL, afTempS, bOverNite, mafParamValue, manLineColor, manLineStyle, manLineWidth, False)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        ' Passes Nothing for the plot with the flag False and forwards the caller's arrays and
        ' separate-arrays flag. Returning the routine's result lets callers such as
        ' CSystemMZBreakout stop on False.
        Return RunMZIndicator(oDP, oIndicators, Nothing, False, 0, False, afLongIndicator, afShortIndicator, bSeperateArrays, mafParamValue, manLineColor, manLineStyle, manLineWidth, False)

    End Function

End Class
