' Looks for divergences between the close and its rate of change, and can draw the oscillator.
' CreateSignals and CreatePlot both call RunSignals, which computes the rate of change from record
' 0 to lEndRec and runs a zigzag over it to get high and low turning-point indexes. It passes
' those indexes, the close series and the oscillator to GenericDivergence, together with the
' Threshold and Expires parameters and oSignals. On the plot path it then draws a scale, the
' oscillator line and the collected signals.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports EldeLin

#End Region

Public Class CSystemROCD
    Inherits CSystemBase

    ''' <summary>
    ''' Names the system, its lines and its parameters for the host, in the order the code reads
    ''' manLine*(0..2) and mafParamValue(0..2).
    ''' </summary>
    Public Sub New()
        InitializeSystem(enuSystemClass.enuSystemClassDivergence)
        InitializeDescription("ROC Divergence", "ROCD", "Divergences between the close and its rate of change")
        InitializeDisplaySettings(3, New String() {"ROC", "Connector", "Divergence"})
        InitializeParameters(3, New String() {"Periods", "Threshold", "Expires"}, _
            New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
            New Single() {10, 0, 0})
    End Sub

    ''' <summary>
    ''' Returns the first entry of afMaxParm, implicitly rounded to Integer. It returns 0 if the
    ''' filter catches an exception.
    ''' </summary>
    Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer

        Dim sNativeInfo As String = String.Empty

        Try

            Return afMaxParm(0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)

            ' The filter runs before unwinding, so native details can still be captured.
            ' Exceptions it rejects are not logged here.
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

            ' The plot always spans every record, 0 to NumRec - 1.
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
        Dim iMFIThreshold As Integer
        Dim lExpires As Integer
        Dim lNumRec As Integer

        Dim afROCD() As Single

        ' Only slots 0 and 1 are filled, and the scale call is given a count of 2.
        Static afDivPlotData(0 To 2) As Single
        Static asDivPlotLabel(0 To 2) As String

        Dim lStartIndex As Integer
        Dim lHighValleyIndex() As Integer
        Dim lLowValleyIndex() As Integer

        lPeriods = CInt(mafParamValue(0))
        ' CInt rounds the Single parameter to the nearest even integer at halves.
        iMFIThreshold = CInt(mafParamValue(1))
        lExpires = CInt(mafParamValue(2))

        lNumRec = lEndRec - lStartRec + 1

        ' The zigzag swing size is fixed here and is not one of the system's parameters.
        Const DIV_ZIGZAGPCT As Single = 25

        ' A reversed range exits without adding signals or drawing anything.
        If lEndRec >= lStartRec Then

            If (lNumRec <= 0 Or _
                lPeriods < 1 Or _
                lNumRec <= lPeriods) Then Exit Sub

            ' get the indicator 
            If oIndicators.indPriceRateOfChange(0, lEndRec + 1, oDP.ArrClose, lPeriods, afROCD) AndAlso _
                   oIndicators.indZigZagOld(0, lEndRec + 1, afROCD, afROCD, DIV_ZIGZAGPCT, lHighValleyIndex, lLowValleyIndex) Then

                ' generate signals (and possibly plot)
                GenericDivergence(lStartRec, lEndRec, iMFIThreshold, lExpires, _
                                  lHighValleyIndex, lLowValleyIndex, oDP.ArrClose, _
                                  afROCD, bPlot, Nothing, Nothing, manLineColor, manLineStyle, manLineWidth, 1, oDP, _
                                  oSignals, oPlot)

                ' plot signals  
                If bPlot Then

                    ' create plot scale  
                    lStartIndex = GetStartIndex(afROCD)
                    ' The minimum is taken from lStartIndex records into the range, skipping
                    ' warm-up entries. The maximum is taken over the whole range.
                    afDivPlotData(0) = oIndicators.indMin(lStartRec + lStartIndex, lNumRec - lStartIndex, afROCD)
                    asDivPlotLabel(0) = ""
                    afDivPlotData(1) = oIndicators.indMax(lStartRec, lNumRec, afROCD)
                    asDivPlotLabel(1) = ""
                    oPlot.PlotFullScaleCustom(2, afDivPlotData, asDivPlotLabel, Nothing, Nothing, True, oPlot.Palette(enuPCDPalette.enuPalScale))

                    ' draw the indicator
                    oPlot.PlotFullIndicator(lStartRec + lStartIndex, lEndRec, afROCD, manLineColor(0), manLineStyle(0), manLineWidth(0), Nothing, Nothing)

                    ' draw the signals   
                    oPlot.PlotFullSignals(oSignals, Nothing, Nothing)

                End If
            End If
        End If

    End Sub

End Class
