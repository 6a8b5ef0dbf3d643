' Exit rule for RTM7 trades: after entry, a position closes on the first bar whose close crosses
' back over a 5-bar simple moving average, above it for longs and below it for shorts. The
' constructor registers the stop with empty settings arrays, so it has no parameters and no
' display lines. CalculateExit gets the average through GetMovingAvg and writes the exit bar and
' exit code into the caller's tExitInfo.
Imports System.Drawing
Imports EldeLin
Imports EldeLin.enuPriceUnit
Imports EldeLin.INSStops.enuEntryCalcOptions
Imports EldeLin.enuStops

Public Class CStopRTM7
    Inherits CStopBase

    Public Sub New()
        Dim sDesc As String = "Signals an exit for the RTM7 strategy"
        Dim asDispParmNames() As String = {}
        Dim aoLongDispStyle() As Color = {}
        Dim aeLongDispLineStyle() As enuLineStyle = {}
        Dim aeLongDispThickness() As Short = {}
        Dim asParmNames() As String = {}
        Dim aeParmTypes() As enuParamType = {}
        Dim afDefaultVal() As Single = {}
        Dim afMinVal() As Single = {}
        Dim afMaxVal() As Single = {}
        Dim afStepVal() As Single = {}
        Dim afOptMin() As Single = {}
        Dim afOptMax() As Single = {}
        Dim afOptStep() As Single = {}
        Dim abOptimize() As Boolean = {}
        Dim abOptimizable() As Boolean = {}

        InitializeStop(False, True, enuPriceUnitNone, False, False, False, enuEntry, False)
        InitializeDescription("RTM7 Stop", "RTM7 Stop", sDesc, PROJECT_NAME_SHORT)
        InitializeDisplaySettings(asDispParmNames.Length, asDispParmNames, _
              aoLongDispStyle, aeLongDispLineStyle, aeLongDispThickness)
        InitializeParameters(asParmNames.Length, asParmNames, aeParmTypes, afDefaultVal)
        InitializeParameterDisplaySettings(afMinVal, afMaxVal, abOptimizable)
        InitializeOptimization(afStepVal, afOptMin, afOptMax, abOptimize)
    End Sub

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, _
                    ByVal oIndicators As CIndicatorLibBase, _
                    ByVal lEntryRec As Integer, ByVal fEntryPrice As Single, ByVal bCloseThruStop As Boolean, _
                    ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, _
                    ByRef tExitInfo As INSStops.TypeExitInfo)

        ' Also the earliest record the scan may start from.
        Dim MA_PERIODS As Integer = 5

        ' With 5 or fewer records there is no usable average, and tExitInfo is left untouched.
        If oDP.NumRec <= MA_PERIODS Then Exit Sub

        If lEntryRec <= 0 Then
            Exit Sub
        End If


        Dim fClose() As Single = oDP.ArrClose()
        Dim afMovAvg() As Single = Nothing
        GetMovingAvg(oDP, MA_PERIODS, afMovAvg)

        ' Example: an entry on record 3 starts the scan at record 5.
        If lEntryRec < MA_PERIODS Then
            lEntryRec = MA_PERIODS
        End If

        ' Set before the scan, so the stop stays active even when no bar crosses; nExitBar then
        ' keeps the value the caller passed in.
        tExitInfo.bActive = True
        If bLong Then
            ' The incoming nExitBar is the last bar checked. Example: with a window from 10 to 20
            ' and a close first above the average on 14, nExitBar becomes 14. A close equal to the
            ' average does not exit.
            For lRec As Integer = lEntryRec To tExitInfo.nExitBar
                If fClose(lRec) > afMovAvg(lRec) Then
                    tExitInfo.nExitBar = lRec
                    tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
                    Exit Sub
                End If
            Next
        Else
            For lRec As Integer = lEntryRec To tExitInfo.nExitBar
                If fClose(lRec) < afMovAvg(lRec) Then
                    tExitInfo.nExitBar = lRec
                    ' Both directions report the exit with the same moving-average-cross code.
                    tExitInfo.nSigExit = enuStops.enuStopMovAvgXOver
                    Exit Sub
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Asks the data provider for a long-term simple moving average with nParam as its first
    ''' setting, and returns the first data series of the result. The CType cast throws unless oDP
    ''' is a COTDPBase.
    ''' </summary>
    Private Shared Sub GetMovingAvg(ByVal oDP As CNSDPBase, _
                                ByVal nParam As Integer, _
                                ByRef afMovAvg() As Single)
        Dim oCalc As CCalculationsBase
        oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypeSimpleMovAvg, enuTerm.enuTermLong, New Single() {nParam, 4})
        afMovAvg = oCalc.ArraySingleData(0)
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "RTM7 Stop"
        End Get
    End Property

    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, _
                ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, _
                ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
    End Sub

End Class
