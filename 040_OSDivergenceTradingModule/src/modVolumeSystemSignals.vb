Imports EldeLin

''' <summary>
''' Pivots and divergence signals of the divergence systems (RSI-DS, ROC-DS). Pivots follow the
''' indicator library's WT pivot rule: a high or low is confirmed once the value turns away from it
''' by Sensitivity times Wilder's volatility over ATR Periods.
''' </summary>
Public Module modVolumeSystemSignals

    ''' <summary>
    ''' Fills, for each record, the latest pivot confirmed up to that record: alPivotInx(rec) holds
    ''' its record (-1 before the first one) and alPivotTyp(rec) 1 for a high, -1 for a low, 0 for
    ''' none. bPrice False finds the pivots of afValues; bPrice True those of the bars' highs and lows,
    ''' measured on the close. With bPlot, each pivot is joined to the one before it, on the
    ''' indicator's pane or on price. False when the volatility cannot be computed.
    ''' </summary>
    Public Function GetWTPivots(ByVal oDP As CNSDPBase, ByVal afValues() As Single, ByVal oIndicators As CIndicatorLibBase, _
                                ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, _
                                ByRef alPivotInx() As Integer, ByRef alPivotTyp() As Integer, ByVal bPrice As Boolean, _
                                ByVal oPlot As IOTSystemPlot, ByVal bPlot As Boolean, _
                                ByVal lColor As Integer, ByVal nStyle As enuLineStyle, ByVal nWidth As Short) As Boolean
        Const PIVOT_COUNT As Integer = 2
        Dim afHigh(), afLow(), afClose(), afATR() As Single
        Dim anLowBar(PIVOT_COUNT - 1), anHighBar(PIVOT_COUNT - 1) As Integer
        Dim afLowPivot(PIVOT_COUNT - 1), afHighPivot(PIVOT_COUNT - 1) As Single
        Dim nPivotType, nNewPivotBar, nFirst, nLast, nStart, nRec As Integer
        Dim fNewPivot As Single
        Dim bNewPivot As Boolean
        Dim nPivot As Integer = -1
        Dim nType As Integer = 0
        Dim fPivot As Single

        If bPrice Then
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
            afClose = oDP.ArrClose
        Else
            ' Records before the indicator's first value (FLT_FLOOR) take that value, so they add no
            ' range to the volatility.
            For nFirst = 0 To UBound(afValues)
                If afValues(nFirst) > -1.0E+20! Then Exit For
            Next
            If nFirst > UBound(afValues) Then Return False
            afClose = CType(afValues.Clone(), Single())
            For nRec = 0 To nFirst - 1
                afClose(nRec) = afValues(nFirst)
            Next
            afHigh = afClose
            afLow = afClose
        End If
        nLast = Math.Min(UBound(afClose), oDP.NumRec - 1)
        ReDim alPivotInx(oDP.NumRec - 1)
        ReDim alPivotTyp(oDP.NumRec - 1)
        For nRec = 0 To oDP.NumRec - 1
            alPivotInx(nRec) = -1
        Next

        If Not oIndicators.indWildersVolatility(0, nLast + 1, afHigh, afLow, afClose, nATRPeriods, afATR) Then Return False
        ' As in the wave trader's zig-zag: the volatility settles over twice its period.
        nStart = nFirst + 2 * nATRPeriods + 1
        If nStart > nLast Then Return True

        oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nPivotType, fNewPivot, nNewPivotBar, anLowBar, afLowPivot, _
                                          anHighBar, afHighPivot, bNewPivot, PIVOT_COUNT, nStart)
        For nRec = nStart To nLast
            bNewPivot = False
            oIndicators.indWTPivots(afHigh(nRec), afLow(nRec), afClose(nRec), afClose, nRec, nPivotType, fNewPivot, nNewPivotBar, _
                                    anLowBar, afLowPivot, anHighBar, afHighPivot, fSensitivity, bNewPivot, afATR)
            If bNewPivot Then
                ' The search has turned: to lows after a confirmed high, to highs after a low.
                Dim nNewType As Integer = If(nPivotType < 0, 1, -1)
                Dim nNew As Integer = If(nNewType = 1, anHighBar(0), anLowBar(0))
                Dim fNew As Single = If(nNewType = 1, afHighPivot(0), afLowPivot(0))
                If bPlot AndAlso nPivot >= 0 Then
                    If bPrice Then
                        oPlot.PlotPriceLine(nPivot, fPivot, nNew, fNew, lColor, nStyle, nWidth)
                    Else
                        oPlot.PlotFullLine(nPivot, fPivot, nNew, fNew, lColor, nStyle, nWidth, afValues, afValues)
                    End If
                End If
                nPivot = nNew
                nType = nNewType
                fPivot = fNew
            End If
            alPivotInx(nRec) = nPivot
            alPivotTyp(nRec) = nType
        Next
        Return True
    End Function

    ''' <summary>
    ''' Signals where the last two price pivots of a kind and the indicator pivots of that kind
    ''' nearest to each of them (within nTolerance bars, by TBO) disagree: a higher price high with a
    ''' lower indicator high gives a short, a lower price low with a higher indicator low a long, on
    ''' the record where the pivots are known. Each price pivot signals at most once. With bPlot the
    ''' divergence is drawn on the indicator (afScaleMinValue/afScaleMaxValue are that line's scale)
    ''' and on price, in line slot 1.
    ''' </summary>
    Public Sub VolumeSystemsDivergence(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByRef afValues() As Single, _
                                       ByRef afHigh() As Single, ByRef afLow() As Single, ByRef alTBO() As Integer, _
                                       ByVal nTolerance As Integer, _
                                       ByRef alIndPivotInx() As Integer, ByRef alIndPivotTyp() As Integer, _
                                       ByRef alPricePivotInx() As Integer, ByRef alPricePivotTyp() As Integer, _
                                       ByVal bPlot As Boolean, ByRef afScaleMinValue() As Single, ByRef afScaleMaxValue() As Single, _
                                       ByVal oSignals As IOTSignals, ByVal oPlot As IOTSystemPlot, _
                                       ByVal anLineColor() As Integer, ByVal anLineStyle() As enuLineStyle, ByVal anLineWidth() As Short)
        ' Slot 0 is highs, slot 1 lows. (slot, 0) is the latest price pivot, (slot, 1) the one before.
        Dim aoInd() As List(Of Integer) = {New List(Of Integer), New List(Of Integer)}
        Dim anPrice(,) As Integer = {{-1, -1}, {-1, -1}}
        Dim anSignalled() As Integer = {-1, -1}
        Dim abChanged(1) As Boolean
        Dim nRec, nSlot, nInd1, nInd2, nPrice1, nPrice2 As Integer
        Dim nSignal As enuSignals

        For nRec = 0 To lEndRec
            abChanged(0) = False
            abChanged(1) = False
            If alIndPivotTyp(nRec) <> 0 Then
                nSlot = If(alIndPivotTyp(nRec) = 1, 0, 1)
                If aoInd(nSlot).Count = 0 OrElse aoInd(nSlot)(aoInd(nSlot).Count - 1) <> alIndPivotInx(nRec) Then
                    aoInd(nSlot).Add(alIndPivotInx(nRec))
                    abChanged(nSlot) = True
                End If
            End If
            If alPricePivotTyp(nRec) <> 0 Then
                nSlot = If(alPricePivotTyp(nRec) = 1, 0, 1)
                If anPrice(nSlot, 0) <> alPricePivotInx(nRec) Then
                    anPrice(nSlot, 1) = anPrice(nSlot, 0)
                    anPrice(nSlot, 0) = alPricePivotInx(nRec)
                    abChanged(nSlot) = True
                End If
            End If

            For nSlot = 0 To 1
                nPrice1 = anPrice(nSlot, 1)
                nPrice2 = anPrice(nSlot, 0)
                If Not abChanged(nSlot) OrElse nPrice1 < 0 OrElse anSignalled(nSlot) = nPrice2 Then Continue For
                nInd1 = NearestPivot(aoInd(nSlot), nPrice1, alTBO, nTolerance)
                nInd2 = NearestPivot(aoInd(nSlot), nPrice2, alTBO, nTolerance)
                If nInd1 < 0 OrElse nInd2 <= nInd1 Then Continue For

                Dim afPrice() As Single = If(nSlot = 0, afHigh, afLow)
                Dim fIndChange As Single = afValues(nInd2) - afValues(nInd1)
                Dim fPriceChange As Single = afPrice(nPrice2) - afPrice(nPrice1)
                If nSlot = 0 AndAlso fIndChange < 0 AndAlso fPriceChange > 0 Then
                    nSignal = enuSignals.enuSignalsShort
                ElseIf nSlot = 1 AndAlso fIndChange > 0 AndAlso fPriceChange < 0 Then
                    nSignal = enuSignals.enuSignalsLong
                Else
                    Continue For
                End If
                anSignalled(nSlot) = nPrice2
                If nRec < lStartRec Then Continue For

                oSignals.AddSignalToPlot(nSignal, nRec, afValues(nRec), enuPCDChartZone.enuChartZonePlot1)
                If bPlot Then
                    oPlot.PlotFullLine(nInd1, afValues(nInd1), nInd2, afValues(nInd2), anLineColor(1), anLineStyle(1), anLineWidth(1), _
                                       afScaleMinValue, afScaleMaxValue)
                    oPlot.PlotPriceLine(nPrice1, afPrice(nPrice1), nPrice2, afPrice(nPrice2), anLineColor(1), anLineStyle(1), anLineWidth(1))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The pivot of the list nearest in TBO to record nRec, no more than nTolerance away; -1 if none.
    ''' </summary>
    Private Function NearestPivot(ByVal oPivots As List(Of Integer), ByVal nRec As Integer, ByRef alTBO() As Integer, ByVal nTolerance As Integer) As Integer
        Dim nBest As Integer = -1
        For Each nPivot As Integer In oPivots
            Dim nDistance As Integer = Math.Abs(alTBO(nPivot) - alTBO(nRec))
            If nDistance <= nTolerance AndAlso (nBest < 0 OrElse nDistance < Math.Abs(alTBO(nBest) - alTBO(nRec))) Then nBest = nPivot
        Next
        Return nBest
    End Function

End Module
