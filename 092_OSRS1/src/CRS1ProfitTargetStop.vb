' Exits a trade when the close moves across an exponential moving average of closes: above it for
' a long, below it for a short. CalculateExit builds the average over all records through
' GetMovingAvg, then scans from the entry bar to the exit bar already held in tExitInfo. Plot
' draws nothing, and Summary returns a fixed label. The constructor registers the single
' parameter, the averaging period.
Imports System.Math
Imports OSIndicators
Imports EldeLin


Public Class CRS1ProfitTargetStop
    Inherits EldeLin.CStopBase

#Region "Exit method"
    ''' <summary>
    ''' The scan is bounded by the exit bar already in tExitInfo.nExitBar. If that is 0 or lies
    ''' before the start bar, the loop does not run and only bActive is set. On a cross, the method
    ''' sets signal code 320 and that bar as the exit.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        Dim lRec As Integer
        Dim fMovAvg() As Single = Nothing, fClose() As Single
        ' The period parameter is converted to Integer. If there are no more records than periods,
        ' the method returns without marking the stop active.
        Dim nPeriods As Integer = Me.ParameterValue(0)
        '-- Make sure we have enough data.
        If (oDP.NumRec <= nPeriods) Then Exit Sub

        '-- Make sure entry and exit bars were specified.
        If lEntryRec <= 0 Then Exit Sub
        fClose = oDP.ArrClose()
        ' EMA of the closes over nPeriods. The result is read by record index like fClose.
        GetMovingAvg(oDP, oIndicators, nPeriods, fMovAvg)
        '-- Evaluate data from entry bar or lookback bar to the exit bar.
        If lEntryRec < nPeriods Then lEntryRec = nPeriods
        ' The start bar has already been moved up to nPeriods when entry is earlier. For example,
        ' entry at bar 3 with 5 periods starts at bar 5, so bars before a full period of data are
        ' not tested.
        tExitInfo.bActive = True
        If bLong = True Then
            ' A long exits on the first close strictly above the average. A close equal to it does
            ' not count.
            For lRec = lEntryRec To tExitInfo.nExitBar
                '-- Cross above the moving average exits a long
                If fClose(lRec) > fMovAvg(lRec) Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = 320
                    Exit Sub
                End If
            Next lRec
        Else
            ' A short exits on the first close strictly below the average.
            For lRec = lEntryRec To tExitInfo.nExitBar
                '-- A cross below the moving avg exits a short.
                If fClose(lRec) < fMovAvg(lRec) Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = 320
                    Exit Sub
                End If
            Next lRec
        End If
    End Sub

    ''' <summary>
    ''' The EMA of the closes over nParam bars from the indicator library: the data's moving
    ''' average calculation is a simple one, whose second parameter (4) only picks the closes.
    ''' </summary>
    Private Shared Sub GetMovingAvg(ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal nParam As Integer, ByRef afMovAvg() As Single)
        ' The whole close series is passed, from record 0 over NumRec records, so that
        ' CalculateExit can index the result by the same record numbers it uses for the closes.
        oIndicators.indExpMovAvg(0, oDP.NumRec, oDP.ArrClose, nParam, afMovAvg)
    End Sub
#End Region

#Region "Plot method"
    ''' <summary>
    ''' Draws nothing for this stop.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
    End Sub
#End Region

#Region "Summary method"
    Public Overrides ReadOnly Property Summary() As String
        Get
            ' The text does not change with the period parameter.
            Return "RS1PT Stop"
        End Get
    End Property

#End Region

#Region "New"
    ''' <summary>
    ''' Registers one integer parameter, Periods: default 5, allowed range 2 to 34, optimized from 2
    ''' to 100 in steps of 4. The zero-length display arrays give this stop no plot lines.
    ''' </summary>
    Public Sub New()
        Dim sDesc As String
        Dim anParamTypes() As enuParamType
        Dim asDisplayLabels() As String
        Dim asLineLabels() As String
        Dim afValues() As Single
        Dim afMinValue() As Single
        Dim afMaxValue() As Single
        Dim afOptMinValue() As Single
        Dim afOptMaxValue() As Single
        Dim afStepValue() As Single
        Dim abUseParam() As Boolean
        Dim abDefaultUseParam() As Boolean
        Dim alDefaultLineColors() As System.Drawing.Color
        Dim anDefaultLineStyle() As enuLineStyle
        Dim anDefaultLineWidth() As Short
        sDesc = "Signals an exit for the RS1 profit target stop"
        ReDim asDisplayLabels(-1)
        ReDim alDefaultLineColors(-1)
        ReDim anDefaultLineStyle(-1)
        ReDim anDefaultLineWidth(-1)
        ReDim asLineLabels(0)
        asLineLabels(0) = "Periods"
        ReDim anParamTypes(0)
        anParamTypes(0) = enuParamType.enuParamTypeInteger
        ReDim afValues(0)
        afValues(0) = 5
        ReDim afMinValue(0)
        afMinValue(0) = 2
        ReDim afMaxValue(0)
        afMaxValue(0) = 34
        ReDim afOptMinValue(0)
        afOptMinValue(0) = 2
        ReDim afOptMaxValue(0)
        afOptMaxValue(0) = 100
        ReDim afStepValue(0)
        afStepValue(0) = 4
        ReDim abUseParam(0)
        abUseParam(0) = False
        ReDim abDefaultUseParam(0)
        abDefaultUseParam(0) = False
        InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, False, False, False, 2, False)
        InitializeDescription("RS1 Profit Target Stop", "RS1PT Stop", sDesc, "RS1PT")
        InitializeDisplaySettings(asDisplayLabels.Length, asDisplayLabels, alDefaultLineColors, anDefaultLineStyle, anDefaultLineWidth)
        InitializeParameters(asLineLabels.Length, asLineLabels, anParamTypes, afValues)
        InitializeParameterDisplaySettings(afMinValue, afMaxValue, abDefaultUseParam)
        InitializeOptimization(afOptMinValue, afOptMaxValue, afStepValue, abUseParam)
    End Sub
#End Region

End Class
