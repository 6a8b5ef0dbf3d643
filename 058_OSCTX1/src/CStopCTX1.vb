' Supplies an exit rule for open positions based on a two-period RSI of closes. The constructor
' registers the stop with the base class and gives it no parameters, display lines or optimization
' ranges. CalculateExit is called with the entry bar and an exit record whose nExitBar bounds the
' scan. It marks the record active and, when the RSI leaves its zone, moves nExitBar back to the
' first qualifying bar. Plot draws nothing.
Imports EldeLin.CStopBase
Imports EldeLin.CStringParam
Imports EldeLin.CSingleParam
Imports EldeLin.CIntegerParam
Imports EldeLin.CEnumParam
Imports EldeLin.enuParamType
Imports EldeLin.enuLineStyle
Imports EldeLin.enuPriceUnit
Imports EldeLin.enuStops
Imports EldeLin.enuRSIMode

Public Class CStopCTX1
    Inherits CStopBase

    Public Sub New()

        Dim sSummary As String
        Dim asDispLabels() As String
        Dim aclrLineColors() As System.Drawing.Color
        Dim aeLineStyles() As EldeLin.enuLineStyle
        Dim anLineSizes() As Short

        Dim asParamNames() As String
        Dim aeDataTypes() As EldeLin.enuParamType

        Dim afParamMin() As Single
        Dim afParamMax() As Single
        Dim afParamStep() As Single
        Dim afParamLastDefault() As Single

        Dim afLabelX() As Single
        Dim afLabelY() As Single
        Dim abLabelRelToBar() As Boolean

        Dim abOptParameter() As Boolean

        sSummary = "Signals an exit for the CTX-1 strategy"

        ' ReDim to -1 gives zero-length arrays, so each Initialize call below receives a count of
        ' zero and registers no lines, parameters, labels or optimization ranges.
        ReDim asDispLabels(-1)
        ReDim aclrLineColors(-1)
        ReDim aeLineStyles(-1)
        ReDim anLineSizes(-1)

        ReDim asParamNames(-1)
        ReDim aeDataTypes(-1)

        ReDim afParamMin(-1)
        ReDim afParamMax(-1)
        ReDim afParamStep(-1)
        ReDim afParamLastDefault(-1)

        ReDim afLabelX(-1)
        ReDim afLabelY(-1)
        ReDim abLabelRelToBar(-1)

        ReDim abOptParameter(-1)

        'Initialize properties
        Call InitializeStop(False, True, enuPriceUnit.enuPriceUnitPoints, False, _
            False, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        Call InitializeDescription("CTX-1 Stop", "CTX-1 Stop", sSummary, "CTX-1")
        Call InitializeDisplaySettings(asDispLabels.Length, asDispLabels, _
            aclrLineColors, aeLineStyles, anLineSizes)
        Call InitializeParameters(asParamNames.Length, asParamNames, _
            aeDataTypes, afParamLastDefault)
        Call InitializeParameterDisplaySettings(afLabelY, afLabelX, abLabelRelToBar)
        Call InitializeOptimization(afParamMin, afParamMax, afParamStep, _
            abOptParameter)
    End Sub

    Public Overrides Sub CalculateExit(bLong As Boolean, oDP As EldeLin.CNSDPBase, oIndicators As EldeLin.CIndicatorLibBase, lEntryRec As Integer, fEntryPrice As Single, bCloseThruStop As Boolean, anLongAdvisor() As Short, anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)


        'No parameters
        Const lPeriod As Integer = 2
        Const fZone As Single = 30

        Dim afRSI() As Single = Nothing
        Dim afClose() As Single
        Dim lDataLength As Integer
        Dim lBar As Integer

        'Make sure there enough bars of data to be analyzed
        If oDP.NumRec <= lPeriod Then Exit Sub

        'Exit if no position
        If lEntryRec <= 0 Then Exit Sub
        If lPeriod < 1 Then Exit Sub

        'Get close data
        afClose = oDP.ArrClose()

        'Only need enough bars to calculate the RSI at the last bar
        lDataLength = oDP.NumRec
        ' Caps the RSI input at the bar being evaluated: with 500 records and nExitBar 120,
        ' lDataLength becomes 121 and the RSI covers bars 0 to 120, which is all the loops below
        ' read.
        If tExitInfo.nExitBar + 1 < lDataLength Then lDataLength = tExitInfo.nExitBar + 1

        ' On failure the sub returns before bActive is set, leaving tExitInfo unchanged.
        If oIndicators.indRelStrengthIndex(0, lDataLength, afClose, lPeriod, afRSI) = False Then Exit Sub

        ' Keeps the scan from starting before index lPeriod, so an entry at bar 1 is checked from
        ' bar 2 onward.
        If lEntryRec < lPeriod Then lEntryRec = lPeriod

        'Set Active flag
        tExitInfo.bActive = True

        If bLong = True Then

            'We are exiting a long position
            For lBar = lEntryRec To tExitInfo.nExitBar

                'We have a long position and RSI crosses above 70, exit on the close
                If afRSI(lBar) > 100 - fZone And (oDP.ArrDate()(lBar).Date <> Now.Date Or Now.TimeOfDay > New TimeSpan(15, 20, 0) Or Now.TimeOfDay < New TimeSpan(8, 30, 0)) Then

                    ' Moving nExitBar back to this bar and returning ends the scan at the earliest
                    ' hit; if no bar qualifies, nExitBar and nSigExit stay as passed in.
                    tExitInfo.nExitBar = lBar
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit Sub

                End If
            Next
        Else
            'We are exiting a short position
            For lBar = lEntryRec To tExitInfo.nExitBar

                'We have a short position and RSI crosses below 30, exit on the close
                If afRSI(lBar) < fZone And (oDP.ArrDate()(lBar).Date <> Now.Date Or Now.TimeOfDay > New TimeSpan(15, 20, 0) Or Now.TimeOfDay < New TimeSpan(8, 30, 0)) Then

                    tExitInfo.nExitBar = lBar
                    tExitInfo.nSigExit = enuStops.enuStopUserDefined
                    Exit Sub

                End If
            Next
        End If

    End Sub

    Public Overrides Sub Plot(oDP As EldeLin.CNSDPBase, oSignals As EldeLin.CSignalsBase, oIndicators As EldeLin.CIndicatorLibBase, oPlot As EldeLin.CSystemPlotBase, anLongAdvisor() As Short, anShortAdvisor() As Short)

        'There is nothing to plot for this stop
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Return "CTX1 Stop"
        End Get
    End Property

End Class
