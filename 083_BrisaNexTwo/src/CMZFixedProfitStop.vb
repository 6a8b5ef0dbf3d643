' Sets a fixed profit exit for each trade from the zone level at its entry record, with longs
' anchored on the zone high and shorts on the zone low, offset by a cushion of ATRs that is
' subtracted for longs and added for shorts. Construction registers the seven parameters and a
' green stop line. CalculateExit builds the zone arrays through the inherited GetMZLevels, derives
' the level with GetStop and CalcStop, and finds the first bar that trades through it. Plot draws
' the same level for every trade the signals object reports.
Imports EldeLin
Imports System.Drawing

Public Class CMZFixedProfitStop
    Inherits CStopBase

    Sub New()
        MyBase.New()

        ' Every array from here to the Initialize calls is positional, with one entry per
        ' parameter in asParams order, so adding a parameter means extending all of them.
        Dim bNoProps() As Boolean, bNoOpt() As Boolean
        Dim afPropMin() As Single, afPropMax() As Single
        Dim afOptMin() As Single, afOptMax() As Single, afOptStep() As Single
        Dim anRadioFlags() As Integer, aanRadioDefault()() As Integer
        Dim acolors(0) As System.Drawing.Color, aenuLineStyle(0) As enuLineStyle, anLineWidth(0) As Short
        Dim asPlotNames() As String, fParamValueAt() As Single, pParamType() As enuParamType
        Dim asParams() As String, aasRadioNames()() As String
        Dim sDescription As String = "Signals an exit when price moves above the cushion level "

        ' Only slots 1 and 6 carry real choices: Increment labels map to values 1 to 3 and
        ' Boundary labels to 0 to 3, while the empty string and zero arrays pad the rest.
        Dim sRadioDefault1() As String = {"", "", ""}, sRadioDefault2() As String = {"1 - Ticks Per Increment", "2 - Points Per Increment", "3 - Increments"}
        Dim sRadioDefault3() As String = {"", "", ""}, sRadioDefault4() As String = {"", "", ""}, sRadioDefault5() As String = {"", "", ""}, sRadioDefault6() As String = {"", "", ""}, sRadioDefault7() As String = {"0- Default", "1 - Weekly", "2 - Monthly", "3 - Quarterly"}
        Dim ianRadio1() As Integer = {0, 0, 0}, ianRadio2() As Integer = {1, 2, 3}, ianRadio3() As Integer = {0, 0, 0}, ianRadio4() As Integer = {0, 0, 0}, ianRadio5() As Integer = {0, 0, 0}, ianRadio6() As Integer = {0, 0, 0}, ianRadio7() As Integer = {0, 1, 2, 3}

        ReDim asPlotNames(0)
        ReDim asParams(6)

        asPlotNames(0) = "Stop Level"
        acolors(0) = System.Drawing.Color.Green
        aenuLineStyle(0) = enuLineStyle.enuLineStyleSolid
        anLineWidth(0) = 1

        asParams(0) = "Size"
        asParams(1) = "Increment"
        asParams(2) = "Lookback EOD (days)"
        asParams(3) = "Lookback RT (days)"
        asParams(4) = "Cushion (ATRs)"
        asParams(5) = "ATR Period"
        asParams(6) = "Boundary"

        pParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum}
        ' mafParamValue follows this order at run time; the default cushion is 1 ATR (index 4)
        ' over a 10-bar ATR (index 5), the two values GetStop forwards to CalcStop.
        fParamValueAt = {1, 1, 20, 1, 1, 10, 0}
        afPropMin = {0.1, 1, 0, 0, 0.1, 6, 0}
        afPropMax = {10, 3, 250, 20, 10, 22, 3}
        afOptMin = {0.1, 1, 0, 0, 0.1, 6, 0}
        afOptMax = {10, 3, 250, 20, 10, 22, 3}
        afOptStep = {1, 1, 20, 5, 0.1, 4, 1}
        bNoOpt = {False, False, False, False, False, False, False}
        bNoProps = {False, True, False, False, False, False, False}
        anRadioFlags = {0, 3, 0, 0, 0, 0, 4}

        aanRadioDefault = {ianRadio1, ianRadio2, ianRadio3, ianRadio4, ianRadio5, ianRadio6, ianRadio7}

        aasRadioNames = {sRadioDefault1, sRadioDefault2, sRadioDefault3, sRadioDefault4, sRadioDefault5, sRadioDefault6, sRadioDefault7}

        InitializeStop(False, False, enuPriceUnit.enuPriceUnitATR, False, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        InitializeDescription("MZ Fixed Profit Stop", "MZ Fixed Profit Stop", sDescription, "MZ-FP")
        InitializeDisplaySettings(1, asPlotNames, acolors, aenuLineStyle, anLineWidth)
        InitializeParameters(asParams.Length, asParams, pParamType, fParamValueAt)
        InitializeParameterDisplaySettings(afPropMin, afPropMax, bNoProps, anRadioFlags, aanRadioDefault, aasRadioNames)
        InitializeOptimization(afOptMin, afOptMax, afOptStep, bNoOpt)
    End Sub

    ''' <summary>
    ''' The text depends on mnUnit and quotes parameter 0; the Case Else path asserts under a
    ''' debugger and still returns a sentence without a unit.
    ''' </summary>
    Public Overrides ReadOnly Property Summary() As String
        Get
            Select Case mnUnit
                Case enuPriceUnit.enuPriceUnitPoints
                    Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " points."
                Case enuPriceUnit.enuPriceUnitPercent
                    Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " percent."
                Case enuPriceUnit.enuPriceUnitATR
                    Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " ATR."
                Case enuPriceUnit.enuPriceUnitPip
                    Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & " PIP."
                Case Else
                    Debug.Assert(False, "")
                    Summary = "Fixed Profit Stop with a stop of " & mafParamValue(0).ToString & "."
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Computes one fixed profit level and records the first bar in range that reaches it as a
    ''' fixed-profit exit; fEntryValue and the advisor arrays are unused.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                      ByVal oDP As EldeLin.CNSDPBase, _
                      ByVal oIndicators As EldeLin.CIndicatorLibBase, _
                      ByVal lEntryRec As Integer, _
                      ByVal fEntryValue As Single, _
                      ByVal bCloseThruStop As Boolean, _
                      ByVal anLongAdvisor() As Short, _
                      ByVal anShortAdvisor() As Short, _
                      ByRef tExitInfo As INSStops.TypeExitInfo)

        Dim i As Integer, fValue() As Single, nFinalBar As Integer
        Dim sValue() As Single
        Dim afMoneyZoneHigh() As Single, afMoneyZoneLow() As Single

        ' An entry record of 0 would send CalcStop to ATR index -1, so such trades are skipped.
        If lEntryRec <= 0 Then Exit Sub
        ' With ATR units, a non-positive Increment leaves the stop inactive.
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

        ' A failure here returns before bActive is set.
        If Not GetMZLevels(oDP, oIndicators, False, Nothing, lEntryRec, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) Then Exit Sub

        tExitInfo.bActive = True
        ' The level is written straight into fCurrentProfitLevel; CalcStop never returns False, so
        ' the Exit Sub branch is not taken.
        If Not GetStop(oDP, bLong, lEntryRec, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, tExitInfo.fCurrentProfitLevel) Then Exit Sub
        tExitInfo.fCurrentProfitLevel = tExitInfo.fCurrentProfitLevel

        nFinalBar = oDP.NumRec - 1
        ' The search ends at the last record or at an exit already chosen, whichever is earlier,
        ' so a later profit touch never overrides it.
        If nFinalBar > tExitInfo.nExitBar Then nFinalBar = tExitInfo.nExitBar

        ' Close-only mode compares closes; otherwise longs test the bar high and shorts the bar
        ' low.
        If bCloseThruStop Then
            sValue = oDP.ArrClose
            fValue = oDP.ArrClose
        Else
            sValue = oDP.ArrHigh
            fValue = oDP.ArrLow
        End If

        If bLong Then
            ' The loop starts at the entry bar. Example: a level of 104 with highs 103.2 and 104.0
            ' after entry exits on the second bar, since the test is inclusive.
            For i = lEntryRec To nFinalBar
                If sValue(i) >= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next i
        Else
            ' For shorts the target sits above the zone low, and any low at or under it ends the
            ' trade.
            For i = lEntryRec To nFinalBar
                If fValue(i) <= tExitInfo.fCurrentProfitLevel Then
                    tExitInfo.nExitBar = i
                    tExitInfo.nSigExit = enuStops.enuStopFixedProfit
                    Exit Sub
                End If
            Next i
        End If
    End Sub

    ''' <summary>
    ''' Collects one level segment per trade and plots them all together; no advisor data is used.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As EldeLin.CNSDPBase, _
             ByVal oSignals As EldeLin.CSignalsBase, _
             ByVal oIndicators As EldeLin.CIndicatorLibBase, _
             ByVal oPlot As EldeLin.CSystemPlotBase, _
             ByVal anLongAdvisor() As Short, _
             ByVal anShortAdvisor() As Short)

        Dim lX(,) As Single, lY(,) As Single, nXPts() As Integer, nStyle() As enuLineStyle, nWidth() As Short
        Dim lColor() As Integer, nColorIdx() As Short, alTempX() As Integer, nXCount As Integer
        Dim bLong As Boolean, bSignal As Boolean
        Dim nEntryBar As Integer, nEntryRec As Integer, nExitBar As Integer, nExitRec As Integer
        Dim fEntryExitPrice As Single, fStopLevel As Single

        Dim afMoneyZoneHigh() As Single, afMoneyZoneLow() As Single

        If oDP.NumRec <= 0 Then Exit Sub
        If mafParamValue(1) <= 0 AndAlso mnUnit = enuPriceUnit.enuPriceUnitATR Then Exit Sub

        ' The first search begins at record 0; a False result means no trades remain and nothing
        ' is added.
        bSignal = oSignals.GetNextTrade(0, nEntryRec, nEntryBar, nExitRec, nExitBar, fEntryExitPrice, bLong)
        ' Each search resumes from the previous trade's exit record.
        While bSignal
            ' Short-circuit AndAlso skips the level lookups for trades without a positive entry
            ' record and draws nothing when the zone arrays are unavailable.
            If nEntryRec > 0 AndAlso GetMZLevels(oDP, oIndicators, True, oPlot, nEntryRec, mafParamValue, afMoneyZoneHigh, afMoneyZoneLow) AndAlso _
                    GetStop(oDP, bLong, nEntryRec, afMoneyZoneHigh, afMoneyZoneLow, mafParamValue, fStopLevel) Then
                AddPlotLine(nEntryRec, nEntryBar, fStopLevel, lY, lX, Nothing, lColor, nColorIdx, nXPts, nStyle, nWidth, nXCount, manLineColor(0), manLineStyle(0), manLineWidth(0), 1000)
            End If
            bSignal = oSignals.GetNextTrade(nExitRec, nEntryRec, nEntryBar, nExitRec, nExitBar, fEntryExitPrice, bLong)
        End While

        ' Zero segments turn this into ReDim to -1, an empty array, so the plot call still gets a
        ' valid buffer.
        ReDim alTempX(nXCount - 1)
        oPlot.PlotPriceMultiPolyLine(lY, lX, alTempX, lColor, nColorIdx, nXCount, nXPts, nStyle, nWidth)

    End Sub

    ''' <summary>
    ''' Chooses the anchor by direction at the entry record, the high zone for longs and the low
    ''' zone for shorts, and forwards the cushion (index 4) and the ATR period (index 5, via CInt).
    ''' </summary>
    Private Function GetStop(ByVal oDp As EldeLin.CNSDPBase, ByVal bLong As Boolean, ByVal nEntryRec As Integer, _
            ByVal afMoneyZoneHigh() As Single, ByRef afMoneyZoneLow() As Single, _
            ByVal afParams() As Single, ByRef fStopLevel As Single) As Boolean

        Dim fMoneyZoneLevel As Single

        If bLong Then
            fMoneyZoneLevel = afMoneyZoneHigh(nEntryRec)
        Else
            fMoneyZoneLevel = afMoneyZoneLow(nEntryRec)
        End If

        Return CalcStop(oDp, bLong, fMoneyZoneLevel, CInt(afParams(5)), afParams(4), nEntryRec, fStopLevel)
    End Function

    Private Function CalcStop(ByVal oDp As EldeLin.CNSDPBase, ByVal bLong As Boolean, ByVal fMoneyZoneLevel As Single, _
            ByVal nATRPeriod As Integer, ByVal fCushionSize As Single, ByVal nEntryRec As Integer, ByRef fStopLevel As Single) As Boolean

        ' Taking the ATR from the record before entry keeps the entry bar's own range out of the
        ' offset.
        Dim fATR As Single = oDp.ATREx(nEntryRec - 1, nATRPeriod)
        Dim fAmount As Single

        ' A non-finite, huge or non-positive ATR switches the offset to a percentage.
        If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
            ' Example: a short with a zone low of 50, an ATR of 0.8 and a cushion of 2 gets 1.6,
            ' for a level of 51.6 before rounding.
            fAmount = fATR * fCushionSize
        Else
            ' Fallback: a zone level of 50 gives 0.5 regardless of the cushion, so the short level
            ' becomes 50.5.
            fAmount = fMoneyZoneLevel * 0.01F
        End If

        ' Direction sets the sign, subtracting for longs and adding for shorts, before RoundLevel
        ' is applied with the tick size; success is reported unconditionally.
        fStopLevel = RoundLevel(fMoneyZoneLevel + CSng(IIf(bLong, -fAmount, fAmount)), oDp.TickSize)
        Return True
    End Function

End Class
