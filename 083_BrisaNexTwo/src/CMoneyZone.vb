' Plots an upper and a lower money-zone line and supplies the same calculation as entry-filter
' data. The constructor registers two plots and six parameters. Every public method hands the
' parameter array and line settings to modCommon.RunMZIndicator, which does the calculation. Plot
' passes oPlot, while GetEntryFilterData and GetEntryFilterDataWithStartRec pass Nothing and only
' fill the arrays; the latter also passes a start record given by the caller.
Imports System.Drawing

Public Class CMoneyZone
    Inherits EldeLin.CIndicatorBase

    Public Sub New()
        MyBase.New()

        'Separate Arrays?
        MyBase.SeparateArrays = True

        With Me
            .InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypePriceBased)

            Const sIndicatorName As String = "Money Zone"

            'Description
            .InitializeDescription(sIndicatorName, "MZ", sIndicatorName)

            'Display Settings
            Dim asPlotLabels() As String = _
                {"Upper " & sIndicatorName, _
                    "Lower " & sIndicatorName}

            ' Both lines share one color. The upper line is plot index 0 and the lower line is
            ' index 1.
            Dim anLineColor() As Color = _
                {Color.Blue, _
                    Color.Blue}

            Dim anLineStyle() As EldeLin.enuLineStyle = _
                {EldeLin.enuLineStyle.enuLineStyleSolid, _
                    EldeLin.enuLineStyle.enuLineStyleSolid}

            Dim anLineWidth() As Int16 = _
                {1S, _
                    1S}

            .InitializeDisplaySettings(asPlotLabels.Length, asPlotLabels, anLineColor, anLineStyle, anLineWidth)

            'Parameters
            Dim asParamLabels() As String = _
                {"Size", _
                    "Unit", _
                    "Lookback EOD (days)", _
                    "Lookback RT (days)", _
                    "Boundary", _
                    "Levels to Plot"}

            ' Parameter order matters because the whole array goes to modCommon.RunMZIndicator by
            ' position. Indices 0 to 5 must stay size, unit, EOD lookback, RT lookback, boundary
            ' and levels to plot.
            Dim anParamType() As EldeLin.enuParamType = _
                {EldeLin.enuParamType.enuParamTypeFloat, _
                    EldeLin.enuParamType.enuParamTypeEnum, _
                    EldeLin.enuParamType.enuParamTypeInteger, _
                    EldeLin.enuParamType.enuParamTypeInteger, _
                    EldeLin.enuParamType.enuParamTypeEnum, _
                    EldeLin.enuParamType.enuParamTypeInteger}

            ' The defaults are size 1, unit 1, a 20-day EOD lookback, a 1-day RT lookback,
            ' boundary 0 and 5 levels.
            Dim afDefaultValue() As Single = _
                {1, _
                    1, _
                    20, _
                    1, _
                    0, _
                    5}

            .InitializeParameters(asParamLabels.Length, asParamLabels, anParamType, afDefaultValue)

            'Parameter Display Settings
            Dim afMinimum() As Single = _
                {0.1, 1, _
                    1, 1, _
                    0, 1}

            ' Both lookbacks start at 1 here, in line with ValidParameters rejecting 0.
            Dim afMaximum() As Single = _
                {10, 3, _
                    250, 20, _
                    3, 20}

            Dim abDisplayParameter() As Boolean = _
                {False, True, _
                    False, False, _
                    False, False}

            Dim anDecimalPlaces() As Integer = _
                {0, 3, _
                    0, 0, _
                    4, 0}

            ' Only the unit parameter (values 1 to 3) and the boundary parameter (values 0 to 3)
            ' have linked choices.
            Dim aanLinkedScrollIndices()() As Integer =
                {New Integer() {0, 0, 0}, _
                    New Integer() {1, 2, 3}, _
                    New Integer() {0, 0, 0}, _
                    New Integer() {0, 0, 0}, _
                    New Integer() {0, 1, 2, 3}, _
                    New Integer() {0, 0, 0}}

            Dim asLinkedLabels()() As String =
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
                                ""}, _
                    New String() {"0- Default", _
                                "1 - Weekly", _
                                "2 - Monthly", _
                                "3 - Quarterly"}, _
                    New String() {"", _
                                "", _
                                ""}}

            .InitializeParameterDisplaySettings(afMinimum, afMaximum, abDisplayParameter, anDecimalPlaces, _
                                                aanLinkedScrollIndices, asLinkedLabels)

            'optimization settings
            Dim afOptMinimum() As Single = _
                {0.1, 1, _
                    1, 1, _
                    0, 1}

            Dim afOptMaximum() As Single = _
                {10, 3, _
                    250, 20, _
                    3, 20}

            ' The boundary increment is 0, and every abDisplayOptimization entry is False.
            Dim afOptIncrement() As Single = _
                {1, 1, _
                    20, 5, _
                    0, 1}

            Dim abDisplayOptimization() As Boolean = _
                {False, False, _
                    False, False, _
                    False, False}

            .InitializeOptimization(afOptMinimum, afOptMaximum, afOptIncrement, abDisplayOptimization)

        End With

    End Sub

    ''' <summary>
    ''' Unlike the developing-volume indicator, both lookbacks must be strictly positive here, so a
    ''' 0 in either one fails with the lookback message.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        'Size must be positive parameter validity check
        If Me.ParameterValue(0) <= 0 Then
            sErrorDescription = "Size must be positive."
            Return False
        End If
        'Lookback validity check
        If Me.ParameterValue(2) > 0 AndAlso Me.ParameterValue(3) > 0 Then
        Else
            sErrorDescription = "Lookback must be positive."
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The call draws through oPlot and receives local arrays sized to the bar count.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotExBase, ByVal oSignals As EldeLin.CVoteLineBase)
        Dim afLongIndicator(oDP.NumRec - 1) As Single
        Dim afShortIndicator(oDP.NumRec - 1) As Single
        Dim bSeparateArrays As Boolean

        modCommon.RunMZIndicator(oDP, oIndicators, oPlot, True, 0, False, afLongIndicator, afShortIndicator, bSeparateArrays, Me.mafParamValue, Me.manLineColor, Me.manLineStyle, Me.manLineWidth, True)
    End Sub

    'entry signal filter data function generic version
    Public Overrides Function GetEntryFilterData(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' This is the same call as Plot, but with Nothing for the plot target, False for the
        ' fourth argument and start record 0. Its Boolean result is returned unchanged.
        Return modCommon.RunMZIndicator(oDP, oIndicators, Nothing, False, 0, False, afLongIndicator, afShortIndicator, bSeperateArrays, Me.mafParamValue, Me.manLineColor, Me.manLineStyle, Me.manLineWidth, True)
    End Function

    'entry signal filter data function used if different start rec
    Public Function GetEntryFilterDataWithStartRec(ByVal oDP As EldeLin.CNSDPBase, ByVal nEntryRec As Integer, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByRef afLongIndicator() As Single, ByRef afShortIndicator() As Single, ByRef bSeperateArrays As Boolean) As Boolean
        ' Differs from GetEntryFilterData only in passing nEntryRec and True instead of 0 and
        ' False as the fifth and sixth arguments.
        Return modCommon.RunMZIndicator(oDP, oIndicators, Nothing, False, nEntryRec, True, afLongIndicator, afShortIndicator, bSeperateArrays, Me.mafParamValue, Me.manLineColor, Me.manLineStyle, Me.manLineWidth, True)
    End Function


End Class
