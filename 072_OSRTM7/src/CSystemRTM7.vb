' Generates RTM7 long and short signals from a 6-period RSI of closes. A turn out of the extremes
' below 15 or above 85 marks a candidate, and indicator filters decide which candidates become
' plotted signals. CreateSignals and CreatePlot both go through RunSignals, which computes the RSI
' over the range and passes it to GenerateSignalsRTM7. That method first runs a state machine over
' the RSI to flag candidates. It then tests each candidate against highest-high, lowest-low, trend
' intensity, gap count and Wilder's volatility series.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.enuPCDChartZone
Imports EldeLin.enuSignals
Imports EldeLin.enuSystemClass

Public Class CSystemRTM7
    Inherits CSystemBase

    Private Const WINDOWPERIODS As Integer = 5
    Private mnPeriods As Integer = WINDOWPERIODS

    ''' <summary>
    ''' Registers an oscillator-class system; the empty arrays give zero parameters and zero display
    ''' functions.
    ''' </summary>
    Public Sub New()
        Dim sDescription As String = "System generates RTM7 signals"
        Dim asDispFunctionNames() As String = {}
        Dim aoFunctionDispStyle() As Color = {}
        Dim aeFunctionDispLineStyle() As EldeLin.enuLineStyle = {}
        Dim aeFunctionDispThickness() As Short = {}
        Dim asParmNames() As String = {}
        Dim aeParmTypes() As enuParamType = {}
        Dim afDefaultVal() As Single = {}
        Dim afMinVal() As Single = {}
        Dim afMaxVal() As Single = {}
        Dim afStepVal() As Single = {}
        Dim afOptMin() As Single = {}
        Dim afOptMax() As Single = {}
        Dim abOptimize() As Boolean = {}

        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("RTM7", "RTM7", sDescription)
        InitializeDisplaySettings(asDispFunctionNames.Length, asDispFunctionNames, _
               aoFunctionDispStyle, aeFunctionDispLineStyle, aeFunctionDispThickness)
        InitializeParameters(asParmNames.Length, asParmNames, aeParmTypes, afDefaultVal)
        InitializeParameterDisplaySettings(afMinVal, afMaxVal, Nothing, Nothing, Nothing, Nothing)
        InitializeOptimization(afStepVal, afOptMin, afOptMax, abOptimize)
    End Sub


#Region "Libraries Initialization Methods"

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        ' RSI(6) and then TII(60, 30) started after it: TII, read by both filters, has its first
        ' value on record 96 and is 0 before it, which the short filter (TII < 5) would pass.
        Return 6 + 60 + 30
    End Function

#End Region

#Region "System and Plot Methods"

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, _
            ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        ' Signal pass over the caller's range, without plotting.
        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase)
        ' The plot pass always covers every record, 0 to NumRec - 1.
        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim nRecCount As Integer = lEndRec - lStartRec + 1
        Dim afSRC(3) As Single
        Dim asLabel(3) As String

        Dim lLookbackPeriod As Integer = 6
        Dim nSourceRecCount As Integer = (nRecCount)

        ' The range must be longer than the RSI lookback: a range of 6 records produces nothing,
        ' and 7 is the minimum.
        If nRecCount <= 0 Or lLookbackPeriod < 1 Or nRecCount <= lLookbackPeriod Then Exit Sub

        Dim fSRC() As Single = Nothing
        ' RSI(6) of closes over the whole range goes into fSRC; a failed calculation ends the run
        ' with no signals.
        If Not oIndicators.indRelStrengthIndex(lStartRec, nSourceRecCount, oDP.ArrClose, lLookbackPeriod, fSRC) Then Exit Sub

        ' The first 6 records are RSI warm-up. GenerateSignalsRTM7 also uses its first record to
        ' seed the previous value, so the earliest candidate is lStartRec + 7.
        GenerateSignalsRTM7(lStartRec + lLookbackPeriod, lEndRec, oDP, oIndicators, fSRC, oSignals)

    End Sub

#Region "RTM7"

    ''' <summary>
    ''' Flags candidate records in arrays indexed by absolute record number, then filters them.
    ''' afDest holds the RSI and is read at the same absolute records as the price and indicator
    ''' arrays.
    ''' </summary>
    Private Sub GenerateSignalsRTM7(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef afDest() As Single, _
                  ByVal oSignals As CSignalsBase)
        Dim bPassFilter As Boolean
        Dim afHigh() As Single
        Dim afHigh2() As Single
        Dim afLow() As Single
        Dim afLow2() As Single
        Dim afClose() As Single
        Dim afTII() As Single
        Dim fValue As Single
        ' Thresholds are strict: an RSI of exactly 15 or 85 neither arms a side nor triggers a
        ' candidate.
        Dim fRSILo As Single = 15
        Dim fRSIHi As Single = 85
        ' True only until the first threshold cross. That cross arms whichever side it crossed,
        ' whatever nDirection holds.
        Dim bOkToFilter As Boolean = True
        Dim bSignalCrossed As Boolean = False
        Dim bOkToCheckAbove As Boolean = False
        Dim bOkToCheckBelow As Boolean = False
        ' 0 means no candidate yet or re-armed, 1 means after a long candidate and 2 after a
        ' short. Once bOkToFilter is off, only a cross on the same side as the last candidate
        ' resets it.
        Dim nDirection As Integer
        Dim bIsFilteredLong() As Boolean
        Dim bIsFilteredShort() As Boolean
        Dim lRec As Integer

        'GetData
        afClose = oDP.ArrClose
        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow

        ' 5-bar highest high and 3-bar lowest low. Any failed indicator ends the method before any
        ' signal is added.
        If Not oIndicators.indHighestHigh(lStartRec, lEndRec - lStartRec + 1, afHigh, 5, afHigh2) Then Exit Sub
        If Not oIndicators.indLowestLow(lStartRec, lEndRec - lStartRec + 1, afLow, 3, afLow2) Then Exit Sub
        If Not oIndicators.indTrendIntensityIndex(lStartRec, lEndRec - lStartRec + 1, afClose, 60, 30, afTII) Then Exit Sub
        Dim afGAP3Bars2() As Single
        ' The two gap counts share every setting except the last two flags. The long filter reads
        ' afGAP3Bars2, and the short filter reads afGAP3Bars4.
        If Not oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, oDP.ArrOpen, _
            afHigh, afLow, afClose, 2, 1.0, enuPriceUnit.enuPriceUnitPoints, 14, True, False, afGAP3Bars2) Then Exit Sub
        Dim afGAP3Bars4() As Single
        If Not oIndicators.indGapCounter(lStartRec, lEndRec - lStartRec + 1, oDP.ArrOpen, _
            afHigh, afLow, afClose, 2, 1.0, enuPriceUnit.enuPriceUnitPoints, 14, False, True, afGAP3Bars4) Then Exit Sub
        Dim afWildersVolHigh() As Single
        ' The 14-period volatility sets the required distance from the recent extreme; the
        ' 2-period one sizes the margin between the close and the bar's end.
        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 14, afWildersVolHigh) Then Exit Sub
        Dim afWildersVolLow() As Single
        If Not oIndicators.indWildersVolatility(lStartRec, lEndRec - lStartRec + 1, afHigh, afLow, afClose, 2, afWildersVolLow) Then Exit Sub

        lRec = lStartRec
        ' Sized to lEndRec so the flags can be indexed by absolute record number.
        ReDim bIsFilteredLong(lEndRec)
        ReDim bIsFilteredShort(lEndRec)
        ' Seeds fValue with the first RSI, so each loop step compares the current RSI with the
        ' previous one.
        If lRec <= lEndRec Then
            fValue = afDest(lRec)
            lRec += 1
        End If

        Do While lRec <= lEndRec
            '****Check to see if latest RSI value is above the low or below the high
            '****so we can start checking for a cross of the low or high threshold value.
            If Not bSignalCrossed AndAlso bOkToCheckAbove AndAlso fValue < fRSILo AndAlso (afDest(lRec) > fValue) Then
                bPassFilter = True
                bIsFilteredLong(lRec) = True
                nDirection = 1
                bOkToCheckAbove = False
                bOkToCheckBelow = True
            ElseIf Not bSignalCrossed AndAlso bOkToCheckBelow AndAlso fValue > fRSIHi AndAlso (afDest(lRec) < fValue) Then
                bPassFilter = True
                bIsFilteredShort(lRec) = True
                nDirection = 2
                bOkToCheckAbove = True
                bOkToCheckBelow = False
            ElseIf (fValue > fRSILo) AndAlso (afDest(lRec) < fRSILo) Then
                If nDirection = 1 OrElse bOkToFilter Then
                    nDirection = 0
                    bOkToCheckAbove = True
                    bOkToFilter = False
                End If
            ElseIf (fValue < fRSIHi) AndAlso (afDest(lRec) > fRSIHi) Then
                If nDirection = 2 OrElse bOkToFilter Then
                    nDirection = 0
                    bOkToCheckBelow = True
                    bOkToFilter = False
                End If
            End If


            ' A candidate blocks candidates on the next record only; the record after that clears
            ' the block.
            If bPassFilter Then
                bSignalCrossed = True
                bPassFilter = False
            ElseIf bSignalCrossed Then
                bSignalCrossed = False
            End If

            fValue = afDest(lRec)
            lRec += 1
        Loop

        For lRec = lStartRec To lEndRec
            If bIsFilteredLong(lRec) Then
                ' A long is kept only when the low sits more than the 14-period volatility below
                ' the 5-bar high and TII is above 95. No gap may be counted, and the close must be
                ' at least a quarter of the 2-period volatility under the high.
                If afLow(lRec) < afHigh2(lRec) - afWildersVolHigh(lRec) AndAlso _
                     afTII(lRec) > 95 AndAlso _
                     afGAP3Bars2(lRec) < 1 AndAlso _
                     afClose(lRec) < afHigh(lRec) - afWildersVolLow(lRec) * 0.25 Then
                    ' The signal is plotted at the RSI value, in chart zone 1.
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lRec, afDest(lRec), enuPCDChartZone.enuChartZonePlot1)
                End If
            ElseIf bIsFilteredShort(lRec) Then
                ' This mirrors the long filter: the high must be above the 3-bar low plus the
                ' volatility, TII below 5, and the close above the low by the margin.
                If afHigh(lRec) > afLow2(lRec) + afWildersVolHigh(lRec) AndAlso _
                     afTII(lRec) < 5 AndAlso _
                     afGAP3Bars4(lRec) < 1 AndAlso _
                     afClose(lRec) > afLow(lRec) + afWildersVolLow(lRec) * 0.25 Then
                    oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lRec, afDest(lRec), enuPCDChartZone.enuChartZonePlot1)
                End If
            End If
        Next

    End Sub
#End Region


#End Region

End Class
