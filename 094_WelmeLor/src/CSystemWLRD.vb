' Finds divergences between closing prices and Williams %R, emits them as signals and can draw
' them. CreateSignals and CreatePlot both call RunSignals. RunSignals computes %R and takes its
' turning points from indZigZagOld. It then passes those points, the closes and the oscillator to
' GenericDivergence, which adds the signals and, when plotting, fills two plot arrays. The plot
' scale is then bounded by those arrays. WarmupPeriod returns the Periods entry of the array it is
' given.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.Math

Public Class CSystemWLRD
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("Williams %R Divergence", "WLRD", "Divergences between the close and Williams %R")
        InitializeDisplaySettings(3, New String() {"%R", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Upper Band", "Lower Band"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 0, 0})
    End Sub

    ''' <summary>
    ''' Returns the Periods entry rounded by CInt, or 0 if a filtered exception is logged.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim lRetVal As Integer
        Dim sNativeExceptionData As String = String.Empty
        Try
            lRetVal = CInt(afMaxParm(0))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
        Return lRetVal
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' The range comes from the host, and no plot is drawn.
            Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' Always runs over every record, from 0 to NumRec - 1, with drawing.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim i As Integer
        Dim iNumRecs As Integer
        Dim alHighs() As Integer
        Dim alLows() As Integer
        Dim afPlotVal() As Single
        Dim farrZoneValues(2) As Single
        Dim sarrZoneText(2) As String
        Dim lWRdays As Integer
        Dim fupperBand, flowerBand As Single
        Dim afOscVal() As Single
        Dim afIndArray() As Single

        lWRdays = CInt(mafParamValue(0))
        ' Unlike WLRC and WLRP, these bands are not negated. They are rounded by CInt when passed
        ' to GenericDivergence, so 2.5 becomes 2.
        fupperBand = mafParamValue(1)
        flowerBand = mafParamValue(2)

        iNumRecs = lEndRec - lStartRec + 1

        ' Needs a non-empty, non-negative range and a Periods value of at least 1. And evaluates
        ' every condition.
        If (iNumRecs > 0) And ((lWRdays >= 1)) And lEndRec >= 0 And lStartRec >= 0 And (lStartRec <= lEndRec) Then
            ' A fixed zigzag sensitivity for indZigZagOld, not taken from the parameters.
            Dim fSens As Single = 25
            Dim hhh As Single
            Dim lll As Single


            If oIndicators.indWillR(lStartRec, iNumRecs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), lWRdays, afOscVal) Then

                'get divergence points
                If oIndicators.indZigZagOld(lStartRec, iNumRecs, afOscVal, afOscVal, fSens, alHighs, alLows) Then
                    ' When bPlot is False, afPlotVal and afIndArray stay Nothing and are passed to
                    ' GenericDivergence that way.
                    If bPlot Then
                        ' The arrays are sized lEndRec + 1 so they can be indexed by absolute
                        ' record number. Over the range, afPlotVal defaults to -100, while ReDim
                        ' leaves afIndArray at zeros.
                        ReDim afPlotVal(lEndRec)
                        ReDim afIndArray(lEndRec)
                        For i = lStartRec To lEndRec
                            afPlotVal(i) = -100
                        Next
                    End If

                    'find divergence
                    GenericDivergence(lStartRec, lEndRec, CInt(fupperBand), CInt(flowerBand), alHighs, alLows, oDP.ArrClose, afOscVal, bPlot, afPlotVal, afIndArray, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

                    If bPlot Then
                        ' The scale bounds are the smallest afPlotVal and the largest afIndArray
                        ' after the warmup, over iNumRecs - lWRdays records. For example, start 0,
                        ' 100 records and Periods 14 scans indices 14 to 99.
                        hhh = oIndicators.indMin(lStartRec + lWRdays, iNumRecs - lWRdays, afPlotVal)
                        lll = oIndicators.indMax(lStartRec + lWRdays, iNumRecs - lWRdays, afIndArray)

                        farrZoneValues(0) = hhh
                        sarrZoneText(0) = ""
                        farrZoneValues(1) = lll
                        sarrZoneText(1) = ""

                        ' Both arrays go to the scale and to each draw call below, so everything
                        ' shares the bounds found above.
                        oPlot.PlotFullScaleCustom(2, farrZoneValues, sarrZoneText, afPlotVal, afIndArray, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                        ' The line starts at lStartRec + lWRdays, one record later than in WLRC.
                        oPlot.PlotFullIndicator(lStartRec + lWRdays, lEndRec, afOscVal, manLineColor(0), manLineStyle(0), manLineWidth(0), afPlotVal, afIndArray)
                        oPlot.PlotFullSignals(oSignals, afPlotVal, afIndArray)
                    End If
                End If
            End If
        End If
    End Sub

End Class
