' Finds turning points of the closing price's rate of change that lie outside a symmetric band of
' minus and plus Level, and can draw the oscillator, its band and the signals. CreateSignals runs
' RunSignals over the requested records without drawing, and CreatePlot runs it over every record
' with drawing. RunSignals computes the rate of change and hands it to GenerateSignalsROCC, which
' walks it with two arming flags and adds the signals. Exceptions that FilterNativeException
' accepts are logged with their native details instead of leaving the method.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports EldeLin

#End Region

Public Class CSystemROCC
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..0) and mafParamValue(0..1).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassOscillator)
        InitializeDescription("ROC Turn", "ROCC", "Rate of change turning beyond a symmetric band")
        InitializeDisplaySettings(1, New String() {"ROC"})
        InitializeParameters(2, New String() {"Periods", "Level"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
            New Single() {10, 5})
    End Sub

    ''' <summary>
    ''' Returns the first entry of afMaxParm, narrowed from Single to Integer by implicit
    ''' conversion, which rounds halves to even. If the filter catches an exception, control falls
    ''' off the end and the function returns 0.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            Return afMaxParm(0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The When filter runs before the stack unwinds, so FilterNativeException can still
            ' read the exception pointers and fill sNativeInfo. Exceptions it rejects propagate
            ' unlogged.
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

            ' The plot always covers the whole series, records 0 to NumRec - 1, whatever range
            ' CreateSignals last used.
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

        ' A Static local in an instance method, so this array is kept per instance between calls
        ' and handed back to indPriceRateOfChange each time.
        Static ROC() As Single

        Dim lPeriods As Integer
        Dim fLevel1 As Single
        Dim fLevel2 As Single
        Dim lNumRec As Integer

        ' Holds five scale entries: the lower band, zero, the upper band, then the chart minimum
        ' and maximum. Only the first three are given labels.
        Static afPlotLevel(4) As Single
        Static asPlotLabel(4) As String

        lPeriods = CInt(mafParamValue(0))
        ' The band is symmetric around zero; a Level of 5 gives fLevel1 = -5 and fLevel2 = 5.
        fLevel1 = mafParamValue(1) * -1
        fLevel2 = mafParamValue(1)

        lNumRec = lEndRec - lStartRec + 1

        ' The range needs more records than Periods. With Periods 10, a range of 10 records exits
        ' and a range of 11 proceeds.
        If lNumRec <= 0 Or _
                  lPeriods < 1 Or _
                            lNumRec <= lPeriods Then Exit Sub

        If oIndicators.indPriceRateOfChange(lStartRec, lNumRec, oDP.ArrClose, lPeriods, ROC) Then

            ' generate signals (and possibly plot)
            GenerateSignalsROCC(lPeriods, lStartRec, lEndRec, fLevel1, fLevel2, ROC, oSignals)

            ' plot signals  
            If bPlot Then

                Dim lStartIndex As Integer
                Dim fChartMin As Single
                Dim fChartMax As Single

                ' create scale 
                lStartIndex = GetStartIndex(ROC)
                ' The minimum starts lStartIndex records in, so leading warm-up entries do not
                ' drag the scale down. The maximum is taken over the whole range.
                fChartMin = oIndicators.indMin(lStartRec + lStartIndex, lNumRec - lStartIndex, ROC)
                fChartMax = oIndicators.indMax(lStartRec, lNumRec, ROC)
                ' On a single-line If, both statements after Then run only when the condition
                ' holds. A flat series such as min = max = 2 would give a zero-height scale, so it
                ' becomes 1 to 3.
                If fChartMin = fChartMax Then fChartMin -= 1 : fChartMax += 1

                afPlotLevel(0) = fLevel1
                asPlotLabel(0) = fLevel1.ToString
                afPlotLevel(1) = 0
                asPlotLabel(1) = "0"
                afPlotLevel(2) = fLevel2
                asPlotLabel(2) = fLevel2.ToString
                afPlotLevel(3) = fChartMin
                afPlotLevel(4) = fChartMax
                ' Passes all five entries. Labels 3 and 4 are never set here, so the chart limits
                ' get no text.
                oPlot.PlotFullScaleCustom(5, afPlotLevel, asPlotLabel, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                ' draw the indicator
                oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, ROC, manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)

                ' draw the signals   
                oPlot.PlotFullSignals(oSignals, Nothing, Nothing)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Walks the rate of change and adds a long signal at the first upturn while below the lower
    ''' band, but only once bNewRecord is armed. It adds a short at the first downturn while above
    ''' the upper band, but only once bNewValley is armed. Each signal clears its own flag and arms
    ''' the opposite one. Before any signal, bFirstSignal lets the first band crossing arm its side.
    ''' Example with Level 5 and values -2, -6, -8, -7: -6 arms the long, -8 keeps falling, and -7
    ''' turns up, so a long is added at -7.
    ''' </summary>
    Private Shared Sub GenerateSignalsROCC( _
        ByVal lPeriods As Integer, _
        ByVal lStartRec As Integer, _
        ByVal lEndRec As Integer, _
        ByVal fLevel1 As Single, _
        ByRef fLevel2 As Single, _
        ByRef afDest() As Single, _
        ByVal oSignals As CSignalsBase)

        Dim fPrevROC As Single
        Dim lPrevSignal As Integer

        Dim lPos As Integer

        Dim bFirstSignal As Boolean
        Dim bNewRecord As Boolean
        Dim bNewValley As Boolean

        bFirstSignal = True
        bNewRecord = False
        bNewValley = False

        ' append outofbounds data 
        For lPos = lStartRec To lPeriods - 1
            afDest(lPos) = Single.MinValue
        Next lPos

        ' skip outofbounds data
        For lPos = lStartRec + lPeriods - 1 To lEndRec
            ' Single.MinValue marks entries with no value. The search starts at lStartRec +
            ' lPeriods - 1 and stops at the first real value.
            If afDest(lPos) <> Single.MinValue Then Exit For
        Next lPos

        ' If no real value is found, the For loop leaves lPos at lEndRec + 1, and no signals are
        ' added.
        If lPos > lEndRec Then Exit Sub

        ' Seeds the previous value with the first real value, so comparisons begin one record
        ' later.
        fPrevROC = afDest(lPos)
        lPos += 1

        ' analyze indicator
        Do While lPos <= lEndRec

            ' The branches are tested in order and at most one runs per record. A record that
            ' produces a signal never re-arms on the same step.
            If bNewRecord AndAlso fPrevROC < fLevel1 AndAlso _
                afDest(lPos) > fPrevROC Then
                ' new record buy (mark peak) 
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lPos, afDest(lPos), enuPCDChartZone.enuChartZoneSystemPlot)
                ' The signal is plotted at the oscillator's own value on this record.
                lPrevSignal = enuSignals.enuSignalsLong
                bNewRecord = False
                bNewValley = True

            ElseIf bNewValley AndAlso fPrevROC > fLevel2 AndAlso _
                afDest(lPos) < fPrevROC Then
                ' new record sell (mark valley) 
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lPos, afDest(lPos), enuPCDChartZone.enuChartZoneSystemPlot)
                lPrevSignal = enuSignals.enuSignalsShort
                bNewRecord = True
                bNewValley = False

            ElseIf (fPrevROC > fLevel1 AndAlso _
                afDest(lPos) < fLevel1) Then
                ' expires new record buy 
                If lPrevSignal = enuSignals.enuSignalsLong OrElse bFirstSignal Then
                    ' Clearing lPrevSignal makes a later crossing skip this block. After a short,
                    ' bNewRecord is already true anyway.
                    lPrevSignal = 0
                    bNewRecord = True
                    bFirstSignal = False
                End If

            ElseIf (fPrevROC < fLevel2 AndAlso _
                afDest(lPos) > fLevel2) Then
                ' expires new record sell 
                If lPrevSignal = enuSignals.enuSignalsShort OrElse bFirstSignal Then
                    lPrevSignal = 0
                    bNewValley = True
                    bFirstSignal = False
                End If

            End If

            ' The current value becomes the previous value for the next record's comparisons.
            fPrevROC = afDest(lPos)
            lPos += 1
        Loop

    End Sub

End Class
