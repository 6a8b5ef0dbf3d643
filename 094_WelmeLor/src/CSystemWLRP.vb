' Signals Williams %R turning inside its extreme zones. A long fires when it turns up after
' falling or holding flat below the lower band. A short fires when it turns down after rising or
' holding flat above the upper band. CreateSignals runs RunSignals over the host's range without
' drawing, and CreatePlot runs it over all records with drawing. When plotting, RunSignals shifts
' the oscillator and the band lines up by 100 in place before drawing. The signal markers are
' placed at 100 plus the prior bar's value, so they line up with the shifted curve.
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CSystemWLRP
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("Williams %R Peak", "WLRP", "Williams %R peaks in its extreme zones")
        InitializeDisplaySettings(1, New String() {"%R"})
        InitializeParameters(3, New String() {"Periods", "Upper Band", "Lower Band"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat}, _
            New Single() {14, 20, 80})
    End Sub
#Region "  DERIVED PROPERTIES"
    ''' <summary>
    ''' Returns the same fixed phrase whatever the parameters are. If a filtered exception were
    ''' logged, the getter would fall through and return Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property AdvisorText() As String
        Get
            Dim sNativeExceptionData As String = String.Empty
            Try
                Return "a Williams %R peak"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
            End Try
        End Get
    End Property
#End Region

    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
        Dim lRetVal As Integer
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' Returns the Periods entry rounded by CInt, or 0 if a filtered exception is logged.
            lRetVal = CInt(afMaxParm(0))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
        Return lRetVal
    End Function

    Public Overrides Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' Passes Nothing for the plot and False for bPlot, so nothing is drawn or shifted.
            Call RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
        Dim sNativeExceptionData As String = String.Empty
        Try
            ' Covers records 0 to NumRec - 1, so the in-place shift below touches the whole
            ' series.
            Call RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionData)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeExceptionData, False)
        End Try
    End Sub

    Private Sub RunSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal bPlot As Boolean)
        Dim l As Integer
        Dim iNumRecs As Integer
        Dim lWRdays As Integer
        Dim fupperBand, flowerBand As Single
        Dim afOscVal() As Single
        Dim i As Integer
        Dim farrZoneValues(1) As Single
        Dim sarrZoneText(1) As String

        lWRdays = CInt(mafParamValue(0))
        ' Negated like in WLRC: 20 becomes -20 and 80 becomes -80, matching the oscillator's
        ' negative values.
        fupperBand = mafParamValue(1) * -1
        flowerBand = mafParamValue(2) * -1

        iNumRecs = lEndRec - lStartRec + 1

        ' Needs a non-empty, non-negative range and a Periods value of at least 1. Because And
        ' evaluates every condition, no test short-circuits.
        If (lEndRec >= 0 And lStartRec >= 0) And (iNumRecs > 0) And (lWRdays >= 1) Then

            If oIndicators.indWillR(lStartRec, iNumRecs, oDP.ArrHigh(), oDP.ArrLow(), oDP.ArrClose(), lWRdays, afOscVal) Then

                ' Starts at lStartRec + lWRdays + 1 so that i - 2, the oldest value read, is
                ' lStartRec + lWRdays - 1.
                For i = (lStartRec + lWRdays + 1) To lEndRec
                    'WillRs over 70 and then peaking
                    If (afOscVal(i - 1) < flowerBand) AndAlso (afOscVal(i) > afOscVal(i - 1)) AndAlso (afOscVal(i - 1) <= afOscVal(i - 2)) Then
                        ' A long fires when the prior bar is below -80, no higher than the bar
                        ' before it, and the current bar is higher. For example, -88, -92 then -85
                        ' gives a long with its marker at 100 + -92 = 8.
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, i, (100 + afOscVal(i - 1)), enuPCDChartZone.enuChartZoneSystemPlot)
                        'WillRs below 30 and then troughing
                    ElseIf (afOscVal(i - 1) > fupperBand) AndAlso (afOscVal(i) < afOscVal(i - 1)) AndAlso (afOscVal(i - 1) >= afOscVal(i - 2)) Then
                        ' A short fires when the prior bar is above -20, at least as high as the
                        ' bar before it, and the current bar is lower. For example, -18, -10 then
                        ' -14 gives a marker at 90.
                        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, i, (100 + afOscVal(i - 1)), enuPCDChartZone.enuChartZoneSystemPlot)
                    End If
                Next

                If bPlot Then
                    ' Shifts the bands by 100 like the oscillator, so the zone lines and labels
                    ' sit where the band tests apply. For example, -80 gives 20 and the label "20".
                    farrZoneValues(0) = 100 + fupperBand
                    sarrZoneText(0) = 100 + fupperBand
                    farrZoneValues(1) = 100 + flowerBand
                    sarrZoneText(1) = 100 + flowerBand

                    ' Read before the shift below, so GetStartIndex sees the unshifted values. Its
                    ' result is an offset added to lStartRec for the first drawn record.
                    Dim lStartIndex As Integer = GetStartIndex(afOscVal)
                    ' Shifts the values in place, so afOscVal no longer holds raw %R and is used
                    ' only for drawing after this. For example, -92 becomes 8.
                    For l = lStartRec To lEndRec
                        afOscVal(l) = 100 + afOscVal(l)
                    Next

                    ' The shifted band lines and the shifted oscillator share one scale, which
                    ' keeps markers, curve and zones aligned.
                    oPlot.PlotFullScaleCustom(2, farrZoneValues, sarrZoneText, afOscVal, afOscVal, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                    ' The line starts at lStartRec plus the offset read before the shift.
                    oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afOscVal, manLineColor(0), manLineStyle(0), manLineWidth(0), afOscVal, afOscVal)
                    oPlot.PlotFullSignals(oSignals, afOscVal, afOscVal)
                End If
            End If
        End If

    End Sub
End Class
