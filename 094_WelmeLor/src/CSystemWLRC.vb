' Turns Williams %R into long and short signals when the oscillator crosses back out of either
' band, and can also draw it. CreateSignals and CreatePlot both call RunSignals. The first scans
' the range the host asks for and draws nothing. The second scans every record and plots the
' oscillator, two zone lines and the signals. The band and period values come from mafParamValue
' when RunSignals runs, so they must be set before either entry point is called.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports System.Math

Public Class CSystemWLRC
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Williams %R Crossover", "WLRC", "Williams %R leaving its extreme zones")
        InitializeDisplaySettings(1, New String() {"%R"})
        InitializeParameters(3, New String() {"Periods", "Upper Band", "Lower Band"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 20, 80})
    End Sub

    ''' <summary>
    ''' Returns the first entry of the given array converted with CInt, so 14 gives 14. If a
    ''' filtered exception is logged, the return value stays at its default of 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim lRetVal As Integer
        Dim sNativeExceptionData As String = String.Empty
        Try
            lRetVal = CInt(afMaxParm(0))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            ' The When filter runs before the stack unwinds, while Marshal.GetExceptionPointers
            ' can still describe the fault. Exceptions the filter rejects are not logged and
            ' propagate to the caller.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
        Return lRetVal
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' No plot object is passed, and bPlot False keeps RunSignals from using it.
            Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' Covers records 0 to NumRec - 1, so the drawn line spans the whole series whatever
            ' range CreateSignals was given.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim iNumRecs As Integer
        Dim lWRdays As Integer
        Dim fupperBand, flowerBand As Single
        Dim afOscVal() As Single
        Dim i As Integer
        Dim farrZoneValues(2) As Single
        Dim sarrZoneText(2) As String

        iNumRecs = lEndRec - lStartRec + 1

        lWRdays = CInt(mafParamValue(0))
        ' The bands are negated to meet the oscillator on its negative scale, so Upper Band 20
        ' gives -20 and Lower Band 80 gives -80.
        fupperBand = mafParamValue(1) * -1
        flowerBand = mafParamValue(2) * -1

        ' Needs lEndRec at least lStartRec + lWRdays so the loop runs at least once. For example,
        ' with start 0 and Periods 14, at least 15 records are needed. And evaluates both sides.
        If (iNumRecs > 0) And (lEndRec >= lStartRec + lWRdays) Then
            If oIndicators.indWillR(lStartRec, iNumRecs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), lWRdays, afOscVal) Then
                ' Starts here so that i - 1 is at least lStartRec + lWRdays - 1, the first index
                ' the plot below draws.
                For i = (lStartRec + lWRdays) To lEndRec
                    'WillRs over the upperband and then going into an extreme
                    If (afOscVal(i - 1) > fupperBand) AndAlso (afOscVal(i) <= fupperBand) Then
                        ' A short fires on the bar where %R drops from above -20 to -20 or below.
                        ' The marker sits at the previous bar's value, so -15 followed by -25
                        ' gives a short at -15.
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, afOscVal(i - 1), enuPCDChartZone.enuChartZoneSystemPlot)
                        'WillRs below the lowerBand and then going back into an extreme
                    ElseIf (afOscVal(i - 1) < flowerBand) AndAlso (afOscVal(i) >= flowerBand) Then
                        ' A long is the mirror case: from below -80 to -80 or above, so -85
                        ' followed by -75 gives a long at -85.
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, (afOscVal(i - 1)), enuPCDChartZone.enuChartZoneSystemPlot)
                    End If
                Next

                If bPlot Then
                    ' The zone lines use the fixed levels -80 and -20, not the band parameters.
                    farrZoneValues(0) = -80
                    sarrZoneText(0) = "-80"
                    farrZoneValues(1) = -20
                    sarrZoneText(1) = "-20"

                    oPlot.PlotFullScaleCustom(2, farrZoneValues, sarrZoneText, afOscVal, afOscVal, False, oPlot.Palette(enuPCDPalette.enuPalScale))

                    ' The line starts at lStartRec + lWRdays - 1, the earliest value the crossing
                    ' test reads.
                    oPlot.PlotFullIndicator(lStartRec + lWRdays - 1, lEndRec, afOscVal, manLineColor(0), manLineStyle(0), manLineWidth(0), afOscVal, afOscVal)
                    oPlot.PlotFullSignals(oSignals, afOscVal, afOscVal)
                End If
            End If
        End If

    End Sub

End Class
