' Signals when the closing price's rate of change crosses back inside a band of minus and plus
' Level. A rise from below -Level to at or above it gives a long, and a fall from above +Level to
' at or below it gives a short. CreateSignals and CreatePlot both call RunSignals, which computes
' the oscillator and calls GenerateSignalsROC. GenerateSignalsROC also returns the record where
' real values begin, and the plot path uses it as the line's start. The scale shows the two band
' levels and zero rather than the data range.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports EldeLin

#End Region

Public Class CSystemROCX
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("ROC Band Cross", "ROCX", "Rate of change crossing back inside a symmetric band")
        InitializeDisplaySettings(1, New String() {"ROC"})
        InitializeParameters(2, New String() {"Periods", "Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
            New Single() {10, 5})
    End Sub

    ''' <summary>
    ''' Returns the first entry of afMaxParm, implicitly rounded to Integer, or 0 when the filter
    ''' catches an exception.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            Return afMaxParm(0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The When filter reads the exception pointers before the stack unwinds. Exceptions it
            ' rejects propagate.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Function

    Public Overrides Sub CreateSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty

        Try

            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Public Overrides Sub CreatePlot( _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase)

        Dim sNativeInfo As String = String.Empty

        Try

            ' Drawing covers the full series, records 0 to NumRec - 1.
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

        End Try

    End Sub

    Private Sub RunSignals( _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal oDP As CNSDPBase, _
        ByVal oSignals As CSignalsBase, _
        ByVal oIndicators As CIndicatorLibBase, _
        ByVal oPlot As CSystemPlotBase, _
        ByVal bPlot As Boolean)

        Dim lPeriods As Integer
        Dim fLevel1 As Single
        Dim flevel2 As Single
        Dim lNumRec As Integer

        Static afROC() As Single

        Static afPlotLevel(0 To 3) As Single
        Static asPlotLabel(0 To 3) As String

        Dim lExpires As Integer

        ' No CInt here; the implicit Single-to-Integer conversion rounds the same way, halves to
        ' even.
        lPeriods = mafParamValue(0)
        fLevel1 = -mafParamValue(1)
        flevel2 = mafParamValue(1)
        lNumRec = lEndRec - lStartRec + 1
        ' The range needs more records than Periods. With Periods 10, 11 records are the minimum.
        If lNumRec <= 0 Or lNumRec <= lPeriods Then Exit Sub

        ' get indicator 

        If oIndicators.indPriceRateOfChange(lStartRec, lNumRec, oDP.ArrClose, lPeriods, afROC) Then

            ' generate signals (and possibly plot)
            lExpires = GenerateSignalsROC(fLevel1, flevel2, afROC, oSignals, _
                lStartRec, lEndRec, lPeriods)

            ' plot signals  
            If bPlot Then

                ' set up scale
                afPlotLevel(0) = fLevel1
                asPlotLabel(0) = fLevel1.ToString
                afPlotLevel(1) = flevel2
                asPlotLabel(1) = flevel2.ToString
                afPlotLevel(2) = 0
                asPlotLabel(2) = 0.ToString
                ' Passes three of the four static slots, giving the band levels and zero with
                ' their labels.
                oPlot.PlotFullScaleCustom(3, afPlotLevel, asPlotLabel, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                ' draw the indicator
                oPlot.PlotFullIndicator(lStartRec + lExpires, lEndRec, afROC, manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)

                ' draw the signals   
                oPlot.PlotFullSignals(oSignals, Nothing, Nothing)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Signals are plotted at the band level they crossed, not at the oscillator value. Example
    ''' with Level 5: -7 followed by -5 gives a long, because -5 &gt;= -5, and 6 followed by 4 gives
    ''' a short. The two checks are separate Ifs, so each record tests both. The function returns
    ''' the index of the first real value, or 0 through Exit Function when there is none.
    ''' </summary>
    Private Shared Function GenerateSignalsROC( _
        ByVal fLevel1 As Single, _
        ByVal flevel2 As Single, _
        ByRef afData() As Single, _
        ByVal oSignals As CSignalsBase, _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal lPeriods As Integer) As Integer

        Dim lIndex As Integer

        Dim lPos As Integer

        ' append outofbounds data 
        For lPos = lStartRec To lStartRec + lPeriods - 1
            ' Overwrites the first Periods entries of the range with the Single.MinValue marker,
            ' so warm-up values never trigger a crossing.
            afData(lPos) = Single.MinValue
        Next lPos

        ' skip outofbounds data
        For lPos = lStartRec + lPeriods - 1 To lEndRec
            ' Finds the first entry that is not the marker, starting at the last overwritten slot.
            If afData(lPos) <> Single.MinValue Then Exit For
        Next lPos
        ' If every entry is the marker, the loop ends at lEndRec + 1, and the function exits
        ' without signals.
        If lPos > lEndRec Then Exit Function
        lIndex = lPos
        lPos += 1

        Do While lPos <= lEndRec
            ' Each record is compared with the one before it, so the first comparison uses the
            ' first real value as its previous value.
            If afData(lPos - 1) < fLevel1 AndAlso _
                    afData(lPos) >= fLevel1 Then
                ' Add signal
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lPos, fLevel1, enuPCDChartZone.enuChartZoneSystemPlot)

            End If

            If afData(lPos - 1) > flevel2 AndAlso _
                    afData(lPos) <= flevel2 Then
                ' Add signal 
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lPos, flevel2, enuPCDChartZone.enuChartZoneSystemPlot)

            End If
            lPos += 1
        Loop

        ' lIndex is the absolute record number of the first real value.
        GenerateSignalsROC = lIndex

    End Function

End Class
