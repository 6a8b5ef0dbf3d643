''' <summary>
''' Computes, for each bar, the fPoc level that the indicator library derives from volume over a
''' lookback window of records, and plots it as a line beside a developing volume histogram. The
''' constructor registers four parameters and two plotted series with the base class, and
''' ValidParameters screens the user's values. Plot calls GetEntryFilterData to build the line
''' series, then draws it together with the histogram. Both methods choose the lookback the same
''' way: the RT value for intraday data and the EOD value otherwise, with zero switching the range
''' lookup to historical mode.
''' </summary>
Public Class CDevelopingVolumeAtPrice
    Inherits EldeLin.CIndicatorBase

    Sub New()

        Dim sName As String = "Developing Volume At Price"

        'Available Colors: Blue,BlueViolet,Brown,BurlyWood,CadetBlue,Chartreuse,Chocolate,Coral,
        'CornflowerBlue,Crimson,Cyan,DarkBlue,DarkCyan,DarkGoldenrod,DarkGray,DarkGreen,
        'DarkKhaki,DarkMagenta,DarkOliveGreen,Darkorange,DarkOrchid,DarkRed,DarkSalmon,
        'DarkSeaGreen,DarkSlateBlue,DarkSlateGray,DarkTurquoise,DarkViolet,DeepPink,DeepSkyBlue,
        'DodgerBlue,Firebrick,ForestGreen,Fuchsia,Gainsboro,Gold,Goldenrod,Gray,Green,GreenYellow,
        'Honeydew,HotPink,IndianRed,Indigo,Khaki,Lavender,LawnGreen,LightBlue,LightCoral,LightCyan,
        'LightGoldenrodYellow,LightGray,LightGreen,lightPink,LightSalmon,LightSeaGreen,LightSkyBlue,
        'LightSlateGray,LightSteelBlue,LightYellow,Lime,LimeGreen,Linen,Magenta,Maroon,
        'MediumAquamarine,MediumBlue,MediumOrchid,MediumPurple,MediumSeaGreen,MediumSlateBlue,
        'MediumSpringGreen,MediumTurquoise,MediumVioletRed,MidnightBlue,MintCream,MistyRose,
        'Moccasin,NavajoWhite,Navy,Olive,OliveDrab,Orange,OrangeRed,Orchid,PaleGoldenrod,
        'PaleGreen,PaleTurquoise,PaleVioletRed,PapayaWhip,Peru,Pink,Plum,PowderBlue,Purple,Red,
        'RosyBrown,RoyalBlue,SaddleBrown,Salmon,SandyBrown,SeaGreen,Seashell,Sienna,Silver,SkyBlue,
        'SlateBlue,SlateGray,Snow,SpringGreen,SteelBlue,Tan,Teal,Thistle,Tomato,Turquoise,Violet,
        'Wheat,White,WhiteSmoke,Yellow,YellowGreen

        Dim parmDisplay() As Boolean =                    {False, True, False, False}
        ' This array and its neighbours hold one entry per parameter, in saParamName order: 0
        ' Size, 1 Unit, 2 Lookback EOD, 3 Lookback RT. Only index 1 is flagged for display, and
        ' its choices come from abUnit.
        Dim parmDecimalPlaces() As Integer =              {0, 3, 0, 0}
        Dim alwMin() As Single =                          {0.1, 1, 0, 0}
        ' Both lookbacks may be 0 (see alwMin), which GetEntryFilterData treats as a request for
        ' historical mode; EOD is capped at 250 days and RT at 20.
        Dim alwMax() As Single =                          {10, 3, 250, 20}
        Dim alwDefault() As Single =                      {1, 1, 0, 0}
        Dim parmOptimize() As Boolean =                   {False, False, False, False}
        Dim alwStep() As Single =                         {1, 1, 20, 5}
        Dim alwMinForOpt() As Single =                    {0.1, 1, 0, 0}
        Dim alwMaxForOpt() As Single =                    {10, 3, 250, 20}

        ' The Unit slot is an enum whose choices and values come from index 1 of the combo box
        ' arrays; the other three are plain numbers.
        Dim enuaParamType() As EldeLin.enuParamType = New EldeLin.enuParamType() {EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeEnum, EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeInteger}
        Dim saParamName() As String = {"Size", "Unit", "Lookback EOD (days)", "Lookback RT (days)"}

        Dim saPlottedSeriesNames() As String = {sName, "Developing Volume Histogram"}
        'Colors
        Dim aColors() As System.Drawing.Color = {System.Drawing.Color.Red, System.Drawing.Color.Blue}
        'LineStyles
        Dim aLineType() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, EldeLin.enuLineStyle.enuLineStyleSolid}
        'Line WidthS
        Dim alLineWidth() As Short = {1, 1}


        Dim afOptimizeIncrement() As Single       'Optimization Increment
        Dim anOffset() As Integer
        Dim aaComboBoxValues(3)() As Integer
        Dim aaComboBoxChoices(3)() As String
        Dim abFlagsBoxChecked() As Boolean

        ' aaComboBoxValues(1) maps these three labels to 1, 2 and 3, matching the 1..3 range of
        ' parameter 1. The other slots are placeholder entries of the same length.
        Dim abUnit() As String = {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}

        aaComboBoxValues(0) = New Integer() {0, 0, 0}
        aaComboBoxValues(1) = New Integer() {1, 2, 3}
        aaComboBoxValues(2) = New Integer() {0, 0, 0}
        aaComboBoxValues(3) = New Integer() {0, 0, 0}

        aaComboBoxChoices(0) = New String() {"", "", ""}
        aaComboBoxChoices(1) = abUnit
        aaComboBoxChoices(2) = New String() {"", "", ""}
        aaComboBoxChoices(3) = New String() {"", "", ""}

        'Arrays That Do Need To Be Change. abFlagsBoxChecked() arrays are False by default
        abFlagsBoxChecked = parmOptimize
        ' These assignments share the existing arrays rather than copying them, because .NET
        ' arrays are reference types.
        anOffset = parmDecimalPlaces
        afOptimizeIncrement = alwStep

        ' False means the long and short arrays carry the same values, which GetEntryFilterData
        ' also reports through its flag.
        SeparateArrays = False
        InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)

        '        Description,     Symbol,         Short Name
        InitializeDescription(sName, "DVAP", sName)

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

        ' A size of 0 or below is rejected. Zero lookbacks pass here, unlike in CMoneyZone,
        ' because zero selects historical mode.
        If ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        ElseIf ParameterValue(2) < 0 OrElse ParameterValue(3) < 0 Then
            sErrorDescription = "Lookback cannot be negative."
            Return False
        End If

        Return True

    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)

        Dim afTempL(oDP.NumRec - 1) As Single   'Temporary array for future indicator calculation
        Dim afTempS(oDP.NumRec - 1) As Single   'Temporary array for future indicator calculation
        Dim bOverNite As Boolean

        'ParameterValueS PassedIn From OptionMatrix and Optimizer - Saved in DALBENIAPrefs
        Dim fSize As Single = ParameterValue(0)
        Dim lLookback As Integer
        Dim eUnit As EldeLin.enuMoneyZoneUnit = ParameterValue(1)

        ' Periodicities below daily count as intraday and take the RT lookback. For example,
        ' 5-minute bars with RT = 3 give lLookback = 3, while daily bars with EOD = 20 give 20.
        If oDP.Periodicity < EldeLin.enuPeriodicity.enuPeriodDaily Then  'Intraday
            lLookback = ParameterValue(3)
        Else  'EOD
            lLookback = ParameterValue(2)
        End If

        'Get Future Indicator either Parameter based or Calculated
        If GetEntryFilterData(oDP, oIndicators, afTempL, afTempS, bOverNite) = False Then Exit Sub

        ' This is reached only when GetEntryFilterData returned True. Series 0 is drawn from
        ' afTempL across every record using the line settings at index 0.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afTempL, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0))
        ' The histogram is drawn as series 1 with the same size, unit and lookback as the line, so
        ' both describe the same window.
        PlotVolumeProfile(oDP, oPlot, oIndicators, fSize, eUnit, lLookback, 1, Me.ArrLineColor(1), Me.ArrLineStyle(1), Me.ArrLineWidth(1), True, EldeLin.enuMoneyZoneBoundaries.enuDefault)

    End Sub

    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        Dim nTotalRecs As Integer = oDP.NumRec - 1
        Dim fSize As Single = ParameterValue(0)
        Dim eUnit As EldeLin.enuMoneyZoneUnit = ParameterValue(1)
        Dim lLookback As Integer
        Dim fPoc As Single
        Dim lVolumeIndex As Integer
        Dim fVolume As Single
        Dim afHighArray() As Single = New Single(oDP.NumRec - 1) {}
        Dim afLowArray() As Single = New Single(oDP.NumRec - 1) {}
        Dim lLookbackEarliest As Integer
        Dim lLookbackLatest As Integer

        ' ReDim without Preserve replaces the caller's arrays with zero-filled ones of NumRec
        ' elements. Any bar that is not assigned below stays 0.
        ReDim afLongIndicator(nTotalRecs)
        ReDim afShortIndicator(nTotalRecs)

        ' Periods that are not time-based return False with the arrays still zeroed, and Plot then
        ' draws nothing.
        If Not oDP.Period().TimeBased Then Return False

        If oDP.Periodicity < EldeLin.enuPeriodicity.enuPeriodDaily Then  'Intraday
            lLookback = ParameterValue(3)
        Else  'EOD
            lLookback = ParameterValue(2)
        End If

        ' The loop starts at 1, so record 0 always stays 0.
        For i As Integer = 1 To nTotalRecs
            ' A zero lookback requests enuHistorical and any other value requests enuAll. The
            ' call, given bar i as i + 1, returns the window bounds in lLookbackLatest and
            ' lLookbackEarliest.
            oIndicators.indDetermineMoneyZoneRecordRange(oDP, lLookback, If(lLookback = 0, EldeLin.enuMoneyZoneHistorical.enuHistorical, EldeLin.enuMoneyZoneHistorical.enuAll), i + 1, lLookbackLatest, lLookbackEarliest)
            ' The window is used only when both bounds are non-negative and lLookbackLatest is not
            ' greater than lLookbackEarliest. Otherwise bar i keeps its value of 0.
            If lLookbackLatest <= lLookbackEarliest AndAlso lLookbackLatest >= 0 AndAlso lLookbackEarliest >= 0 Then
                ' indMoneyZoneScale fills afHighArray from size and unit. indMoneyZoneVolumeData
                ' then works from that array and afLowArray and returns fPoc, lVolumeIndex and
                ' fVolume, of which only fPoc is stored.
                If oIndicators.indMoneyZoneScale(oDP, lLookbackLatest, lLookbackEarliest, fSize, eUnit, afHighArray) Then
                    If oIndicators.indMoneyZoneVolumeData(oDP, lLookbackLatest, lLookbackEarliest, afHighArray, afLowArray, fPoc, lVolumeIndex, fVolume) Then
                        afLongIndicator(i) = fPoc
                        afShortIndicator(i) = fPoc
                    End If
                Else 'Caters to EOD_DAILY periodicity
                    ' When scaling fails on daily-or-finer data at a bar stamped exactly midnight,
                    ' that bar repeats whatever fPoc holds. fPoc lives outside the loop, so it
                    ' carries over from earlier iterations and is 0 before any. For example, if
                    ' scaling fails at daily bar 30 after bar 29 succeeded, bar 30 gets bar 29's
                    ' level.
                    If oDP.Periodicity <= EldeLin.enuPeriodicity.enuPeriodDaily AndAlso oDP.Date(i).TimeOfDay.TotalMilliseconds = 0 Then
                        afLongIndicator(i) = fPoc
                        afShortIndicator(i) = fPoc
                    End If
                End If
            End If
        Next i

        ' Reports that the long and short arrays hold identical values.
        bSeperateArrays = False
        Return True

    End Function

End Class
