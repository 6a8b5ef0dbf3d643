' Adds long and short signals when stochastic %K crosses its %D line inside the lower or upper
' zone, and in the plot path draws both lines with the two levels. CreateSignals and CreatePlot
' both go through RunSignals, which reads the five parameters, checks the periods and data length,
' and gets the %K and %D arrays from oIndicators.indStochastic. GenerateSignalsSTOM walks those
' arrays and asks CalcCrossLevel where each crossing took place. It returns the first usable %K
' index so the plotted lines can start there.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.cIndicators

Public Class CSystemSTOM
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..4).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Stochastic %D Crossover", "STOM", "%K crossing %D below the lower or above the upper level")
        InitializeDisplaySettings(2, New String() {"%K", "%D"})
        InitializeParameters(5, New String() {"%K Periods", "%D Periods", "Slowing Periods", "Lower Level", "Upper Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 3, 3, 20, 80})
    End Sub

#Region "Standard Methods"
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                AdvisorText = "a Stochastic %D Moving Average Crossover"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Sum of the largest K, D and slowing periods the host may try, e.g. 14 + 3 + 3 = 20
            ' with the defaults; RunSignals requires the same sum as its minimum record count.
            WarmupPeriod = CInt(afMaxParm(0)) + CInt(afMaxParm(1)) + CInt(afMaxParm(2))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        Dim sNativeInfo As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Covers the whole series and draws it; signals are added to oSignals again in this
            ' path.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Private Methods"
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim nNrData As Integer
        Dim nKPeriods As Integer
        Dim nDPeriods As Integer
        Dim nSlowDPeriods As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim afDataK() As Single
        Dim afDataD() As Single
        Dim lCount As Integer
        Dim afLevels(3) As Single
        Dim asLevelDescriptions(3) As String
        Dim myfSignal() As Single
        Dim myfWeakSignal() As Single
        Dim i As Integer

        If lEndRec >= lStartRec Then
            ' Dimension lStartRec to lEndRec of ArrHigh() / ArrLow() / ArrClose() are set with valid values
            nNrData = lEndRec - lStartRec + 1
            ' The implicit Single to Integer conversion rounds to nearest with halves to even, so
            ' 2.5 gives 2 and 3.5 gives 4.
            nKPeriods = mafParamValue(0)
            nDPeriods = mafParamValue(1)
            nSlowDPeriods = mafParamValue(2)
            fLevel1 = mafParamValue(3)
            fLevel2 = mafParamValue(4)

            If nNrData > 0 Then
                ' Any failed guard ends the run silently: a period below 1, fewer records than K +
                ' slowing + D (20 with the defaults), K periods below D periods, or indStochastic
                ' returning False.
                If nKPeriods >= 1 And nDPeriods >= 1 And nSlowDPeriods >= 1 Then
                    If nNrData >= nKPeriods + nSlowDPeriods + nDPeriods Then
                        If nKPeriods >= nDPeriods Then
                            ' afDataK and afDataD come back ByRef and are read below with record
                            ' numbers from lStartRec to lEndRec.
                            If oIndicators.indStochastic(lStartRec, nNrData, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), nKPeriods, nDPeriods, nSlowDPeriods, afDataK, afDataD) Then
                                ' lCount is the record number of the first %K value that is not
                                ' Single.MinValue, or 0 if there is none.
                                lCount = GenerateSignalsSTOM(fLevel1, fLevel2, nKPeriods, afDataK, afDataD, oSignals, lStartRec, lEndRec)

                                If bPlot Then
                                    ' myfSignal stays all zeros and myfWeakSignal holds 100 over
                                    ' the range; the same pair goes to the scale, both lines and
                                    ' the signals.
                                    ReDim myfSignal(lEndRec)
                                    ReDim myfWeakSignal(lEndRec)
                                    For i = lStartRec To lEndRec
                                        myfWeakSignal(i) = 100.0
                                    Next i

                                    ' Only two of the four slots are filled, matching the count 2
                                    ' passed to PlotFullScaleCustom; labels are rounded to whole
                                    ' numbers, so 20.6 shows as 21.
                                    afLevels(0) = fLevel1
                                    asLevelDescriptions(0) = Format(fLevel1, "0")
                                    afLevels(1) = fLevel2
                                    asLevelDescriptions(1) = Format(fLevel2, "0")

                                    oPlot.PlotFullScaleCustom( _
                                                           2, _
                                                           afLevels, _
                                                           asLevelDescriptions, _
                                                           myfSignal, _
                                                           myfWeakSignal, True, _
                                                           oPlot.Palette(EldeLin.enuPCDPalette.enuPalScale))
                                    ' CreatePlot passes lStartRec 0, so each line starts at the
                                    ' first usable %K record.
                                    oPlot.PlotFullIndicator( _
                                                lStartRec + lCount, _
                                                lEndRec, _
                                                afDataK, _
                                                manLineColor(0), _
                                                manLineStyle(0), _
                                                manLineWidth(0), _
                                                myfSignal, _
                                                myfWeakSignal)
                                    oPlot.PlotFullIndicator( _
                                                lStartRec + lCount, _
                                                lEndRec, _
                                                afDataD, _
                                                manLineColor(1), _
                                                manLineStyle(1), _
                                                manLineWidth(1), _
                                                myfSignal, _
                                                myfWeakSignal)
                                    oPlot.PlotFullSignals(oSignals, myfSignal, myfWeakSignal)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ' PURPOSE: Generates the trading signals
    Private Shared Function GenerateSignalsSTOM(ByVal fLevel1 As Single, _
                            ByVal flevel2 As Single, _
                            ByVal lKPeriods As Integer, _
                            ByRef afDataK() As Single, _
                            ByRef afDataD() As Single, _
                            ByVal oSignals As EldeLin.CSignalsBase, _
                            ByVal lStartRec As Integer, _
                            ByVal lEndRec As Integer) As Integer
        Dim i As Integer
        Dim lDayOne As Integer
        Dim fCrossLevel As Single

        ' Scans from lStartRec + lKPeriods - 1 (record 13 for K 14 from record 0) for the first %K
        ' that is not Single.MinValue, the value this code treats as empty.
        lDayOne = 0
        For i = lStartRec + lKPeriods - 1 To lEndRec
            If afDataK(i) <> Single.MinValue Then
                lDayOne = i
                Exit For
            End If
        Next i
        ' A loop that ran to its end leaves i at lEndRec + 1, meaning no usable %K, so 0 is
        ' returned and no signal is added.
        If i > lEndRec Then
            GenerateSignalsSTOM = lDayOne
            Exit Function
        End If
        ' The first test pairs the first usable record, as i - 1, with the record after it, as i.
        i = i + 1
        While i <= lEndRec
            ' Long: %K was under the lower level, moves from below %D to at or above it, and the
            ' interpolated crossing also lies under that level. E.g. %K 15 to 25 against %D 20 to
            ' 22 crosses at 21.25, so with level 20 no signal is added.
            If afDataK(i - 1) < fLevel1 And afDataK(i) >= afDataD(i) And afDataK(i - 1) < afDataD(i - 1) Then
                fCrossLevel = CalcCrossLevel(afDataK, afDataD, i)
                If fCrossLevel < fLevel1 Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, afDataK(i), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            ElseIf afDataK(i - 1) > flevel2 And afDataK(i) <= afDataD(i) And afDataK(i - 1) > afDataD(i - 1) Then
                ' Short mirrors the long test against the upper level; both kinds are placed on
                ' the system plot at the %K value of the crossing bar.
                fCrossLevel = CalcCrossLevel(afDataK, afDataD, i)
                If fCrossLevel > flevel2 Then
                    oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, afDataK(i), EldeLin.enuPCDChartZone.enuChartZoneSystemPlot)
                End If
            End If
            i = i + 1
        End While
        ' Returns the first usable index, not a count of signals.
        GenerateSignalsSTOM = lDayOne
    End Function

    ' INPUT:        
    '               ByRef afY1() As Single: Array Y1 (as ratios!!!)
    '               ByRef afY2() As Single: Array Y2 (as ratios!!!)
    '               ByVal lX As Integer: Index of the cross point
    ' RETURN VALUE: Intersection level 
    ' PURPOSE: Returns the intersection level of the segment before the cross point
    ' NOTES:        We are comparing global oscillator levels, like for the stochastics
    ' CAUTION:    Indexes lValue - 1 and lvalue must be valid array indexes of af*() 
    Private Shared Function CalcCrossLevel(ByRef afY1() As Single, ByRef afY2() As Single, ByVal lX As Integer) As Single
        Dim fM1 As Single
        Dim fM2 As Single
        Dim fQ1 As Single
        Dim fQ2 As Single
        Dim fXPoint As Single
        Dim fLevel As Double

        fXPoint = 0
        ' Each series is written as a line y = fM * x + fQ through its value at lX, and the level
        ' is where the two lines meet. For %K 15 to 25 and %D 20 to 22 at lX 10: fM1 -10, fM2 -2,
        ' fQ1 125, fQ2 42, fXPoint 10.375, level 21.25, which is also the height where the two
        ' segments cross.
        If lX > 0 Then
            fM1 = afY1(lX - 1) - afY1(lX)
            fM2 = afY2(lX - 1) - afY2(lX)
            fQ1 = afY1(lX) - (fM1 * lX)
            fQ2 = afY2(lX) - (fM2 * lX)

            ' Equal slopes leave fLevel at its default 0, as does lX 0; a long test against level
            ' 20 then passes and a short test against 80 fails.
            If fM1 <> fM2 Then
                fXPoint = (fQ2 - fQ1) / (fM1 - fM2)
                fLevel = (fM1 * fXPoint) + fQ1
            End If
        End If

        CalcCrossLevel = CSng(fLevel)
    End Function
#End Region

End Class
