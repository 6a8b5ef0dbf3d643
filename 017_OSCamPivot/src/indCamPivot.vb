' Draws daily session levels produced by Levels.CamarillaLevels and exposes one chosen level as
' filter data. The constructor registers ten plot lines and three parameters with the base class.
' Plot and GetEntryFilterData then walk sessions the same way: DailySessionInfo gives each
' session's open and end bars and its close, high and low, CamarillaLevels turns those three
' prices into ten levels, and the walk moves to the bar after the session end. Both methods reset
' the shared DailySessionInfo.mnPrevOpenBarDaily to -1 before walking and store each session's
' open bar in it before advancing. Plot gathers segments into parallel arrays for one plotting
' call, while GetEntryFilterData fills one value per bar.
Imports EldeLin
Public Class indCamPivot : Inherits CIndicatorBase

    ''' <summary>
    ''' Registers the indicator with the base class. The ten line arrays are parallel, so slot i of
    ''' names, colors, styles and widths describes one line, and Plot reads that slot back through
    ''' manLineColor, LineStyle and LineWidth.
    ''' </summary>
    Sub New()
        Dim strDescription As String = ""
        'Put a description of the indicator in between the quotes above
        '(this will appear in the indicator help screen)

        Dim astrLineNames(9) As String

        With Me
            'Initialize Indicator
            .InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased)
            ' ============ Put Label name in here ============
            .InitializeDescription("CamPivotDaily", "CamPivotDaily", strDescription)


            'Setup Line Arrays
            'First the Name which will appear on the screen - NO SPACES PLEASE
            ' ============ Put Line Names in here ============
            astrLineNames(0) = "H1"
            ' Slot order follows Plot, not the numbers in the names. Plot draws CamH5 with slot 0,
            ' CamH4 with slot 1, CamH3 with slot 2, CamH2 with slot 3 and CamH1 with slot 4, and
            ' slots 5 to 9 carry CamL5 down to CamL1 in the same way.
            astrLineNames(1) = "H2"
            astrLineNames(2) = "H3"
            astrLineNames(3) = "H4"
            astrLineNames(4) = "H5"
            astrLineNames(5) = "L1"
            astrLineNames(6) = "L2"
            astrLineNames(7) = "L3"
            astrLineNames(8) = "L4"
            astrLineNames(9) = "L5"

            Dim anLColor(9) As System.Drawing.Color

            ' ============ Put DEFAULT line colors in here ============
            anLColor(0) = System.Drawing.Color.Black
            anLColor(1) = System.Drawing.Color.Black
            anLColor(2) = System.Drawing.Color.Red
            anLColor(3) = System.Drawing.Color.Green
            anLColor(4) = System.Drawing.Color.Blue
            anLColor(5) = System.Drawing.Color.Black
            anLColor(6) = System.Drawing.Color.Black
            anLColor(7) = System.Drawing.Color.Green
            anLColor(8) = System.Drawing.Color.Red
            anLColor(9) = System.Drawing.Color.Blue


            Dim anLStyle(9) As enuLineStyle

            ' ============ Put DEFAULT line styles in here ============
            anLStyle(0) = enuLineStyle.enuLineStyleSolid
            anLStyle(1) = enuLineStyle.enuLineStyleSolid
            anLStyle(2) = enuLineStyle.enuLineStyleSolid
            anLStyle(3) = enuLineStyle.enuLineStyleSolid
            anLStyle(4) = enuLineStyle.enuLineStyleSolid
            anLStyle(5) = enuLineStyle.enuLineStyleSolid
            anLStyle(6) = enuLineStyle.enuLineStyleSolid
            anLStyle(7) = enuLineStyle.enuLineStyleSolid
            anLStyle(8) = enuLineStyle.enuLineStyleSolid
            anLStyle(9) = enuLineStyle.enuLineStyleSolid

            Dim anLWidth(9) As Short

            ' ============ Put DEFAULT line width in here ============
            anLWidth(0) = 1
            anLWidth(1) = 1
            anLWidth(2) = 1
            anLWidth(3) = 1
            anLWidth(4) = 1
            anLWidth(5) = 1
            anLWidth(6) = 1
            anLWidth(7) = 1
            anLWidth(8) = 1
            anLWidth(9) = 1


            'Set the Display Variables
            .InitializeDisplaySettings(10, astrLineNames, anLColor, anLStyle, anLWidth)

            'Setup Parameter Arrays
            ' ============ Put Label Names in here ============
            Dim astrParamLabels(2) As String
            ' The first parameter selects which level to show: 0 shows all, 1 to 5 pick an upper
            ' level and -1 to -5 pick a lower one, as mapped in Plot and GetEntryFilterData.
            astrParamLabels(0) = "Show Levels (0=All Levels)"
            astrParamLabels(1) = "Show Current Only"
            astrParamLabels(2) = "Show 1st And 2nd Levels"

            ' ============ Put Entry Filter Defaults Names in here ============
            Dim aEntryFiltDefaults(2) As enuParamType
            aEntryFiltDefaults(0) = enuParamType.enuParamTypeInteger
            aEntryFiltDefaults(1) = enuParamType.enuParamTypeBoolean
            aEntryFiltDefaults(2) = enuParamType.enuParamTypeBoolean

            ' ============ Put Parameter Default Value in here ============
            Dim afParamDefault(2) As Single
            afParamDefault(0) = 0
            ' Boolean parameters use -1 for true and 0 for false, which is why their range below
            ' runs from -1 to 0 and the code compares against -1. Both flags default to true.
            afParamDefault(1) = -1
            afParamDefault(2) = -1

            'Initialize Parameters
            .InitializeParameters(3, astrParamLabels, aEntryFiltDefaults, afParamDefault)

            Dim afParamIncrement(2) As Single
            Dim afParamMaximum(2) As Single
            Dim afParamMinimum(2) As Single


            ' ============ Put Parameter Increment Amount in here ============
            afParamIncrement(0) = 1
            afParamIncrement(1) = 1
            afParamIncrement(2) = 1

            ' ============ Put Parameter Maximum Amount in here ============
            afParamMaximum(0) = 5
            afParamMaximum(1) = 0
            afParamMaximum(2) = 0

            ' ============ Put Parameter Minimum Amount in here ============
            afParamMinimum(0) = -5
            afParamMinimum(1) = -1
            afParamMinimum(2) = -1
            ' The -5 to 5 range set here for the first parameter is the same one ValidParameters
            ' enforces.
            .InitializeParameterDisplaySettings(afParamMinimum, afParamMaximum)

            'Defaults for Optimization
            Dim abParamOptUse(2) As Boolean
            ' ============ Put Parameter Optimization Defaults in here ============
            abParamOptUse(0) = False
            abParamOptUse(1) = False
            abParamOptUse(2) = False

            'Call the InitializeOptimization with the variables created above.
            .InitializeOptimization(afParamMinimum, afParamMaximum, afParamIncrement, abParamOptUse)

        End With

    End Sub

    ''' <summary>
    ''' A fixed 500 bars are requested whatever parameter values are passed in.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam() As Single) As Integer
        Return 500

    End Function
    ''' <summary>
    ''' Only parameter 0 is range-checked. The result depends on whether sErrorDescription is
    ''' non-empty afterwards, so a message already held by the ByRef argument on entry also yields
    ''' False.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If Me.ParameterValue(0) < -5 Then
            sErrorDescription = "Show level can not be lower than -5"
        ElseIf Me.ParameterValue(0) > 5 Then
            sErrorDescription = "Show level can not be greater than 5"
        End If

        If (Not (sErrorDescription Is Nothing)) AndAlso sErrorDescription <> "" Then
            Return False
        Else
            Return True
        End If

    End Function
    ''' <summary>
    ''' Builds one horizontal segment per shown level per session and draws them all with a single
    ''' PlotPriceMultiPolyLine call at the end. Nothing is drawn for an empty series or a period
    ''' that is not time-based.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotExBase, ByVal oSignals As CVoteLineBase)

        If oDP.NumRec = 0 Then Return     'Nothing to calculate

        'No need to plot unless within a session but the indicator should still be used for signal generation
        If Not oDP.Period.TimeBased Then Return


        Dim LastOpenBar As Integer
        ' Reset so that a value left by an earlier walk, including one by GetEntryFilterData, does
        ' not carry into this one.
        DailySessionInfo.mnPrevOpenBarDaily = -1

        ' With Show Current Only at -1, the walk begins with the latest session open found from
        ' NumRec. The open of the session before that one is stored in the shared field in place
        ' of the -1.
        If Me.ParameterValue(1) = -1 Then
            LastOpenBar = DailySessionInfo.FindLastOpenDaily(oDP, oDP.NumRec)
            DailySessionInfo.mnPrevOpenBarDaily = DailySessionInfo.FindLastOpenDaily(oDP, LastOpenBar - 1)

        Else
            ' Otherwise the walk begins at the first session open found from bar 0.
            LastOpenBar = DailySessionInfo.FindSessionOpenDaily(oDP, 0)
        End If



        Dim j As Integer
        j = 0

        ' The eight arrays are parallel, with one entry per segment indexed by j. They hold the x
        ' range, the y values, the slots sysCamBounce names anPointer and anNumPoints, then label,
        ' color, style and width, in the order PlotPriceMultiPolyLine takes them.
        Dim afEntryFiltData(,) As Single
        Dim afExitFiltData(,) As Single
        Dim anExitFiltCode() As Integer
        Dim anEntryFiltCode() As Integer
        Dim asEntryFiltLabel() As Short
        Dim anLColor() As Integer
        Dim anLStyle() As enuLineStyle
        Dim anLWidth() As Short

        ' Room for ten segments per bar: each drawn level of each session takes one, and a session
        ' holds at least one bar.
        ReDim afEntryFiltData(10 * oDP.NumRec, 1)
        ReDim afExitFiltData(10 * oDP.NumRec, 1)
        ReDim anExitFiltCode(10 * oDP.NumRec)
        ReDim anEntryFiltCode(10 * oDP.NumRec)
        ReDim asEntryFiltLabel(10 * oDP.NumRec)
        ReDim anLColor(10 * oDP.NumRec)
        ReDim anLStyle(10 * oDP.NumRec)
        ReDim anLWidth(10 * oDP.NumRec)

        Do

            ' get open and close for the session
            Dim LastCloseBar As Integer
            ' End bar of the session opened at LastOpenBar; the next iteration starts one bar
            ' after it.
            LastCloseBar = DailySessionInfo.FindSessionEndDaily(oDP, LastOpenBar)

            Dim fClose, fHigh, fLow As Single
            ' A session opening at bar 0 is skipped, which keeps the segment start LastOpenBar - 1
            ' from going negative.
            If ((LastOpenBar > 0)) Then
                ' When no range is available for the session, no segments are added, but the walk
                ' still advances past it.
                If (DailySessionInfo.GetRangeDaily(oDP, LastOpenBar, fClose, fHigh, fLow)) Then
                    Dim CamH5, CamH4, CamH3, CamH2, CamH1, CamL1, CamL2, CamL3, CamL4, CamL5 As Single
                    ' Outputs arrive as H5 to H1, then L5 to L1. The argument order, not the
                    ' declaration order above, decides which local holds which level.
                    Call Levels.CamarillaLevels(fClose, fHigh, fLow, CamH5, CamH4, CamH3, CamH2, CamH1, CamL5, CamL4, CamL3, CamL2, CamL1)

                    ' Gates the four outer levels H5, H4, L5 and L4: they are considered when Show
                    ' 1st And 2nd Levels is true or the chosen level lies in -2..2. With parameter
                    ' 0 at 0 and that flag at 0, the gate opens but none of the four inner tests
                    ' pass, so only the six levels below are drawn. With the flag at -1, all ten
                    ' are drawn.
                    If (Me.ParameterValue(2) = -1) Or (Me.ParameterValue(0) <= 2 And Me.ParameterValue(0) >= -2) Then
                        If (Me.ParameterValue(0) = 0 And Me.ParameterValue(2) = -1) Or (Me.ParameterValue(0) = 1) Then
                            ' Each segment runs from the bar before the session open to the
                            ' session end at one price, so both y values are equal. The 0 and 2
                            ' fill the pointer and point-count slots, giving a two-point line.
                            afEntryFiltData(j, 0) = LastOpenBar - 1 'Day 
                            afEntryFiltData(j, 1) = LastCloseBar  'Day close
                            afExitFiltData(j, 0) = CamH5
                            afExitFiltData(j, 1) = CamH5
                            anExitFiltCode(j) = 0
                            anEntryFiltCode(j) = 2 ' line
                            asEntryFiltLabel(j) = j
                            ' Color, style and width come from the line slot paired with this
                            ' level, so changing slot 0 in the settings restyles CamH5.
                            anLColor(j) = Me.manLineColor(0)
                            anLStyle(j) = Me.LineStyle(0)
                            anLWidth(j) = Me.LineWidth(0)
                            j = j + 1
                        End If
                        If (Me.ParameterValue(0) = 0 And Me.ParameterValue(2) = -1) Or (Me.ParameterValue(0) = 2) Then
                            afEntryFiltData(j, 0) = LastOpenBar - 1  'Day 
                            afEntryFiltData(j, 1) = LastCloseBar 'Day close
                            afExitFiltData(j, 0) = CamH4
                            afExitFiltData(j, 1) = CamH4
                            anExitFiltCode(j) = 0
                            anEntryFiltCode(j) = 2 ' line
                            asEntryFiltLabel(j) = j
                            anLColor(j) = Me.manLineColor(1)
                            anLStyle(j) = Me.LineStyle(1)
                            anLWidth(j) = Me.LineWidth(1)
                            j = j + 1
                        End If

                        If (Me.ParameterValue(0) = 0 And Me.ParameterValue(2) = -1) Or (Me.ParameterValue(0) = -1) Then
                            afEntryFiltData(j, 0) = LastOpenBar - 1  'Day 
                            afEntryFiltData(j, 1) = LastCloseBar 'Day close
                            afExitFiltData(j, 0) = CamL5
                            afExitFiltData(j, 1) = CamL5
                            anExitFiltCode(j) = 0
                            anEntryFiltCode(j) = 2 ' line
                            asEntryFiltLabel(j) = j
                            anLColor(j) = Me.manLineColor(5)
                            anLStyle(j) = Me.LineStyle(5)
                            anLWidth(j) = Me.LineWidth(5)
                            j = j + 1
                        End If
                        If (Me.ParameterValue(0) = 0 And Me.ParameterValue(2) = -1) Or (Me.ParameterValue(0) = -2) Then

                            afEntryFiltData(j, 0) = LastOpenBar - 1  'Day 
                            afEntryFiltData(j, 1) = LastCloseBar 'Day close
                            afExitFiltData(j, 0) = CamL4
                            afExitFiltData(j, 1) = CamL4
                            anExitFiltCode(j) = 0
                            anEntryFiltCode(j) = 2 ' line
                            asEntryFiltLabel(j) = j
                            anLColor(j) = Me.manLineColor(6)
                            anLStyle(j) = Me.LineStyle(6)
                            anLWidth(j) = Me.LineWidth(6)
                            j = j + 1
                        End If
                    End If
                    ' The H3 to L1 blocks below ignore Show 1st And 2nd Levels. Each is drawn when
                    ' parameter 0 is 0 or equals its own code: 3, 4, 5, -3, -4 or -5.
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = 3) Then
                        afEntryFiltData(j, 0) = LastOpenBar - 1 'Day 
                        afEntryFiltData(j, 1) = LastCloseBar  ' Day close
                        afExitFiltData(j, 0) = CamH3
                        afExitFiltData(j, 1) = CamH3
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(2)
                        anLStyle(j) = Me.LineStyle(2)
                        anLWidth(j) = Me.LineWidth(2)
                        j = j + 1
                    End If
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = 4) Then
                        afEntryFiltData(j, 0) = LastOpenBar - 1  'day open
                        afEntryFiltData(j, 1) = LastCloseBar 'day close
                        afExitFiltData(j, 0) = CamH2
                        afExitFiltData(j, 1) = CamH2
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(3)
                        anLStyle(j) = Me.LineStyle(3)
                        anLWidth(j) = Me.LineWidth(3)

                        j = j + 1
                    End If
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = 5) Then
                        afEntryFiltData(j, 0) = LastOpenBar - 1  'day open
                        afEntryFiltData(j, 1) = LastCloseBar 'day close
                        afExitFiltData(j, 0) = CamH1
                        afExitFiltData(j, 1) = CamH1
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(4)
                        anLStyle(j) = Me.LineStyle(4)
                        anLWidth(j) = Me.LineWidth(4)


                        j = j + 1
                    End If
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = -3) Then

                        afEntryFiltData(j, 0) = LastOpenBar - 1 'Day 
                        afEntryFiltData(j, 1) = LastCloseBar  ' Day close
                        afExitFiltData(j, 0) = CamL3
                        afExitFiltData(j, 1) = CamL3
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(7)
                        anLStyle(j) = Me.LineStyle(7)
                        anLWidth(j) = Me.LineWidth(7)


                        j = j + 1
                    End If
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = -4) Then

                        afEntryFiltData(j, 0) = LastOpenBar - 1 'Day 
                        afEntryFiltData(j, 1) = LastCloseBar  ' Day close
                        afExitFiltData(j, 0) = CamL2
                        afExitFiltData(j, 1) = CamL2
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(8)
                        anLStyle(j) = Me.LineStyle(8)
                        anLWidth(j) = Me.LineWidth(8)

                        j = j + 1
                    End If
                    If (Me.ParameterValue(0) = 0 Or Me.ParameterValue(0) = -5) Then

                        afEntryFiltData(j, 0) = LastOpenBar - 1 'Day 
                        afEntryFiltData(j, 1) = LastCloseBar  ' Day close
                        afExitFiltData(j, 0) = CamL1
                        afExitFiltData(j, 1) = CamL1
                        anExitFiltCode(j) = 0
                        anEntryFiltCode(j) = 2 ' line
                        asEntryFiltLabel(j) = j
                        anLColor(j) = Me.manLineColor(9)
                        anLStyle(j) = Me.LineStyle(9)
                        anLWidth(j) = Me.LineWidth(9)

                        j = j + 1
                    End If
                End If
            End If

            ' Stored after every session, whether drawn or not, before stepping to the bar after
            ' the session end. The Do ... Loop While form runs the body at least once.
            DailySessionInfo.mnPrevOpenBarDaily = LastOpenBar
            ' next
            LastOpenBar = LastCloseBar + 1

        Loop While (LastOpenBar < oDP.NumRec)

        ' j passes the number of filled entries. Slots from j upward stay at their default values.
        oPlot.PlotPriceMultiPolyLine(afEntryFiltData, afExitFiltData, anExitFiltCode, anEntryFiltCode, asEntryFiltLabel, j, anLColor, anLStyle, anLWidth)
    End Sub
    ''' <summary>
    ''' Fills both output arrays with the same single level for every bar of every session. The walk
    ''' always starts from the first session, so Show Current Only and Show 1st And 2nd Levels play
    ''' no part here. bSeperateArrays is False, matching the equal long and short values.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, _
    ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean

        'For each record in the NSDP object, assign a value to the 
        'afIndicatorData array corresponding to the record number.  
        ReDim afLongIndicator(oDP.NumRec - 1)
        ' The arrays are sized before the empty check, so with NumRec 0 the caller gets empty
        ' arrays along with False.
        ReDim afShortIndicator(oDP.NumRec - 1)
        bSeperateArrays = False

        Dim LastOpenBar, LastCloseBar As Integer
        Dim fClose, fHigh, fLow As Single

        Dim j As Integer
        Dim CamH5, CamH4, CamH3, CamH2, CamH1, CamL1, CamL2, CamL3, CamL4, CamL5 As Single

        If oDP.NumRec = 0 Then Return False     'Nothing to calculate

        'Can only calculate in a session
        If Not oDP.Period.TimeBased Then Return False

        ' initialize private var
        DailySessionInfo.mnPrevOpenBarDaily = -1

        ' get first open bar
        LastOpenBar = DailySessionInfo.FindSessionOpenDaily(oDP, 0)

        ' cycle through open sessions
        Do
            ' get open and close for the session
            LastCloseBar = DailySessionInfo.FindSessionEndDaily(oDP, LastOpenBar)

            ' Unlike Plot, there is no check that the open bar is above 0, so bars of a session
            ' opening at bar 0 are filled too. Bars of sessions without a range keep 0.
            If (DailySessionInfo.GetRangeDaily(oDP, LastOpenBar, fClose, fHigh, fLow)) Then
                ' get pivot value based on the range for this session
                Call Levels.CamarillaLevels(fClose, fHigh, fLow, CamH5, CamH4, CamH3, CamH2, CamH1, CamL5, CamL4, CamL3, CamL2, CamL1)

                ' Each bar from open to end inclusive gets the level picked by parameter 0. For
                ' example, 3 gives CamH3 and -4 gives CamL2. With 0, the All Levels setting, no
                ' branch matches and every value stays 0.
                For j = LastOpenBar To LastCloseBar
                    If (Me.ParameterValue(0) = 1) Then
                        afLongIndicator(j) = CamH5
                        afShortIndicator(j) = CamH5
                    ElseIf (Me.ParameterValue(0) = -1) Then
                        afLongIndicator(j) = CamL5
                        afShortIndicator(j) = CamL5
                    ElseIf (Me.ParameterValue(0) = 2) Then
                        afLongIndicator(j) = CamH4
                        afShortIndicator(j) = CamH4
                    ElseIf (Me.ParameterValue(0) = -2) Then
                        afLongIndicator(j) = CamL4
                        afShortIndicator(j) = CamL4
                    ElseIf (Me.ParameterValue(0) = 3) Then
                        afLongIndicator(j) = CamH3
                        afShortIndicator(j) = CamH3
                    ElseIf (Me.ParameterValue(0) = -3) Then
                        afLongIndicator(j) = CamL3
                        afShortIndicator(j) = CamL3
                    ElseIf (Me.ParameterValue(0) = 4) Then
                        afLongIndicator(j) = CamH2
                        afShortIndicator(j) = CamH2
                    ElseIf (Me.ParameterValue(0) = -4) Then
                        afLongIndicator(j) = CamL2
                        afShortIndicator(j) = CamL2
                    ElseIf (Me.ParameterValue(0) = 5) Then
                        afLongIndicator(j) = CamH1
                        afShortIndicator(j) = CamH1
                    ElseIf (Me.ParameterValue(0) = -5) Then
                        afLongIndicator(j) = CamL1
                        afShortIndicator(j) = CamL1
                    End If
                Next
            End If

            ' Same shared-field update and step as in Plot, so both walks leave the field holding
            ' the final session's open bar.
            DailySessionInfo.mnPrevOpenBarDaily = LastOpenBar

            ' next
            LastOpenBar = LastCloseBar + 1

        Loop While (LastOpenBar < oDP.NumRec)
        ' True is returned once any session has been walked, even if no bar received a nonzero
        ' value.
        Return True
    End Function

End Class
