' Produces long signals, and optionally draws a level line, whenever the current close sits within
' an ATR-scaled band of a recent swing pivot. CreatePlot and CreateSignals both run
' CalculatePivots. It seeds the pivot lists with CPivots.bInitializePivots, then on each bar
' updates them with bCalculatePivots and searches them with nFindPivots.
Imports System
Imports System.Drawing
Imports EldeLin


Public Class CSystemFulcrumSR
    Inherits CSystemBase

    Public Sub New()
        MyBase.New()
        Const sDescription As String = _
            "This system generates support and resistance signals " & _
            "designed to engage a fulcrum."
        Dim sLineNames() As String = {"Level"}
        Dim anLineColor() As Color = {Color.Black}
        Dim aeLineStyle() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidth() As Short = {1}

        Dim asParamNames() As String = _
           {"Pivot Sense", "Cushion", "Lookback", "ATR Periods"}
        Dim aeParamType() As enuParamType = _
           {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, _
            enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}

        ' Defaults are pivot sense 2, cushion 1.0 ATR, lookback 100 bars and 14 ATR periods;
        ' abUseForOpt keeps all four out of optimization.
        Dim afDefaultParams() As Single = {2, 1.0, 100.0, 14.0}

        Dim afMinParams() As Single = {0.05, 0.05, 2.0, 2.0}
        Dim afMinParamDefaults() As Single = {0.05, 0.05, 2.0, 2.0}
        Dim afMaxParams() As Single = {5.0, 5.0, 500.0, 100.0}
        Dim afMaxParamDefaults() As Single = {5.0, 5.0, 500.0, 100.0}
        Dim afStepParams() As Single = {0.05, 0.05, 1.0, 1.0}
        Dim abUseForOpt() As Boolean = {False, False, False, False}

        Me.InitializeSystem(enuSystemClass.enuSystemClassPattern)
        Me.InitializeDescription("Fulcrum System", "FUL-SR", sDescription)
        Me.InitializeDisplaySettings(1, sLineNames, anLineColor, aeLineStyle, anLineWidth)
        Me.InitializeParameters(4, asParamNames, aeParamType, afDefaultParams)
        Me.InitializeParameterDisplaySettings(afMinParams, afMaxParams)
        Me.InitializeOptimization(afMinParamDefaults, afMaxParamDefaults, afStepParams, abUseForOpt)

    End Sub


    ''' <summary>
    ''' Scans every record with plotting on.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
            ByVal oSignals As CSignalsBase, _
            ByVal oIndicators As CIndicatorLibBase, _
            ByVal oPlot As CSystemPlotBase)

        Call CalculatePivots(oDP, oIndicators, oPlot, True, oSignals, 0, oDP.NumRec - 1)

    End Sub
    ''' <summary>
    ''' Same pass as CreatePlot but with no plot object, so only signals for bars nStartRec to
    ''' nEndRec are added.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
           ByVal nEndRec As Integer, _
           ByVal oDP As CNSDPBase, _
           ByVal oSignals As CSignalsBase, _
           ByVal oIndicators As CIndicatorLibBase)
        Call CalculatePivots(oDP, oIndicators, Nothing, False, oSignals, nStartRec, nEndRec)

    End Sub

    ''' <summary>
    ''' The Single maximum is converted implicitly to Integer on return, so a cushion maximum of 5.0
    ''' gives 5.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParam As Single()) As Integer
        '4/18/2011: warmup period is cushion...
        Return afMaxParam(1)
    End Function
    Private Function CalculatePivots(ByRef oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByRef oPlot As CSystemPlotBase, ByVal bPlot As Boolean, ByRef oSignals As CSignalsBase, ByVal nStartRec As Integer, ByVal nEndRec As Integer) As Boolean
        Dim afHigh() As Single, afLow() As Single, afClose() As Single, afHighPivot() As Single, afLowPivot() As Single
        Dim anHighBar() As Integer, anLowBar() As Integer, nPivotType As Integer, fNewPivot As Single, nNewPivotBar As Integer
        Dim bSignalOK As Boolean
        Dim n As Integer, nRec As Integer, nPivot As Integer, fPivotValue As Single
        Dim fLevel As Single
        Dim afATR() As Single, nLookBack As Integer, fCushion As Single, fPivotSense As Single

        nRec = oDP.NumRec
        fPivotSense = ParameterValue(0)

        ' Each pivot and bar list gets NumRec+1 slots, indexed 0 to NumRec, while afATR holds one
        ' value per record.
        ReDim anHighBar(nRec), anLowBar(nRec), afATR(nRec - 1), afLowPivot(nRec), afHighPivot(nRec)
        fLevel = ParameterValue(1)
        ' The start bar grows with the cushion parameter: cushion 1.0 gives 2*1+1 = 3, which also
        ' keeps afHigh(n-1) valid in bInitializePivots.
        n = 2 * CInt(ParameterValue(1)) + 1   'start point...
        If n > oDP.NumRec - 1 Then Exit Function

        afHigh = oDP.ArrHigh
        afLow = oDP.ArrLow
        afClose = oDP.ArrClose
        nLookBack = ParameterValue(2)    'bars to lookback for pivot...
        ' If the Wilder volatility over ParameterValue(3) periods cannot be computed, nothing is
        ' produced.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, afLow, afClose, ParameterValue(3), afATR) Then Exit Function

        ' nRec still holds NumRec here, so the record count becomes the pivot count, with bar n as
        ' the seed.
        CPivots.bInitializePivots(afHigh, afLow, afClose, nPivotType, fNewPivot, nNewPivotBar, anLowBar, afLowPivot, anHighBar, afHighPivot, bSignalOK, nRec, n)
        For nRec = n To oDP.NumRec - 1
            ' Closes are the reversal measure, so a pivot is confirmed once the close moves
            ' pivot-sense ATRs away from the close at the pending extreme bar.
            CPivots.bCalculatePivots(afHigh(nRec), afLow(nRec), afClose(nRec), afClose, nRec, nPivotType, fNewPivot, nNewPivotBar, anLowBar, afLowPivot, anHighBar, afHighPivot, fPivotSense, bSignalOK, afATR)
            ' Cushion scales the current ATR into a band: cushion 1.0 with ATR 2.5 accepts pivots
            ' strictly between close-2.5 and close+2.5.
            fCushion = fLevel * afATR(nRec)
            ' Returns -1 when no pivot is found inside both the band and the lookback; otherwise
            ' returns the pivot's bar, with its price in fPivotValue.
            nPivot = CPivots.nFindPivots(nRec, afClose(nRec), afLowPivot, afHighPivot, anLowBar, anHighBar, fCushion, nLookBack, oDP.NumRec, fPivotValue)
            If nPivot >= 0 And nRec >= nStartRec And nRec <= nEndRec Then
                ' Bars not yet past the lookback count give no signal even when a pivot matched.
                If nRec > nLookBack Then
                    Call oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
                    ' The line runs flat at the pivot price from the pivot bar to the current bar.
                    If bPlot Then Call oPlot.PlotPriceLine(nPivot, fPivotValue, nRec, fPivotValue, ArrLineColor(0), ArrLineStyle(0), ArrLineWidth(0))
                End If
            End If
        Next nRec

    End Function
End Class
