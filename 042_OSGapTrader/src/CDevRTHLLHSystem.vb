' Turns pivot swings into long and short signals, both for the chart and for the back test engine.
' The constructor registers five parameters, one plotted series and optimization ranges with the
' base class. CreatePlot and CreateSignals each call bPivotBars, which feeds every bar from 21
' onward into the indicator library's pivot tracker. bPivotBars marks a bar +1 or -1 when a newly
' confirmed pivot forms a higher low or lower high that passes the lookback, size and same-day
' tests. Each caller turns those marks into signals from bar 100 onward, and CreateSignals also
' keeps them inside its requested range.
Imports System.Drawing
Imports EldeLin

Public Class CDevRTHLLHSystem
Inherits CSystemBase
    Public Sub New()
        'Call base class to initialize the resulting signal class 
        Dim sInstructions As String = "Detects Higher Low and Lower High Patterns"
        Dim asSeriesNames() As String = {"Pivots"}
        Dim abSeriesColors() As System.Drawing.Color = _
        {System.Drawing.Color.FromArgb(255, 128, 64, 64)}
        Dim aeLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid}
        Dim anLineWidths() As Short = {1}
        ' These parameter arrays are parallel by index, and ParameterValue reads by that index: 0
        ' Sensitivity, 1 ATR Periods, 2 Anchor, 3 Lookback, 4 Minimum Hump. Each array must keep
        ' five entries to match the count given to InitializeParameters.
        Dim asParamNames() As String = {"Sensitivity", "ATR Periods", "Anchor", "Lookback", "Minimum Hump"}
        Dim aeParamTypes() As enuParamType = {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeBoolean, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
        Dim afDefault() As Single = {1, 14, 0, 100, 1}
        Dim afJump() As Single = {0, 1, 0, 1, 0}
        Dim afStart() As Single = {5, 500, 1, 500, 10}
        Dim afOptStart() As Single = {0, 1, 0, 1, 0}
        Dim afStop() As Single = {5, 500, 1, 500, 10}
        Dim afStep() As Single = {1, 1, 1, 1, 1}
        Dim abParamOOS() As Boolean = {False, False, False, False, False} 
        Dim abFixedParams() As Boolean = {False, False, False, False, False}
        
        
        'Initialization of system properties and optimization settings happens in this  
        '  called routine.
        Call Me.InitializeSystem(enuSystemClass.enuSystemClassPattern)
                            
        Call Me.InitializeDescription(New CSystemsLib().LibraryID, _
                                      "GapTrader RT HLLH", _
                                      "GAP-RT-HLLH", _
                                      sInstructions)
                                  
        Call Me.InitializeDisplaySettings(1, _
                                          asSeriesNames, _
                                          abSeriesColors, _
                                          aeLineStyles, _
                                          anLineWidths)
                                            
        Call Me.InitializeParameters(5, _
                                     asParamNames, _
                                     aeParamTypes, _
                                     afDefault)
                
        Call Me.InitializeParameterDisplaySettings(afJump, _
                                                   afStart, _
                                                   abFixedParams)

        Call Me.InitializeOptimization(afOptStart, _
                                       afStop, _
                                       afStep, _
                                       abParamOOS) 
    End Sub
    
    ''' <summary>
    ''' Check to make sure that all parameters are valid.  This function is optional.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) _
        As Boolean

        ' Only Sensitivity, ATR Periods and Lookback are checked, so Anchor and Minimum Hump
        ' accept any value. With the defaults 1, 14 and 100, all three tests pass. And evaluates
        ' every comparison rather than stopping at the first false one.
        If Me.ParameterValue(0) > 0 And _
           Me.ParameterValue(1) > 1 And _
           Me.ParameterValue(3) > 0 Then
            Return True
        Else
            sErrorDescription = "Parameter Error." 
            Return False
        End If
    End Function
    
    Public Overrides Sub CreatePlot(ByVal oDP As CNSDPBase, _
                                    ByVal oSignals As CSignalsBase, _
                                    ByVal oIndicators As CIndicatorLibBase, _
                                    ByVal oPlot As CSystemPlotBase)
                                              
        ' This is the last bar index, so afIndicator gets one zero-initialized slot per bar, which
        ' bPivotBars fills in place.
        Dim nNumRec As Integer = oDP.NumRec-1
        Dim afIndicator(nNumRec) As Single
        Dim nRec As Integer
        
        ' This evaluates to 100, so at least 101 bars are needed and no signal comes before bar
        ' 100, even though bPivotBars starts marking bars at 21.
        Dim nMinStart = Math.Max(0, 100)
        
        'Step 1.
        'Make sure there are enough bars.  
        If nNumRec < nMinStart Then
            Exit Sub
        End If        
        
        '=======================================================================
        'Step 2.
        'Calculate the Indicator Data
        If Not bPivotBars(oDP, oIndicators, afIndicator, _
                          Not ParameterValue(2)=0, _
                          ParameterValue(4), _
                          CInt(ParameterValue(3)), _
                          True, _
                          oPlot) Then Exit Sub

        '=======================================================================
        'Step 3.
        'Create the buy and sell signals.
        For nRec = nMinStart To nNumRec
            ' bPivotBars writes +1 for a long setup, -1 for a short one and 0 otherwise, so at
            ' most one of these tests holds on a bar.
            If afIndicator(nRec) > 0 Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
            End If
            If afIndicator(nRec) < 0 Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, nRec)            
            End If
        Next nRec
    End Sub
    
    ''' <summary>
    ''' This is where you set up system signals for the back test engine.
    ''' </summary>
    Public Overrides Sub CreateSignals(ByVal nStartRec As Integer, _
                                       ByVal nEndRec As Integer, _
                                       ByVal oDP As CNSDPBase, _
                                       ByVal oSignals As CSignalsBase, _
                                       ByVal oIndicators As CIndicatorLibBase)
    
        Dim nNumRec As Integer = oDP.NumRec-1
        Dim afIndicator(nNumRec) As Single
        Dim nRec As Integer
        
        ' Example: with nStartRec 50, nEndRec 300 and 500 bars, the loop runs over bars 100 to 499
        ' and signals appear only on bars 100 to 300. Pivots are still tracked from bar 21 across
        ' the whole series.
        Dim nMinStart = Math.Max(nStartRec, 100)
        
        'Step 1.
        'Make sure there are enough bars.  
        If nNumRec < nMinStart Then
            Exit Sub
        End If
        
        'Step 2.
        'Calculate the Indicator Data
        If Not bPivotBars(oDP, oIndicators, afIndicator, _
                          Not ParameterValue(2)=0, _
                          ParameterValue(4), _
                          CInt(ParameterValue(3)), _
                          False, _
                          Nothing) Then Exit Sub

        'Step 3.
        'Create the buy and sell signals.
        For nRec = nMinStart To nNumRec
            ' Bars after nEndRec are evaluated but filtered out here. Nothing was passed for oPlot
            ' above because bPivotBars reads it only when bPlot is True.
            If afIndicator(nRec) > 0 And nRec >= nStartRec And nRec <= nEndRec Then
                oSignals.AddSignal(enuSignals.enuSignalsLong, nRec)
            End If
            If afIndicator(nRec) < 0 And nRec >= nStartRec And nRec <= nEndRec Then
                oSignals.AddSignal(enuSignals.enuSignalsShort, nRec)            
            End If
        Next nRec
    End Sub
    
    ''' <summary>
    ''' Writes +1, -1 or 0 into afLongIndicator, which holds both directions, but only on bars where
    ''' a pivot was just confirmed. Returns False when there are 21 bars or fewer or the volatility
    ''' series cannot be built, and callers then emit no signals.
    ''' </summary>
    Private Function bPivotBars(ByRef oDP As CNSDPBase, _
                             oIndicators As CIndicatorLibBase, _
                             ByRef afLongIndicator() As Single, _
                             ByVal bAnchor As Boolean, _
                             ByVal fHump As Single, _
                             ByVal nLookback As Integer, _
                             ByVal bPlot As Boolean, _
                             ByRef oPlot As CSystemPlotBase) As Boolean
        
        ' The pivot arrays below are declared with upper bound nSwings, giving indexes 0 to 3; the
        ' setup tests use indexes 0, 1 and 2.
        Dim nSwings As Integer = 3 'enum swings
        Dim fSens As Single = Me.ParameterValue(0)
        Dim nPeriods As Integer = CInt(Me.ParameterValue(1))
        
        'Output 
        Dim anPivot(nSwings) As Integer
        Dim anPivotRec(nSwings) As Integer
        Dim afWV(oDP.NumRec - 1) As Single
        Dim afPivots(nSwings) As Single
        Dim afPivotPrice(nSwings) As Single
        
        'Ref
        Dim fLastPrice As Single
        Dim nLastRec As Integer
        Dim nLastPivot As Integer
        Dim bConfirm As Boolean
        
        'Input
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim afClose() As Single
        Dim nRec As Integer
        
        ' With NumRec of 21 or fewer there is no bar to evaluate, so False is returned before any
        ' data is read.
        Dim nStartRec = 21
        If nStartRec >= oDP.NumRec Then Return False
        afHigh = oDP.ArrHigh()
        afLow = oDP.ArrLow()
        afClose = oDP.ArrClose()
        
        ' afWV holds a volatility value for each bar over nPeriods bars and scales the Minimum
        ' Hump test. If it fails, Exit Function returns the default False.
        If Not oIndicators.indWildersVolatility(0, oDP.NumRec, afHigh, _
                                       afLow, afClose, _
                                       nPeriods, _
                                       afWV) Then Exit Function

        'Add points to the chart
        Call oIndicators.indInitializeWTPivots(afHigh, afLow, afClose, nLastPivot, fLastPrice, nLastRec, _
                                               anPivot, afPivots, anPivotRec, afPivotPrice, _
                                               bConfirm, _
                                               nSwings, nStartRec)
        
        ' The branches below read nLastPivot, bConfirm and the pivot arrays after each call, so
        ' they depend on indWTPivots updating them. Bars where bConfirm is False are left at zero.
        For nRec = nStartRec To oDP.NumRec-1
            Call oIndicators.indWTPivots(afHigh(nRec), afLow(nRec), afClose(nRec), _
                                        afClose, nRec, _
                                        nLastPivot, fLastPrice, nLastRec, _
                                        anPivot, afPivots, _
                                        anPivotRec, afPivotPrice, _
                                        fSens, _
                                        bConfirm, _
                                        afWV)
            If bConfirm Then
                ' On a confirmed pivot, the chart gets a line between the two index-0 points, but
                ' only in plot mode.
                If bPlot Then Call oPlot.PlotPriceLine(anPivotRec(0), afPivotPrice(0), anPivot(0), afPivots(0), _
                                                   arrLineColor(0), arrLineStyle(0), arrLineWidth(0))
                
                ' Long setup: index 0 must sit above index 1, and with Anchor on, index 1 must
                ' also be below index 2. anPivot(1) must fall inside the lookback; for example,
                ' nRec 250 with Lookback 100 needs 151 or more. The index-0 price gap must exceed
                ' Minimum Hump times volatility; for example, 1 × 2.5 needs more than 2.5. That
                ' pivot must also share the current bar's calendar date.
                If nLastPivot = 1 AndAlso _
                    afPivots(0) > afPivots(1) AndAlso _
                    (Not bAnchor OrElse afPivots(1) < afPivots(2)) AndAlso _
                    anPivot(1) > nRec - nLookback AndAlso _
                    afPivotPrice(0) - afPivots(0) > fHump * afWV(nRec) AndAlso _
                    oDP.ArrDate()(anPivot(1)).Date = oDP.ArrDate()(nRec).Date Then
                   
                    afLongIndicator(nRec) = 1 '----------------------------------------------------------------------BUY
                    bConfirm = False
                ElseIf nLastPivot = -1 AndAlso _
                    afPivotPrice(0) < afPivotPrice(1) AndAlso _
                    (Not bAnchor OrElse afPivotPrice(1) > afPivotPrice(2)) AndAlso _
                    anPivotRec(1) > nRec - nLookback AndAlso _
                    afPivotPrice(0) - afPivots(0) > fHump * afWV(nRec) AndAlso _
                    oDP.ArrDate()(anPivotRec(1)).Date = oDP.ArrDate()(nRec).Date Then
                    ' The short setup mirrors the long one on anPivotRec and afPivotPrice: index 0
                    ' below index 1, index 1 above index 2 when Anchor is on, index 1 inside the
                    ' lookback and on today's date. It uses the same hump test.
                    afLongIndicator(nRec) = -1 '---------------------------------------------------------------------Sell
                    bConfirm = False
                Else
                    afLongIndicator(nRec) = 0
                End If
            End If
        Next nRec
        Return True
    End Function
End Class
