Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

''' <summary>
''' Crossover system: MACD against an exponential moving average of the MACD itself.
''' </summary>
Public Class CSystemMACM
	Inherits EldeLin.CSystemBase

	''' <summary>
	''' Names the system, its lines and its parameters for the host, in the order the code reads
	''' manLine*(0..1) and mafParamValue(0..2).
	''' </summary>
	Public Sub New()
		InitializeSystem(enuSystemClass.enuSystemClassOscillator)
		InitializeDescription("MACD Moving Average Crossover", "MACM", "MACD against an EMA of itself")
		InitializeDisplaySettings(2, New String() {"MACD", "Signal"})
		InitializeParameters(3, New String() {"EMA Periods", "Fast Periods", "Slow Periods"}, _
		    New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger}, _
		    New Single() {9, 12, 26})
	End Sub

#Region " System Parameters "


#End Region ' System Parameters

#Region " CreateSignals / CreatePlot "
  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ' Returns For function
    '  >=0 - valid
    '  Neg - error

    '##MODULEID="SATCWs"
    '##ENDCODE
    Dim nWarmupPeriod As Integer
    Dim sProcName As String = String.Empty

    Try
      ' Warmup is the largest of the three periods. Example: 9, 12 and 26 give 26.
      nWarmupPeriod = CInt(System.Math.Max(System.Math.Max(afMaxParm(0), afMaxParm(1)), afMaxParm(2)))

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    WarmupPeriod = nWarmupPeriod

    '##MODULEID="SATCWe"
  End Function

  Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
    '##MODULEID="SATCSIGSs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    '##MODULEID="SATCSIGSe"
  End Sub

  Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    ' Plot Indicators used by the system
    ' Standard params for indicator functions are always 
    ' (ByVal lStart,ByVal lPeriod, ByRef afIn(), ByRef afOut())

    '##MODULEID="SATCPLOTs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try


    '##MODULEID="SATCPLOTe"
  End Sub

#End Region ' CreateSignals / CreatePlot

  Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As EldeLin.CSystemPlotBase, bPlot As Boolean)

    ' define our arrays
    Dim afMACD() As Single
    Dim afEMA() As Single

    ' Declare Other Variables
    Dim lIndex As Integer
    Dim lNumRec As Integer

    Dim fMACDLast As Single
    Dim fEMALast As Single

    Dim nMACDStartPeriod As Integer
    Dim nMACDEndPeriod As Integer

    Dim nEMAPeriod As Integer

    Dim fMIN As Single
    Dim fMAX As Single
    Dim afTempf(2) As Single
    Dim afTempfTS(2) As String

    ' Use GET methods to lookup the values entered by the user
    nMACDStartPeriod = CInt(mafParamValue(1))
    nMACDEndPeriod = CInt(mafParamValue(2))
    nEMAPeriod = CInt(mafParamValue(0))

    ' Calculate lNumRec
    lNumRec = lEndRec - lStartRec + 1

    ' Check lNumRec and Criteria Array for improper values
    If lNumRec <= 0 Or nEMAPeriod < 1 Then ' 11-02-2004

    ElseIf lEndRec < 0 Or lStartRec < 0 Or lEndRec < lStartRec Then

    Else
      ' Calculate MACD Indicator
      'Here we see the input and output parameters for our functions now become specific. 
      'Our indicator functions, written in the CIndicatorLib class have been coded to use 
      'the client Data Provider's arrays directly. So here we are calling a function that 
      '    uses .ArrHigh, .ArrLow, .ArrClose and so forth.
      If oIndicators.indMACD(lStartRec, lNumRec, oDP.ArrClose(),
      nMACDStartPeriod, nMACDEndPeriod, afMACD) Then
        ' Calculate EMA of Macd

        If oIndicators.indExpMovAvg(lStartRec, lNumRec, afMACD, nEMAPeriod, afEMA) Then
          ' Generate Cross Over Signal

          For lIndex = lStartRec + Me.WarmupPeriod(mafParamValue) To lEndRec

            ' Both last values start at 0, so the first bar of the loop never signals.
            If ((afMACD(lIndex) > afEMA(lIndex)) And (fMACDLast < fEMALast)) Then
              oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lIndex, afMACD(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
            ElseIf ((afMACD(lIndex) < afEMA(lIndex)) And (fMACDLast > fEMALast)) Then
              oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lIndex, afMACD(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
            End If

            ' Update Last Value
            If (afMACD(lIndex) <> afEMA(lIndex)) Then
              fMACDLast = afMACD(lIndex)
              fEMALast = afEMA(lIndex)
            End If
          Next lIndex


          If bPlot Then
            ' Plot Macd and EMA
            ' Create Scale
            lIndex = GetStartIndex(afMACD)
            ' Nothing is plotted when the first MACD entry reported by GetStartIndex is the
            ' Single.MinValue placeholder.
            If afMACD(lIndex) <> System.Single.MinValue Then

              ' Create Scale for MACD and EMA of Macd
              fMIN = oIndicators.indMin(lStartRec + lIndex, lNumRec - lIndex, afMACD)
              Dim afTempMin() As Single
              Dim afTempMax() As Single
              ' Per-bar minimum and maximum across both series put the MACD and the EMA on one
              ' shared scale.
              afTempMin = oIndicators.indMinArray(lStartRec, lNumRec, afMACD, afEMA)
              afTempMax = oIndicators.indMaxArray(lStartRec, lNumRec, afMACD, afEMA)

              fMAX = oIndicators.indMax(lStartRec, lNumRec, afMACD)

              ' Plot Scale For Indicators 12-06-2002

              afTempf(0) = fMIN
              afTempf(1) = fMAX
              oPlot.PlotFullScaleCustom(2, afTempf, afTempfTS, afTempMin, afTempMax, True, oPlot.Palette(enuPCDPalette.enuPalScale))

              ' Plot Macd
              oPlot.PlotFullIndicator(lStartRec + lIndex, lEndRec, afMACD, manLineColor(0), manLineStyle(0), manLineWidth(0), afTempMin, afTempMax)
              ' Plot EMA of Macd
              lIndex = GetStartIndex(afEMA)
              oPlot.PlotFullIndicator(lStartRec + lIndex, lEndRec, afEMA, manLineColor(1), manLineStyle(1), manLineWidth(1), afTempMin, afTempMax)

              ' Plot Signals
              oPlot.PlotFullSignals(oSignals, afTempMin, afTempMax)
            End If
          End If
        End If
      End If
    End If
  End Sub

End Class
