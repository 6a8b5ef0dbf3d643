' Registers a second money-zone trading system whose settings, parameters and signal flow mirror
' CSystemMZBounce. Within RunSignals, the only difference in behaviour is the True passed as the
' fourteenth argument to each RunSystemSignal call. The constructor registers twelve parameters
' and two lines with the base class. Both public entry points route through RunSignals, which runs
' CMoneyZone with this system's first five parameters and feeds its long and short setup arrays to
' RunSystemSignal.
Option Strict Off
Option Explicit On
Imports EldeLin
Public Class CSystemMZBreakout2
    Inherits CSystemBase

    ''' <summary>
    ''' The parallel arrays below stay aligned by position with vParamLabel, whose Length sets the
    ''' parameter count given to InitializeParameters.
    ''' </summary>
    Public Sub New()
        Dim vDesc As String
        Dim vUpperLabel() As String

        Dim vUpperColor() As System.Drawing.Color

        Dim vUpperStyle() As enuLineStyle
        Dim vUpperWidth() As Short

        Dim vParamLabel() As String
        Dim vOptParamType() As enuParamType
        Dim vOptParamStart() As Single
        Dim vOptParamStep() As Single
        Dim vOptParamStop() As Single
        Dim vOptParamActive() As Boolean
        Dim vOptParamNAflag() As Single
        Dim vOptStop() As Single
        Dim vOptStart() As Single
        Dim vParamActive() As Boolean

        Dim vParamIndex() As Integer
        Dim vParamList()() As Integer
        Dim vParamFormat()() As String

        vDesc = "This system fires breakout signals based on the money zone indicator."

        vUpperLabel = New String() {"Upper Money Zone", "Lower Money Zone"}


        vUpperColor = New System.Drawing.Color() {System.Drawing.Color.Blue, System.Drawing.Color.Blue}


        vUpperStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
        vUpperWidth = New Short() {1, 1}

        vParamLabel = New String() {"Size", "Unit", "Lookback EOD (days)" _
            , "Lookback RT (days)", "Boundary", "Anchor Size (ATRs)" _
            , "Anchor Lookback (bars)", "ARM Level (ATRs)", "Cushion (ATRs)" _
            , "Trigger Distance (ATRs)", "TriggerTime (bars)", "ATR Periods"}

        ' Unit and Boundary are the enum positions, and they are also the only ones with non-empty
        ' rows in vParamFormat.
        vOptParamType = New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, _
                    enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        ' Start values by position; for example Trigger Distance is 2 and TriggerTime is 20.
        vOptParamStart = New Single() {1, 1, 20, 1, 0, 3, 10, 1, 1, 2, 20, 10}
        vOptParamStep = New Single() {0.1, 1, 0, 0, 0, 0.1, 1, 0.1, 0.1, 0.1, 1, 1}
        vOptParamStop = New Single() {10, 3, 250, 20, 3, 10, 20, 10, 10, 10, 20, 200}

        vOptParamNAflag = New Single() {0.1, 1, 0, 0, 0, 0.1, 1, 0.1, 0.1, 0.1, 1, 1}
        vOptStop = New Single() {10, 3, 250, 20, 3, 10, 20, 10, 10, 10, 20, 200}
        ' Unlike vOptParamStart, Boundary is 1 here and Anchor Size is 0.1.
        vOptStart = New Single() {1, 1, 20, 5, 1, 0.1, 1, 0.1, 0.1, 0.1, 1, 1}

        vOptParamActive = New Boolean() {False, False, False, False, False, False, False, False, False, False, False, False}
        ' Unit is the only position marked True.
        vParamActive = New Boolean() {False, True, False, False, False, False, False, False, False, False, False, False}

        ' Unit gets 3 and Boundary gets 4, which equal the lengths of their rows in vParamList and
        ' vParamFormat.
        vParamIndex = New Integer() {0, 3, 0, 0, 4, 0, 0, 0, 0, 0, 0, 0}

        vParamList = New Integer(11)() {}
        vParamList(0) = New Integer() {0, 0, 0}
        ' The Unit choice values 1, 2 and 3 line up with the numeric prefixes of the labels in
        ' vParamFormat(1).
        vParamList(1) = New Integer() {1, 2, 3}
        vParamList(2) = New Integer() {0, 0, 0}
        vParamList(3) = New Integer() {0, 0, 0}
        ' Boundary has four choices starting at 0, one more than the three-entry rows used
        ' elsewhere.
        vParamList(4) = New Integer() {0, 1, 2, 3}
        vParamList(5) = New Integer() {0, 0, 0}
        vParamList(6) = New Integer() {0, 0, 0}
        vParamList(7) = New Integer() {0, 0, 0}
        vParamList(8) = New Integer() {0, 0, 0}
        vParamList(9) = New Integer() {0, 0, 0}
        vParamList(10) = New Integer() {0, 0, 0}
        vParamList(11) = New Integer() {0, 0, 0}

        vParamFormat = New String(11)() {}
        vParamFormat(0) = New String() {"", "", ""}
        vParamFormat(1) = New String() {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}
        vParamFormat(2) = New String() {"", "", ""}
        vParamFormat(3) = New String() {"", "", ""}
        vParamFormat(4) = New String() {"0- Default", "1 - Weekly", "2 - Monthly", "3 - Quarterly"}
        vParamFormat(5) = New String() {"", "", ""}
        vParamFormat(6) = New String() {"", "", ""}
        vParamFormat(7) = New String() {"", "", ""}
        vParamFormat(8) = New String() {"", "", ""}
        vParamFormat(9) = New String() {"", "", ""}
        vParamFormat(10) = New String() {"", "", ""}
        vParamFormat(11) = New String() {"", "", ""}


        ' Registration runs in this order: class, description, line display, parameters, parameter
        ' display, then optimisation, and each call reads arrays prepared above.
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Money Zone 2 Breakout", "MZ2-B", vDesc)
        InitializeDisplaySettings(vUpperLabel.Length, vUpperLabel, vUpperColor, vUpperStyle, vUpperWidth)
        InitializeParameters(vParamLabel.Length, vParamLabel, vOptParamType, vOptParamStart)
        InitializeParameterDisplaySettings(vOptParamStep, vOptParamStop, vParamActive, vParamIndex, vParamList, vParamFormat)
        InitializeOptimization(vOptParamNAflag, vOptStop, vOptStart, vOptParamActive)
    End Sub

    ''' <summary>
    ''' No warm-up is requested, whatever afMaxParm holds.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        WarmupPeriod = 0
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        RunSignals(oDP, oIndicators, lStartRec, lEndRec, oSignals, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' Uses the full data range with plotting on; a NumRec of 0 gives an end of -1, which
        ' RunSignals rejects.
        RunSignals(oDP, oIndicators, 0, oDP.NumRec - 1, oSignals, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oSignals As CSignalsBase, ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean)
        Dim bIsError As Boolean
        Dim oMZ_U As CIndicatorBase
        Dim afSetupLong() As Single
        Dim afSetupShort() As Single
        Dim bSetOrders As Boolean
        Dim i As Integer

        ' If the end record is before the start, nothing is computed, plotted or signalled.
        If nEndRec < nStartRec Then Exit Sub

        oMZ_U = New CMoneyZone
        ' Fixes the indicator's last parameter at 100; positions 0 to 4 are then set from this
        ' system's values.
        oMZ_U.ParameterValue(oMZ_U.NumParameters - 1) = 100
        ' Gives the indicator the system's line width, style and colour so that its drawn zones
        ' match.
        For i = 0 To ArrLineStyle.Length - 1
            oMZ_U.ArrLineWidth(i) = ArrLineWidth(i)
            oMZ_U.ArrLineStyle(i) = ArrLineStyle(i)
            oMZ_U.ArrLineColor(i) = ArrLineColor(i)
        Next i
        'Translate this systems parameters to the formula parameters
        oMZ_U.ParameterValue(0) = ParameterValue(0) 'size
        oMZ_U.ParameterValue(1) = ParameterValue(1) 'unit
        oMZ_U.ParameterValue(2) = ParameterValue(2) 'LBEOD
        oMZ_U.ParameterValue(3) = ParameterValue(3) 'LBRT
        ' Boundary comes from mafParamValue, while positions 0 to 3 use ParameterValue.
        oMZ_U.ParameterValue(4) = mafParamValue(4) 'boundary
        'Run the MoneyZone formula using the above parameter settings
        bIsError = oMZ_U.GetEntryFilterData(oDP, oIndicators, afSetupLong, afSetupShort, bSetOrders)
        ' A False return ends the run with no plot and no signals.
        If Not bIsError Then Exit Sub

        If bPlot Then
            ' oPlot is cast to CSystemPlotExBase here, so the plot object passed in by CreatePlot
            ' has to be of that type.
            oMZ_U.Plot(oDP, oIndicators, DirectCast(oPlot, CSystemPlotExBase), Nothing)
        End If
        oMZ_U = Nothing

        'Arrow anchoring logic
        RunSystemSignal(True, afSetupLong, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(0), True, mafParamValue(7), False)

        'Short lower formula
        RunSystemSignal(False, afSetupShort, oDP, oSignals, oPlot, bPlot, mafParamValue(8), mafParamValue(9), mafParamValue(5), mafParamValue(6), mafParamValue(10), mafParamValue(11), ArrLineColor(1), True, mafParamValue(7), False)

    End Sub

End Class
