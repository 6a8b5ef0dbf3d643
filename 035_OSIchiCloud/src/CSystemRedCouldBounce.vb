'
'
'   Description:    Ichimoku Red Cloud Bounce system.
'
Imports System.Drawing
Imports EldeLin

Public Class CSystemRedCouldBounce: Inherits EldeLin.CSystemBase

    
    ''' <summary>
    ''' Same layout as CSystemCouldBounce: four plot slots and six parameters whose arrays line up
    ''' by index, handed to the base class by the Initialize calls. Only the name, the short code
    ''' and the description differ.
    ''' </summary>
    Public Sub New ()
        Dim sDescription As String  'System description
        Dim sP(3) As String         'Plot array
        Dim idColors(3) As Color
        Dim lpStyles(3) As EldeLin.enuLineStyle 
        Dim iWidths(3) As Short
        Dim sParams(5) As String
        Dim pTypes(5) As EldeLin.enuParamType
        Dim pMax(5) As Single, pMin(5) As Single, pDefault(5) As Single
        Dim pCategory(5) as Single
        Dim pUseOpt(5) As Boolean
        sDescription = "Ichimoku Red Cloud Bounce."
        'Indicator Labels
        sP(0) = "Leading Span A"
        sP(1) = "Leading Span B"
        sP(2) = "Upper Buffer"
        sP(3) = "Lower Buffer"
        idColors(0) = Color.LightGreen
        idColors(1) = Color.PaleVioletRed
        idColors(2) = Color.Green
        idColors(3) = Color.Red
        lpStyles(0) = enuLineStyle.enuLineStyleSolid
        lpStyles(1) = enuLineStyle.enuLineStyleSolid
        lpStyles(2) = enuLineStyle.enuLineStyleSolid
        lpStyles(3) = enuLineStyle.enuLineStyleSolid
        iWidths(0) = 1
        iWidths(1) = 1
        iWidths(2) = 1
        iWidths(3) = 1
            
        'Parameters
        sParams(0) = "Conversion Periods"
        sParams(1) = "Base Periods"
        sParams(2) = "Span B Periods"
        sParams(3) = "Lead Shift"
        sParams(4) = "Buffer Size"
        sParams(5) = "Bounce Periods"
        pTypes(0) = enuParamType.enuParamTypePeriod
        pTypes(1) = enuParamType.enuParamTypePeriod
        pTypes(2) = enuParamType.enuParamTypePeriod
        pTypes(3) = enuParamType.enuParamTypePeriod
        pTypes(4) = enuParamType.enuParamTypeFloat
        pTypes(5) = enuParamType.enuParamTypePeriod
        
        ' The defaults are 9, 26 and 52 periods for the cloud, a 26-bar lead shift, 1 ATR of
        ' buffer and a 5-bar bounce window.
        pDefault(0) = 9
        pDefault(1) = 26
        pDefault(2) = 52
        pDefault(3) = 26
        pDefault(4) = 1
        pDefault(5) = 5
        ' Base and Span B periods must be at least 2. Lead Shift and Buffer Size may be 0, and a
        ' Buffer Size of 0 makes both buffers equal to Leading Span B.
        pMin(0) = 1 
        pMin(1) = 2 
        pMin(2) = 2 
        pMin(3) = 0 
        pMin(4) = 0 
        pMin(5) = 1
        pMax(0) = 100
        pMax(1) = 100
        pMax(2) = 100
        pMax(3) = 100
        pMax(4) = 5
        pMax(5) = 100
        pCategory(0) = 1
        pCategory(1) = 1
        pCategory(2) = 1
        pCategory(3) = 1
        pCategory(4) = 1
        pCategory(5) = 1
        pUseOpt(0) = False
        pUseOpt(1) = False
        pUseOpt(2) = False
        pUseOpt(3) = False
        pUseOpt(4) = False
        pUseOpt(5) = False
        Initializesystem (EldeLin.enuSystemClass.enuSystemClassTrend)
        InitializeDescription ("ICM - Red Cloud Bounce", "IC-RB", sDescription)
        InitializeDisplaySettings (sP.Length, sP, idColors, lpStyles, iWidths)
        InitializeParameters (sParams.Length, sParams, pTypes, pDefault )
        initializeOptimization(pMin , pMax , pCategory , pUseOpt)
        
    End Sub
    
    ''' <summary>
    ''' Warmup is the longest of Bounce Periods and the four cloud settings. Buffer Size is an ATR
    ''' multiple and is left out. The defaults give 52.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer 
        WarmupPeriod = Math.Max (CInt(ParameterValue(5)), Math.Max( CInt(ParameterValue(0)),  Math.Max (CInt(ParameterValue(1)), Math.Max (CInt(ParameterValue(2)) , CInt(ParameterValue(3))))))
    End Function    

    ''' <summary>
    ''' Adds signals only. oPlot is Nothing, which RunSignals never dereferences while bPlot is
    ''' False.
    ''' </summary>
    Public Overrides Sub CreateSignals (ByVal lStartRec As Integer, ByVal lEndRec As Integer  _
                                        , ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        RunSignals (lStartRec , lEndRec , oDP , oSignals , oIndicators , Nothing , False)
        
    End Sub

    ''' <summary>
    ''' A whole-series pass with plotting. It adds signals too, since oSignals is passed through.
    ''' </summary>
    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase  _
                                , ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        RunSignals (0 , oDP.NumRec -1  , oDP , oSignals , oIndicators , oPlot , True)
    End Sub

    ''' <summary>
    ''' Builds the cloud and puts an ATR buffer around Leading Span B instead of Span A. It fires
    ''' longs in a red cloud when price clears the upper buffer, and shorts in a blue cloud when
    ''' price breaks the lower buffer.
    ''' </summary>
    Private Sub RunSignals (ByVal lStartRec As Integer, ByVal lEndRec As Integer  _
                                        , ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.IOTSignals _
                                        , ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot as EldeLin.IOTSystemPlot, byval bPlot as Boolean)
        Dim oIchi As CIchiCloud
        Dim afEntryFilterLong() As Single
        Dim afEntryFilterShort() As Single
        Dim abEntryFilterBull As Boolean
        Dim lLoop As Integer
        Dim fBufferSize As Single
        Dim fUpperBuffer() As Single
        Dim fLowerBuffer() As Single
        
        Dim fUpCloudTop() As Single 
        Dim fDnCloudTop() As Single 
        
        Dim fHighestTop() As Single
        Dim fLowestTop() As Single
        Dim afClose() As Single
        Dim afLow() As Single
        Dim afHigh() As Single
        
        oIchi = New CIchiCloud()
        ' An empty series reaches here as 0 to -1 from CreatePlot and exits on lEndRec < 0 before
        ' any array is sized.
        If (lStartRec > lEndRec ) OrElse (lEndRec < 0) Then Exit Sub
        'Set ichi settings from system
        CType(oIchi, EldeLin.CPlottableBase).ParameterValue(0) = CInt(ParameterValue(0))
        CType(oIchi, EldeLin.CPlottableBase).ParameterValue(1) = CInt(ParameterValue(1))
        CType(oIchi, EldeLin.CPlottableBase).ParameterValue(2) = CInt(ParameterValue(2))
        CType(oIchi, EldeLin.CPlottableBase).ParameterValue(3) = CInt(ParameterValue(3))
        'Set up the arrays we need.
        ReDim afEntryFilterLong(oDP.NumRec - 1)
        ReDim afEntryFilterShort(oDP.NumRec - 1)
        ReDim fUpCloudTop(oDP.NumRec - 1)
        ReDim fDnCloudTop(oDP.NumRec - 1)
        ReDim fHighestTop(oDP.NumRec - 1)
        ReDim fLowestTop (oDP.NumRec - 1)
        ReDim fUpperBuffer(oDP.NumRec - 1)
        ReDim fLowerBuffer(oDP.NumRec - 1)
        If Not oIchi.GetEntryFilterData (oDP, oIndicators, afEntryFilterLong, afEntryFilterShort, abEntryFilterBull) Then Return
        afClose = oDP.ArrClose
        afLow = oDP.ArrLow
        afHigh = oDP.ArrHigh
        ' Here the band centers on Span B. With Span B 110, ATR 1.5 and Buffer Size 2, the band
        ' runs from 107 to 113. fUpCloudTop is positive when the low sits above 113, and
        ' fDnCloudTop is positive when the high sits below 107.
        For lLoop = 0 To lEndRec
            fBufferSize = oDP.ATR(lLoop) * ParameterValue(4)
            fUpperBuffer(lLoop) = afEntryFilterShort(lLoop) + fBufferSize
            fLowerBuffer(lLoop) = afEntryFilterShort(lLoop) - fBufferSize
            fUpCloudTop(lLoop)=  afLow(lLoop) - fUpperBuffer(lLoop)
            fDnCloudTop(lLoop)=  fLowerBuffer(lLoop) - afHigh(lLoop)
             
        Next lLoop
        ' Draws both spans and both buffers for the requested range, in display slots 0 to 3.
        If bPlot Then 
            oPlot.plotPriceIndicator (lStartRec , lEndRec , afEntryFilterLong , manLineColor(0) , manLineStyle(0) , manLineWidth(0))
            oPlot.plotPriceIndicator (lStartRec , lEndRec , afEntryFilterShort , manLineColor(1) , manLineStyle(1) , manLineWidth(1))
            oPlot.plotPriceIndicator (lStartRec , lEndRec , fUpperBuffer , manLineColor(2) , manLineStyle(2) , manLineWidth(2))
            oPlot.plotPriceIndicator (lStartRec , lEndRec , fLowerBuffer , manLineColor(3) , manLineStyle(3) , manLineWidth(3))
        End If
        
        ' Bounce Periods sets the window for both indicator calls, and only a positive result lets
        ' the close-through parts fire. A failure here leaves the lines drawn and adds no signals.
        If Not oIndicators.indHighestHigh(0, oDP.NumRec, fUpCloudTop, ParameterValue(5), fHighestTop) Then Exit Sub
        If Not oIndicators.indLowestLow(0, oDP.NumRec, fDnCloudTop, ParameterValue(5), fLowestTop) Then Exit Sub
        
        ' Begins no earlier than bar 1 since each test looks at bar lLoop - 1. The previous-bar
        ' thresholds use this bar's ATR, not that bar's.
        For lLoop = Math.Max(1, lStartRec) To lEndRec 
            fBufferSize = oDP.ATR(lLoop) * ParameterValue(4)
            ' Red cloud, with span A below span B. Example with Span B at 110 on both bars and a
            ' buffer of 3, so the upper buffer is 113: prev close 112 then close 114 fires when
            ' fHighestTop > 0. Prev low 114, low 112 and close 113.5 fires on its own. The long is
            ' drawn at the Span B value, and bars with equal spans are skipped.
            If afEntryFilterLong(lLoop) < afEntryFilterShort(lLoop) Then
                ' AndAlso and And bind tighter than OrElse, so fHighestTop, built from fUpCloudTop,
                ' gates only the close-based branch. The low-touch branch stands on its own.
                If (fHighestTop(lLoop) > 0) AndAlso (afClose(lLoop-1) <= afEntryFilterShort(lLoop-1) + fBufferSize) _
                                And (afClose(lLoop) > fUpperBuffer(lLoop)) _
                            OrElse (afLow(lLoop-1) > afEntryFilterShort(lLoop-1) + fBufferSize _
                                And afLow(lLoop) <= fUpperBuffer(lLoop) _
                                And afClose(lLoop) > fUpperBuffer(lLoop)) Then
                            'red cloud bounces off top of buffer
                    oSignals.AddSignalToPlot (EldeLin.enuSignals.enuSignalsLong , lLoop ,afEntryFilterShort(lLoop) ,enuPCDChartZone.enuChartZonePricePlot) 
                End If               
            ElseIf afEntryFilterLong(lLoop) > afEntryFilterShort(lLoop) Then
                'blue cloud bounces off bottom of buffer
                If (fLowestTop(lLoop) > 0) AndAlso (afClose(lLoop-1) >= afEntryFilterLong(lLoop-1) - fBufferSize) _
                                And (afClose(lLoop) < fLowerBuffer(lLoop)) _
                                OrElse ((afHigh(lLoop-1) < afEntryFilterLong(lLoop-1) - fBufferSize) _
                                And (afHigh(lLoop) >= fLowerBuffer(lLoop)) _
                                And (afClose(lLoop) < fLowerBuffer(lLoop))) Then

                    ' Shorts in a blue cloud are drawn at the Span A value. As with the long test,
                    ' fLowestTop gates only the close-through part.
                    oSignals.AddSignalToPlot (EldeLin.enuSignals.enuSignalsShort  , lLoop , afEntryFilterLong(lLoop) , enuPCDChartZone.enuChartZonePricePlot)
                End If             
            End if
        Next
       
       
        
    End Sub

End Class
