' Builds a per-bar volume series from money-zone volume data and draws it together with a
' volume-profile histogram. The constructor registers two plots and four parameters: size, unit,
' and separate lookbacks for end-of-day and intraday data. Plot chooses the lookback from the
' chart periodicity, calls GetEntryFilterData to fill the series, draws it as a price indicator,
' and hands the histogram to modCommon.PlotVolumeProfile. GetEntryFilterData walks the bars, asks
' oIndicators for a record range for each bar, scales the zone and reads the volume for that
' range, writing the same value into both output arrays.
Imports System.Drawing

Public Class CDevelopingVolumeAtPrice
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()

        'Separate Arrays?
        MyBase.SeparateArrays = False

        With Me
            .InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)

            Const sIndicatorName As String = "Developing Volume At Price"

            'Description
            .InitializeDescription(sIndicatorName, "DVAP", sIndicatorName)

            'Display Settings
            Dim asPlotLabels() As String = {sIndicatorName, _
                                            "Developing Volume Histogram"}

            ' Colors, styles and widths line up with asPlotLabels by position: index 0 is the
            ' volume line drawn in Plot, index 1 the histogram.
            Dim anLineColor() As Color = {Color.Red, _
                                          Color.Blue}

            Dim anLineStyle() As EldeLin.enuLineStyle = {EldeLin.enuLineStyle.enuLineStyleSolid, _
                                                        EldeLin.enuLineStyle.enuLineStyleSolid}

            Dim anLineWidth() As Int16 = {1S, _
                                               1S}

            .InitializeDisplaySettings(asPlotLabels.Length, asPlotLabels, anLineColor, anLineStyle, anLineWidth)

            'Parameters
            Dim asParamLabels() As String = {"Size", _
                                             "Unit", _
                                             "Lookback EOD (days)", _
                                             "Lookback RT (days)"}

            ' The four parameter arrays share one order, and Plot and GetEntryFilterData depend on
            ' it: index 0 is size, 1 is unit, 2 is the EOD lookback and 3 is the RT lookback.
            Dim anParamType() As EldeLin.enuParamType = {EldeLin.enuParamType.enuParamTypeFloat, _
                                                        EldeLin.enuParamType.enuParamTypeEnum, _
                                                        EldeLin.enuParamType.enuParamTypeInteger, _
                                                        EldeLin.enuParamType.enuParamTypeInteger}

            Dim afDefaultValue() As Single = {1, _
                                             1, _
                                             0, _
                                             0}

            .InitializeParameters(asParamLabels.Length, asParamLabels, anParamType, afDefaultValue)

            'Parameter Display Settings
            Dim afMinimum() As Single = {0.1, 1, _
                                         0, 0}

            ' Both lookbacks may go down to 0, and the RT lookback tops out at 20 against 250 for
            ' EOD.
            Dim afMaximum() As Single = {10, 3, _
                                         250, 20}

            Dim abDisplayParameter() As Boolean = {False, True, _
                                                   False, False}

            Dim anDecimalPlaces() As Integer = {0, 3, _
                                                0, 0}

            ' The unit parameter (index 1) is the only one with linked choices: values 1 to 3 map
            ' to the labels in asLinkedLabels, and abDisplayParameter marks only that parameter
            ' for display.
            Dim aanLinkedScrollIndices()() As Integer = _
            {New Integer() {0, 0, 0}, _
                New Integer() {1, 2, 3}, _
                New Integer() {0, 0, 0}, _
                New Integer() {0, 0, 0}}

            Dim asLinkedLabels()() As String = _
            {New String() {"", _
                            "", _
                            ""}, _
                New String() {"1 - Ticks Per Increment", _
                            "2 - Points Per Increment", _
                            "3 - Increments"}, _
                New String() {"", _
                            "", _
                            ""}, _
                New String() {"", _
                             "", _
                             ""}}

            .InitializeParameterDisplaySettings(afMinimum, afMaximum, abDisplayParameter, anDecimalPlaces, _
                                                aanLinkedScrollIndices, asLinkedLabels)

            'optimization settings
            Dim afOptMinimum() As Single = {0.1, 1, _
                                            0, 0}

            Dim afOptMaximum() As Single = {10, 3, _
                                            250, 20}

            Dim afOptIncrement() As Single = {1, 1, _
                                              20, 5}

            Dim abDisplayOptimization() As Boolean = {False, False, _
                                                        False, False}

            .InitializeOptimization(afOptMinimum, afOptMaximum, afOptIncrement, abDisplayOptimization)
        End With

    End Sub

    ''' <summary>
    ''' Rejects a non-positive size and any negative lookback. A lookback of exactly 0 passes,
    ''' because GetEntryFilterData turns 0 into the enuHistorical mode. sErrorDescription is written
    ''' only on failure.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Size must be positive parameter validity check
        If Me.ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        End If
        'Lookback validity check
        If Me.ParameterValue(2) >= 0 AndAlso Me.ParameterValue(3) >= 0 Then
        Else
            sErrorDescription = "Lookback cannot be negative."
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afLongIndicator(oDP.NumRec - 1) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single
        Dim bSeparateArrays As Boolean
        'get params
        Dim fSize As Single = Me.ParameterValue(0)
        Dim enUnit As EldeLin.enuMoneyZoneUnit = CType(Me.ParameterValue(1), EldeLin.enuMoneyZoneUnit)
        Dim lookback As Integer
        ' The periodicity test must match the one in GetEntryFilterData, or the histogram and the
        ' volume line would be built over different lookback windows.
        If (CInt(oDP.Periodicity) < CInt(EldeLin.enuPeriodicity.enuPeriodDaily)) Then
            lookback = CInt(Me.ParameterValue(3))
        Else
            lookback = CInt(Me.ParameterValue(2))
        End If

        ' Nothing is drawn, not even the histogram, when the data period is not time-based,
        ' because GetEntryFilterData returns False.
        If Me.GetEntryFilterData(oDP, oIndicators, afLongIndicator, afShortIndicator, bSeparateArrays) = False Then
            Exit Sub
        End If
        ' The whole series is drawn from record 0. Bar 0 is never written by GetEntryFilterData,
        ' so it plots as 0.
        oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, afLongIndicator, Me.ArrLineColor(0), Me.ArrLineStyle(0), Me.ArrLineWidth(0))

        ' The histogram uses the second plot's color, style and width and is drawn independently
        ' of the line values.
        modCommon.PlotVolumeProfile(oDP, oPlot, oIndicators, fSize, enUnit, lookback, 1, _
                          Me.ArrLineColor(1), Me.ArrLineStyle(1), Me.ArrLineWidth(1), True, EldeLin.enuMoneyZoneBoundaries.enuDefault)


    End Sub

    ''' <summary>
    ''' Fills both arrays with the same per-bar volume and reports a single series. Returns False
    ''' only for data that is not time-based, and True otherwise, even if no bar received a value.
    ''' </summary>
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        'Parameters
        Dim fSize As Single
        Dim enUnit As EldeLin.enuMoneyZoneUnit
        Dim nOTD As Integer
        Dim nOTR As Integer
        Dim lookback As Integer
        Dim nEndRec As Integer

        Dim arrStartZone() As Single  'boundaries for the money zone for the current bar
        Dim arrEndZone() As Single  'boundaries for the money zone for the current bar

        Dim k As Integer
        Dim fVolume As Single
        Dim fVolumeAtHigh As Single

        'initialize values for the loop
        nEndRec = oDP.NumRec - 1

        fSize = Me.ParameterValue(0)
        enUnit = CType(Me.ParameterValue(1), EldeLin.enuMoneyZoneUnit)

        ' ReDim without Preserve gives zero-filled arrays of one slot per bar before the
        ' time-based check, so callers get arrays of the right length even when False is returned.
        ReDim arrStartZone(nEndRec)
        ReDim arrEndZone(nEndRec)
        ReDim afLongIndicator(nEndRec)
        ReDim afShortIndicator(nEndRec)

        If oDP.Period.TimeBased = False Then
            Return False
        End If

        If (CInt(oDP.Periodicity) < CInt(EldeLin.enuPeriodicity.enuPeriodDaily)) Then
            lookback = CInt(Me.ParameterValue(3))
        Else
            lookback = CInt(Me.ParameterValue(2))
        End If

        ' Starts at bar 1, so index 0 keeps its default 0, and each bar i passes i + 1 as the
        ' record to the range lookup.
        For i As Integer = 1 To nEndRec
            ' A lookback of 0 selects enuHistorical and any other value selects enuAll. nOTD and
            ' nOTR are then checked as the record range to aggregate.
            oIndicators.indDetermineMoneyZoneRecordRange(oDP, lookback, IIf(lookback = 0, EldeLin.enuMoneyZoneHistorical.enuHistorical, EldeLin.enuMoneyZoneHistorical.enuAll), i + 1, nOTD, nOTR)

            ' Only a non-negative, ordered range is processed; otherwise the bar stays 0. For
            ' example, nOTD = 40 and nOTR = 60 passes, while nOTD = -1 or nOTD = 61 with nOTR = 60
            ' skips the bar.
            If nOTD <= nOTR AndAlso nOTD >= 0 AndAlso nOTR >= 0 Then
                If oIndicators.indMoneyZoneScale(oDP, nOTD, nOTR, fSize, enUnit, arrStartZone) Then
                    If oIndicators.indMoneyZoneVolumeData(oDP, nOTD, nOTR, arrStartZone, arrEndZone, fVolume, k, fVolumeAtHigh) Then
                        afLongIndicator(i) = fVolume
                        afShortIndicator(i) = fVolume
                    End If
                Else 'daily begining or yearly begining
                    If CInt(oDP.Periodicity) < CInt(EldeLin.enuPeriodicity.enuPeriodDaily) Then
                        ' When scaling fails on intraday data, only a bar stamped exactly midnight
                        ' goes on to read volume, so a bar at 09:35 is skipped and keeps 0. Daily
                        ' and longer data always go on.
                        If oDP.Date(i).TimeOfDay.TotalMilliseconds = 0 Then
                        Else
                            Continue For
                        End If
                    End If
                    ' This read uses arrStartZone as it stands after the failed scale call.
                    If oIndicators.indMoneyZoneVolumeData(oDP, nOTD, nOTR, arrStartZone, arrEndZone, fVolume, k, fVolumeAtHigh) Then
                        afLongIndicator(i) = fVolume
                        afShortIndicator(i) = fVolume
                    End If

                End If
            End If
        Next

        ' Always reports one combined series, in line with SeparateArrays = False in the
        ' constructor.
        bSeperateArrays = False
        Return True
    End Function

End Class
