' Generates long and short signals from an adaptive ADX with +DI and -DI, and can chart the three
' lines together with those signals. CreateSignals and CreatePlot both go through RunSignals,
' which gets the indicator arrays from CAdaptiveIndicatorLib and passes them to
' GenerateSignalsADX; CreatePlot covers every record and also draws. A signal fires when ADX falls
' from above the ADX Level to at or below it, and the side is chosen by which DI line is higher.
Imports System.Drawing
Imports EldeLin

Public Class CSystemAdaptADX
    Inherits EldeLin.CSystemBase
    
    ''' <summary>
    ''' Only ADX Level can be optimized, from 20 to 35 in steps of 5; both period bounds stay fixed.
    ''' </summary>
    Public Sub New()


        ' Description of the Adaptive ADX+DI/-DI Crossover system parameters:
        '         0 - Minimum Periods for ADX (Default = 6, Cannot Optimize)
        '         1 - Maximum Periods for ADX (Default = 50, Cannot Optimize)
        '         2 - ADX Setpoint (Default = 25, Can Optimize)
        Dim acolLineColors() As Color = {Color.DarkGray, Color.DarkRed, Color.Purple}
        Dim aeLineStyles() As enuLineStyle = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, _
                                                enuLineStyle.enuLineStyleSolid}
        Dim aeParamTypes() As enuParamType = {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}
        Dim asParamNames() As String = {"Min Periods", "Max Periods", "ADX Level"}
        Dim afParamDefaultValue() As Single = {6, 50, 25}
        Dim afOptParamMinValue() As Single = {5, 10, 20}
        Dim afOptParamMaxValue() As Single = {21, 100, 35}
        Dim afOptParamStepValue() As Single = {4, 8, 5}
        Dim abCanOptimize() As Boolean = {False, False, True}
        Dim afParamStepValue() As Single = {1, 2, 10}
        Dim afParamWidth() As Single = {100, 100, 50}

        Dim sDescription As String = EldeLin.modLocalize.TL("ADX stands for Average Directional Movement.  The Adaptive ADX Breakout System attempts to determine trend by looking for the Adaptive ADX indicator to move above a specific level, typically +30.  When ADX crosses the given level, the system generates a signal according to the rules for the +DI/=DI Crossover system.")


        MyBase.InitializeSystem(enuSystemClass.enuSystemClassTrend)
        MyBase.InitializeDescription("Adaptive Average Directional Movement", "AADX-B", sDescription)
        MyBase.InitializeDisplaySettings(3, Nothing, acolLineColors, aeLineStyles)
        MyBase.InitializeParameters(asParamNames.Length, asParamNames, aeParamTypes, afParamDefaultValue)
        MyBase.InitializeParameterDisplaySettings(afParamStepValue, afParamWidth)
        MyBase.InitializeOptimization(afOptParamMinValue, afOptParamMaxValue, afOptParamStepValue, abCanOptimize)

    End Sub

    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Return "an Adaptive Average Directional Movement Breakout"
        End Get
    End Property

    ''' <summary>
    ''' Asks for three times the largest Max Periods being tested. Example: 50 gives 150 records.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Return CInt(afMaxParm(1)) * 3
    End Function

    ''' <summary>
    ''' The checks run in this order and return on the first failure, so only one error is reported.
    ''' A minimum equal to the maximum is rejected.
    ''' </summary>
    Public Overrides Function ValidParameters(ByRef sErrorDescription As String) As Boolean

        If CInt(mafParamValue(0)) < 1 Then
            sErrorDescription = "Min Periods cannot be less than one (1)."
            Return False
        End If

        If CInt(mafParamValue(1)) < 2 Then
            sErrorDescription = "Max Periods cannot be less than two (2)."
            Return False
        End If

        If CInt(mafParamValue(0)) >= CInt(mafParamValue(1)) Then
            sErrorDescription = "Max Periods must be greater than Min Periods."
            Return False
        End If

        Return True
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)

        RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, _
                ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)

        RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    End Sub

    ''' <summary>
    ''' Shared by signal generation and plotting; oPlot is used only when bPlot is True, so
    ''' CreateSignals can pass Nothing.
    ''' </summary>
    Private Sub RunSignals(ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, _
        ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, _
        ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)

        ' create the price indicator
        Dim afADX() As Single
        Dim afDX() As Single
        Dim afPlusDIP() As Single
        Dim afMinusDIP() As Single
        Dim afMaxIndicator() As Single
        Dim afMinIndicator() As Single
        Dim afParam(3) As Single
        Dim asLable(3) As String
        Dim nStartPeriod As Integer
        Dim nRec As Integer
        Dim fADXLevel As Single


        ' parameter data
        Dim nMinPeriod As Integer = CInt(mafParamValue(0))
        Dim nMaxPeriod As Integer = CInt(mafParamValue(1))
        fADXLevel = mafParamValue(2)

        nRec = nEndRec - nStartRec + 1
        ' An empty range, out-of-range periods or a negative start returns before any indicator is
        ' computed, so no signals are added.
        If nRec <= 0 Or nMinPeriod < 1 Or nMaxPeriod < 2 Or nStartRec < 0 Then Exit Sub

        Dim oAIL As New CAdaptiveIndicatorLib
        ' When the library call returns False, no signals are added and nothing is drawn.
        If Not oAIL.indAdaptADX(nStartRec, nRec, nMinPeriod, nMaxPeriod, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
                                  afADX, afDX, afPlusDIP, afMinusDIP) Then Return
        oAIL = Nothing

        ' see if signals are traded by the system
        GenerateSignalsADX(fADXLevel, nMaxPeriod, nStartRec, nEndRec, afADX, afPlusDIP, afMinusDIP, oSignals)

        If bPlot Then

            ' The upper bound for each record is the largest of ADX, +DI and -DI, built in two
            ' pairwise passes.
            afMaxIndicator = oIndicators.indMaxArray(nStartRec, nRec, afADX, afPlusDIP)
            afMaxIndicator = oIndicators.indMaxArray(nStartRec, nRec, afMaxIndicator, afMinusDIP)

            ' scale +di/-dI
            nStartPeriod = Math.Max(GetStartIndex(afADX), GetStartIndex(afPlusDIP))
            ' The lower bound starts at the latest of the start indices GetStartIndex returns for
            ' the arrays involved, so records before a line has data are left out of the minimum.
            afMinIndicator = oIndicators.indMinArray(nStartRec + nStartPeriod, nRec - nStartPeriod, _
                                                     afADX, afPlusDIP)
            nStartPeriod = Math.Max(nStartPeriod, GetStartIndex(afMinusDIP))
            afMinIndicator = oIndicators.indMinArray(nStartRec + nStartPeriod, nRec - nStartPeriod, _
                                            afMinIndicator, afMinusDIP)
            ' One custom grid line at the ADX Level, labeled with its value; only the first slot
            ' of the four-element arrays is filled, matching the count of 1 passed.
            afParam(0) = fADXLevel
            asLable(0) = CStr(fADXLevel)
            oPlot.PlotFullScaleCustom(1, afParam, asLable, afMinIndicator, afMaxIndicator, True, _
                                      oPlot.Palette(enuPCDPalette.enuPalScale))

            ' plot adx
            nStartPeriod = GetStartIndex(afADX)
            ' Each line starts at its own start index but shares the same bounds, so all three use
            ' one vertical scale.
            oPlot.PlotFullIndicator(nStartRec + nStartPeriod, nEndRec, afADX, manLineColor(0), _
                    manLineStyle(0), manLineWidth(0), afMinIndicator, afMaxIndicator)
            ' plot +DI
            nStartPeriod = GetStartIndex(afPlusDIP)
            oPlot.PlotFullIndicator(nStartRec + nStartPeriod, nEndRec, afPlusDIP, manLineColor(1), _
                    manLineStyle(1), manLineWidth(1), afMinIndicator, afMaxIndicator)
            ' plot -DI
            nStartPeriod = GetStartIndex(afMinusDIP)
            oPlot.PlotFullIndicator(nStartRec + nStartPeriod, nEndRec, afMinusDIP, manLineColor(2), _
                    manLineStyle(2), manLineWidth(2), afMinIndicator, afMaxIndicator)

            oPlot.PlotFullSignals(CType(oSignals, EldeLin.CSignalsExBase), afMinIndicator, afMaxIndicator)
        End If


    End Sub

    ''' <summary>
    ''' Max Periods arrives as nPeriods and is the lookback before the first test, so the earliest
    ''' possible signal is at nStartRec + nPeriods. Each record is compared with the ADX value just
    ''' before it.
    ''' </summary>
    Private Shared Sub GenerateSignalsADX(ByVal fLevel As Single, _
                            ByVal nPeriods As Integer, _
                            ByVal nStartRec As Integer, _
                            ByVal nEndRec As Integer, _
                            ByRef afADX() As Single, _
                            ByRef afPlusDIP() As Single, _
                            ByRef afMinusDIP() As Single, _
                           ByVal oSignals As EldeLin.CSignalsBase)
        Dim i As Integer

        ' -------------------------------------------- ''
        ' Exit if ADX crosses the given level        ''
        ' -------------------------------------------- ''
        For i = nStartRec + nPeriods To nEndRec
            ' Only a fall triggers: the previous ADX is above the level and the current one is at
            ' or below it. Example with level 25: 26.1 then 24.8 signals; 24.8 then 26.1 does not.
            If afADX(i - 1) > fLevel AndAlso afADX(i) <= fLevel Then
                ' +DI above -DI gives long; equal or lower gives short.
                If afPlusDIP(i) > afMinusDIP(i) Then
                    ' The marker is drawn 3 units above the level in the system plot zone, not at
                    ' a price.
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, fLevel + 3, EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                Else
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, fLevel + 3, EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            End If
        Next

    End Sub

End Class
