Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
Imports EldeLin

''*************************************************************************************************
''* CCIFP System 
''*
''* DESCRIPTION
''* The average of three CCI series (8, 13 and 21 periods) is calculated.
''* A Buy Signal is generated when the average turns up below the low level.
''* A Sell Signal is generated when the average turns down above the high level.
''* 
''* This is a reversal system dependent on the main trend.
''*************************************************************************************************

Public Class CSystemCCIFP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..0).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("CCI Fibonacci Peak", "CCIFP", "Peaks of the average of Fibonacci-period CCIs beyond a level")
        InitializeDisplaySettings(1, New String() {"Average CCI"})
        InitializeParameters(1, New String() {"Level"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat}, _
            New Single() {100})
    End Sub

    ''*************************************************************************************************
    ''* Advisor
    ''*
    ''* Purpose: Returns the advisor description and name.
    ''* Returns: Advisor string.
    ''*************************************************************************************************
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeStackInfo As String = String.Empty

            Try
                AdvisorText = "a Commodity Channel Index Fibonacci Peak"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
            End Try
        End Get
    End Property
    ''*************************************************************************************************
    ''* WarmupPeriod
    ''*
    ''* Purpose: Returns the system warmup period for the specified set of parameters
    ''* Parameters: maxParm() - Max/Min numeric values for parameters
    ''* Returns: Warmup period
    ''*
    ''* In: 
    ''* afMaxParm     Array of maximum parameter values
    ''*************************************************************************************************
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeStackInfo As String = String.Empty

        Try
            ' Fixed because the CCI periods are constants, and afMaxParm is not read. It covers
            ' the 2*21 - 1 = 41 records RunSignals skips before the first signal bar.
            WarmupPeriod = 46
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Function

    ''*************************************************************************************************
    ''* Signals
    ''*
    ''* Purpose: Creates trading signals
    ''* Parameters: lStartRec - First record to analyse
    ''*             lEndRec - Last record to analyse
    ''*             oDP - Dataprovider object
    ''*             oSignals - Signals object
    ''*             oIndicators - Indicator library object
    ''* Returns: none
    ''*************************************************************************************************
    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer,
                                       ByVal lEndRec As Integer,
                                       ByVal oDP As CNSDPBase,
                                       ByVal oSignals As CSignalsBase,
                                       ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Sub

    ''*************************************************************************************************
    ''* Create plot
    ''*
    ''* Purpose: Runs signals and creates plot
    ''* Parameters: oDP - Dataprovider object
    ''*             oSignals - Signals object
    ''*             oIndicators - Indicator library object
    ''*             oPlot - Plot object
    ''* Returns: None
    ''*************************************************************************************************
    Public Overrides Sub CreatePlot(oDP As CNSDPBase,
                                    oSignals As CSignalsBase,
                                    oIndicators As CIndicatorLibBase,
                                    oPlot As CSystemPlotBase)
        Dim sNativeStackInfo As String = String.Empty

        Try
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStackInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStackInfo, False)
        End Try
    End Sub

    ''*************************************************************************************************
    ''* Create Signals Common
    ''*
    ''* Purpose: Generates signals
    ''* Parameters: lStartRec - First record to analyse
    ''*             lEndRec - Last record to analyse
    ''*             oDP - Dataprovider object
    ''*             oSignals - Signals object
    ''*             oIndicators - Indicator library object
    ''*             oPlot - Plot object
    ''*             bPlot - Enable plotting
    ''* Returns: None
    ''*
    ''* Out: 
    ''* oSignals         Signals object
    ''*************************************************************************************************
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, oDP As CNSDPBase,
                           oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase,
                           ByVal bPlot As Boolean)
        Const nPERIOD As Integer = 13
        Const nPERIODMA As Integer = 8
        Const nPERIODMD As Integer = 21

        Dim aLines(4) As Single
        Dim aLinesText(4) As String
        Dim fPCDZero As Single
        Dim fLevel1 As Single
        Dim fLevel2 As Single

        Dim afCCI8() As Single
        Dim afCCI13() As Single
        Dim afCCI21() As Single
        Dim afAvg() As Single
        Dim nMinLag As Integer
        Dim lLen As Integer

        ' One parameter gives symmetric levels: 100 gives -100 on the buy side and +100 on the
        ' sell side.
        fPCDZero = mafParamValue(0)
        fLevel1 = fPCDZero * -1
        fLevel2 = mafParamValue(0)

        'Set up length
        lLen = lEndRec - lStartRec + 1

        ' Check that we have enough data for at least one calculation
        If lLen <= 0 Or ((lStartRec + (nPERIODMD * 2) - 1) > lEndRec) Then Exit Sub

        ' The guard above needs at least 42 records (lStartRec 0 needs lEndRec >= 41). All three
        ' CCIs cover the same range, and any failed call skips signals and plot.
        If oIndicators.indCCI(lStartRec, lLen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nPERIODMA, afCCI8) Then
            If oIndicators.indCCI(lStartRec, lEndRec - lStartRec + 1, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nPERIOD,
                afCCI13) Then
                If oIndicators.indCCI(lStartRec, lLen, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, nPERIODMD, afCCI21) Then

                    ' Signals start 41 records after lStartRec. afAvg is allocated inside the call
                    ' and is 0 before that record, so plotting depends on this call running first.
                    GenerateSignalsCCIFP(lStartRec + (nPERIODMD * 2) - 1, lEndRec, fLevel1, fLevel2, afCCI8, afCCI13, afCCI21, afAvg, oSignals)
                    If bPlot = True Then
                        nMinLag = GetStartIndex(afAvg)

                        aLines(0) = fLevel1
                        aLinesText(0) = fLevel1.ToString
                        aLines(1) = 0
                        aLinesText(1) = "0"
                        aLines(2) = fLevel2
                        aLinesText(2) = fLevel2.ToString
                        ' The arguments are a start record and a count. The minimum skips the
                        ' nMinLag leading records; the maximum starts at the first averaged record.
                        aLines(3) = oIndicators.indMin(lStartRec + nMinLag, lLen - nMinLag, afAvg)
                        aLinesText(3) = ""
                        aLines(4) = oIndicators.indMax(lStartRec + (nPERIODMD * 2) - 1, lLen - (nPERIODMD * 2) + 1, afAvg)
                        aLinesText(4) = ""

                        oPlot.PlotFullScaleCustom(5, aLines, aLinesText, afAvg, afAvg, True, oPlot.Palette(enuPCDPalette.enuPalScale))
                        oPlot.PlotFullIndicator(lStartRec + nMinLag, lEndRec, afAvg, manLineColor(0), manLineStyle(0), manLineWidth(0), afAvg, afAvg)
                        ' oSignals must be a CSignalsExBase or CType throws.
                        oPlot.PlotFullSignals(CType(oSignals, CSignalsExBase), afAvg, afAvg)

                    End If 'plot

                End If
            End If
        End If 'cci
    End Sub

    ''*************************************************************************************************
    ''* Generate Signals CCIFP
    ''*
    ''* Purpose: Generates signals
    ''* Parameters: lStartRec - First record to analyse
    ''*             lEndRec - Last record to analyse
    ''*             fLevel1 - Low level
    ''*             fLevel2 - High level
    ''*             afDest1 To afDest3 - CCI vectors
    ''*             afAvg - Average of the CCI vectors
    ''*             oSignals - Signals object
    ''* Returns: None
    ''*
    ''* Out: 
    ''* afAvg            Average of the CCI vectors
    ''* oSignals         Signals object
    ''*************************************************************************************************
    Private Shared Sub GenerateSignalsCCIFP(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal fLevel1 As Single,
                           ByVal fLevel2 As Single, ByRef afDest1() As Single, ByRef afDest2() As Single,
                           ByRef afDest3() As Single, ByRef afAvg() As Single, ByVal oSignals As CSignalsBase)

        Dim fYest As Single
        Dim lTrend As Integer
        Dim lIdx As Integer
        Dim bState As Boolean
        Dim bStateOld As Boolean
        Dim bPlot As Boolean
        Dim bSignal As Boolean
        Dim bFirstSignal As Boolean

        ' bState arms a buy and bStateOld arms a sell. Neither is armed at first, so no signal
        ' comes before the average first crosses a level outward.
        bFirstSignal = True
        bState = False
        bStateOld = False
        lTrend = 0

        'Calculate average of three elements
        ReDim afAvg(lEndRec)
        ' afAvg is indexed by record up to lEndRec. Entries below lStartRec stay 0.
        For lIdx = lStartRec To lEndRec
            afAvg(lIdx) = CSng((afDest1(lIdx) + afDest2(lIdx) + afDest3(lIdx)) / 3)
        Next lIdx

        lIdx = lStartRec
        ' The first bar only seeds yesterday's value, so signals can start at lStartRec + 1.
        fYest = afAvg(lIdx)

        For lIdx = lStartRec + 1 To lEndRec

            ' A buy needs the buy side armed, yesterday below the low level and the average
            ' turning up. With a level of -100, yesterday -120 and today -110 gives a buy. A buy
            ' disarms itself and arms the sell side.
            If Not (bPlot) AndAlso bState = True AndAlso (fYest < fLevel1 AndAlso afAvg(lIdx) > fYest) Then
                bSignal = True
                oSignals.AddSignalToPlot(nSignal:=enuSignals.enuSignalsLong, nRec:=lIdx, fPlotAtValue:=afAvg(lIdx),
                                         nZone:=enuPCDChartZone.enuChartZoneSystemPlot)
                lTrend = 1 'Buy
                bState = False
                bStateOld = True

            ElseIf Not (bPlot) AndAlso bStateOld = True AndAlso (fYest > fLevel2 AndAlso afAvg(lIdx) < fYest) Then
                ' A sell mirrors the buy above the high level, and it arms the buy side.
                bSignal = True
                oSignals.AddSignalToPlot(nSignal:=enuSignals.enuSignalsShort, nRec:=lIdx, fPlotAtValue:=afAvg(lIdx),
                                         nZone:=enuPCDChartZone.enuChartZoneSystemPlot)
                lTrend = 2 'Sell
                bState = True
                bStateOld = False

            ElseIf fYest > fLevel1 AndAlso afAvg(lIdx) < fLevel1 Then

                'If reversed before crossing 0 then we come back to the liquidate position, old trend
                If lTrend = 1 OrElse bFirstSignal = True Then
                    ' Crossing strictly below the low level re-arms the buy only right after a buy
                    ' or before the first arming. After a sell the buy is already armed.
                    lTrend = 0
                    bState = True
                    bFirstSignal = False
                End If

            ElseIf fYest < fLevel2 AndAlso afAvg(lIdx) > fLevel2 Then

                'If reversed before crossing 0 then we come back to the liquidate position, old trend
                If lTrend = 2 OrElse bFirstSignal = True Then
                    ' Mirror of the low-level case for the sell side.
                    lTrend = 0
                    bStateOld = True
                    bFirstSignal = False
                End If
            End If

            ' bPlot stays True for the bar after a signal and blocks both signal branches there,
            ' so two signals never fall on consecutive bars. The level-crossing branches still run
            ' on that bar.
            If bSignal Then
                bPlot = True
                bSignal = False
            ElseIf bPlot Then
                bPlot = False
            End If

            fYest = afAvg(lIdx)

        Next lIdx

    End Sub

End Class
