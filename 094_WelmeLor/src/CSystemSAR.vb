' Computes a Parabolic SAR over a range of bars and turns its trend reversals into long and short
' signals on the price chart. CreateSignals and CreatePlot both go through RunSignals, which reads
' the Step and Maximum parameters and hands the high and low arrays to CalcStopAndReverse. Only
' CreatePlot passes a plot object, so only that path draws the SAR line: one segment per finished
' trend, plus the open trend at the end. The SAR array is allocated inside CalcStopAndReverse on
' each call, so nothing carries over between calls.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.cIndicators

Public Class CSystemSAR
    Inherits EldeLin.CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..1) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassTrend)
        InitializeDescription("Parabolic SAR", "SAR", "Parabolic stop and reverse")
        InitializeDisplaySettings(2, New String() {"SAR Short", "SAR Long"})
        InitializeParameters(2, New String() {"Step", "Maximum"}, _
            New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {0.02, 0.2})
    End Sub

#Region "Standard Methods"
    ''' <summary>
    ''' Returns 0 because CalcStopAndReverse seeds itself from the first bar of its range; afMaxParm
    ''' is not read.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim sNativeInfo As String = String.Empty
        Try
            ' Once provided, CreateSignals and CreatePlot will only be called starting from this record
            WarmupPeriod = 0
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The When filter runs before unwinding, while Marshal.GetExceptionPointers still
            ' describes the exception. Exceptions it accepts are logged with the managed stack and
            ' sNativeInfo, and any it rejects pass on to the caller.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase)
        ' This method is called twice, 
        '      before optimization with lStartRec = 0 and lEndRec = Number of records to optimize - 1
        '      after optimization with lStartRec = 0 and lEndRec = DataPoints.Count - 1 
        Dim sNativeInfo As String = String.Empty
        Try
            RunSignals(lStartRec, lEndRec, oDP, oSignals, Nothing, False)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oIndicators As EldeLin.CIndicatorLibBase, ByVal oPlot As EldeLin.CSystemPlotBase)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Covers the whole series and draws it; signals are added to oSignals again in this
            ' path. With NumRec 0 the range is 0 to -1, which RunSignals skips.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oPlot, True)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
#End Region

#Region "Private Methods"
    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CSignalsBase, ByVal oPlot As EldeLin.CSystemPlotBase, ByVal bPlot As Boolean)
        Dim fSARStep As Single
        Dim fSARMax As Single
        Dim afSAR() As Single

        If lEndRec >= 0 And lStartRec >= 0 And lStartRec <= lEndRec Then
            fSARStep = mafParamValue(0)
            fSARMax = mafParamValue(1)

            ' afSAR goes in unallocated and is ReDimmed by the callee, indexed by absolute record
            ' number.
            CalcStopAndReverse(lStartRec, lEndRec, oDP.ArrHigh, oDP.ArrLow, afSAR, fSARStep, fSARMax, oSignals, bPlot, oPlot, manLineColor, manLineStyle, manLineWidth)
        End If
    End Sub

    'Gets stop and reverse levels
    '    ByVal nStartRec As Integer: Start index of the range of interest in AraHigh-AraLow-ArrClose 
    '    ByVal nEndRec As Integer: End index of the range of interest in AraHigh-AraLow-ArrClose 
    '    ByVal afArrHigh() As Single: Array containing high
    '    ByVal afArrLow() As Single: Array containing low
    '    ByRef afSAR() As Single: Array containing SAR values
    '    ByVal fSARStep As Single: Step
    '    ByVal fSARMax As Single: Max value
    Private Shared Sub CalcStopAndReverse(ByVal nStartRec As Integer, _
                                          ByVal nEndRec As Integer, _
                                          ByVal afArrHigh() As Single, _
                                          ByVal afArrLow() As Single, _
                                          ByRef afSAR() As Single, _
                                          ByVal fSARStep As Single, _
                                          ByVal fSARMax As Single, _
                                          ByVal oSignals As EldeLin.CSignalsBase, _
                                          ByVal bPlot As Boolean, _
                                          ByVal oPlot As EldeLin.CSystemPlotBase, _
                                          ByVal anLineColor As Integer(), _
                                          ByVal anLineStyle As EldeLin.enuLineStyle(), _
                                          ByVal anLineWidth As Short())
        ' 1 while the SAR sits under price, -1 while it sits over price.
        Dim nHighLow As Integer
        ' Extreme point of the current trend that the SAR is pulled toward: the highest high when
        ' rising, the lowest low when falling.
        Dim fDynHP As Single
        ' Tracks the extreme during a trend and becomes the first SAR of the next one, so a
        ' falling trend starts at the previous highest high.
        Dim fMinMax As Single
        Dim fFact As Single
        ' 0 on a trend's seeding bar; a reversal sets -1 so that the increment at the loop end
        ' gives 0 on the next bar.
        Dim nCOunt As Integer
        Dim nInd As Integer
        Dim i As Integer
        ' The first reversal in the range adds no signal and draws nothing.
        Dim bFirstSignal As Boolean

        bFirstSignal = True

        fFact = 0.02
        ' Starts rising, and the first SAR equals the first bar's low; that low cannot be below
        ' itself, so the first bar never reverses.
        nHighLow = 1
        fDynHP = afArrHigh(nStartRec)
        fMinMax = afArrLow(nStartRec)

        ReDim afSAR(nEndRec)
        nInd = nStartRec
        For i = nStartRec To nEndRec
            ' On a seeding bar the factor resets to 0.02 and the SAR takes fMinMax, with no
            ' formula and no two-bar limit.
            If nCOunt = 0 Then
                fFact = 0.02
                afSAR(i) = fMinMax
                If nHighLow = 1 Then
                    fDynHP = afArrHigh(i)
                Else
                    fDynHP = afArrLow(i)
                End If
                fMinMax = fDynHP
            End If

            If nHighLow = 1 Then
                If nCOunt > 0 Then
                    ' prev + factor * (extreme - prev); e.g. prev 100, extreme 110 and factor 0.04
                    ' give 100.4.
                    afSAR(i) = afSAR(i - 1) + fFact * (fDynHP - afSAR(i - 1))
                    ' The rising SAR may not exceed the two prior lows; if it does, it drops to
                    ' the lower of them, e.g. 10.5 with lows 10.2 and 10.8 becomes 10.2. At record
                    ' 1 only record 0 is checked.
                    If i > 1 Then
                        If afSAR(i) > afArrLow(i - 1) Or afSAR(i) > afArrLow(i - 2) Then
                            If afArrLow(i - 2) < afArrLow(i - 1) Then
                                afSAR(i) = afArrLow(i - 2)
                            Else
                                afSAR(i) = afArrLow(i - 1)
                            End If
                        End If
                    Else
                        If afSAR(i) > afArrLow(i - 1) Then afSAR(i) = afArrLow(i - 1)
                    End If
                    ' Each new high adds Step, capped at Maximum; with 0.02 and 0.2, nine new
                    ' highs bring the factor to 0.2.
                    If afArrHigh(i) > fDynHP Then
                        fDynHP = afArrHigh(i)
                        fFact = fFact + fSARStep
                        If fFact > fSARMax Then fFact = fSARMax
                    End If
                    If fDynHP > fMinMax Then fMinMax = fDynHP
                End If
                ' A low under the SAR reverses to falling. This is tested on the seeding bar too,
                ' so a trend can end on its first bar.
                If afArrLow(i) < afSAR(i) Then
                    nHighLow = -1
                    nCOunt = -1
                    If Not bFirstSignal Then
                        oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, afSAR(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                        If bPlot Then
                            oPlot.PlotPriceIndicator(nInd + 1, i, afSAR, anLineColor(0), anLineStyle(0), anLineWidth(0))
                            nInd = i
                        End If
                    End If
                    bFirstSignal = False
                End If
            Else
                If nCOunt > 0 Then
                    ' Mirror of the rising case: the SAR moves down toward the lowest low and may
                    ' not fall below the two prior highs.
                    afSAR(i) = afSAR(i - 1) + fFact * (fDynHP - afSAR(i - 1))
                    If i > 1 Then
                        If afSAR(i) < afArrHigh(i - 1) Or afSAR(i) < afArrHigh(i - 2) Then
                            If afArrHigh(i - 2) > afArrHigh(i - 1) Then
                                afSAR(i) = afArrHigh(i - 2)
                            Else
                                afSAR(i) = afArrHigh(i - 1)
                            End If
                        End If
                    Else
                        If afSAR(i) < afArrHigh(i - 1) Then afSAR(i) = afArrHigh(i - 1)
                    End If
                    If afArrLow(i) < fDynHP Then
                        fDynHP = afArrLow(i)
                        fFact = fFact + fSARStep
                        If fFact > fSARMax Then fFact = fSARMax
                    End If
                    If fDynHP < fMinMax Then fMinMax = fDynHP
                End If
                If afArrHigh(i) > afSAR(i) Then
                    nHighLow = 1
                    nCOunt = -1
                    If Not bFirstSignal Then
                        oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, afSAR(i), EldeLin.enuPCDChartZone.enuChartZonePricePlot)
                        If bPlot Then
                            oPlot.PlotPriceIndicator(nInd + 1, i, afSAR, anLineColor(1), anLineStyle(1), anLineWidth(1))
                            nInd = i
                        End If
                    End If
                    bFirstSignal = False
                End If
            End If

            nCOunt = nCOunt + 1
        Next

        ' Draws the open trend from nInd + 1 to nEndRec with the current state's line; if the last
        ' segment ended at nEndRec - 1 or later, nothing more is drawn.
        If bPlot Then
            If nInd + 1 < nEndRec Then
                If nCOunt >= 0 Then
                    If nHighLow = 1 Then
                        oPlot.PlotPriceIndicator(nInd + 1, nEndRec, afSAR, anLineColor(0), anLineStyle(0), anLineWidth(0))
                    Else
                        oPlot.PlotPriceIndicator(nInd + 1, nEndRec, afSAR, anLineColor(1), anLineStyle(1), anLineWidth(1))
                    End If
                End If
            End If
        End If
    End Sub
#End Region

End Class
