Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

''' <summary>
''' Compares the chart symbol's percent change over nPeriod bars with that of the fixed index symbol
''' set below. It signals when the symbol's change breaks out of a band of ±threshold around the
''' index's change.
''' </summary>
Public Class CSystemGRPOP
  Inherits EldeLin.CSystemBase

  ''' <summary>
  ''' Names the system, its lines and its parameters for the host, in the order the code reads
  ''' manLine*(0..3) and mafParamValue(0..1).
  ''' </summary>
  Public Sub New()
    InitializeSystem(enuSystemClass.enuSystemClassTrend)
    InitializeDescription("Relative Performance", "GRPOP", "Percent change against that of the index $SPX, outside a threshold band")
    InitializeDisplaySettings(4, New String() {"Upper Threshold", "Index Change", "Symbol Change", "Lower Threshold"})
    InitializeParameters(2, New String() {"Periods", "Threshold %"}, _
        New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
        New Single() {20, 5})
  End Sub

#Region " Private Const "
  ' Create a const for each parameter 
  Private Const mnPARAM_PERIOD As Integer = 0
  ''' <summary>
  ''' Threshold in percentage points, added to and subtracted from the index's percent change to
  ''' form the band.
  ''' </summary>
  Private Const mnPARAM_THRESH As Integer = 1 ' Pct
  Private Const mnPARAM_SYMBOL As Integer = 2 ' Relationship symbol index

#End Region ' Private Const

#Region " CreateSignals / CreatePlot "

  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ' Returns For function
    '  >=0 - valid
    '  Neg - error

    '##MODULEID="SATDIs"
    '##ENDCODE
    Dim nWarmupPeriod As Integer
    Dim sProcName As String = String.Empty

    Try

      ' Warmup is period + 1. The change needs nPeriod bars back, and the signal loop also
      ' compares with the previous bar. Example: period 10 gives 11.
      nWarmupPeriod = CInt(afMaxParm(mnPARAM_PERIOD)) + 1

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    ' If the filter accepts an exception, it is logged and the default 0 is returned.
    WarmupPeriod = nWarmupPeriod

    '##MODULEID="SATDIe"
  End Function

  Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
    '##MODULEID="SATDSs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      ' No plot object is passed and bPlot is False, so only signals are produced.
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    '##MODULEID="SATDSe"
  End Sub

  Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    ' Plot Indicators used by the system
    ' Standard params for indicator functions are always 
    ' (ByVal lStart,ByVal lPeriod, ByRef afIn(), ByRef afOut())

    '##MODULEID="SATDPs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      ' Plotting recomputes over every record, 0 to NumRec - 1.
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    '##MODULEID="SATDPe"
  End Sub

#End Region ' CreateSignals / CreatePlot

  Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As EldeLin.CSystemPlotBase, bPlot As Boolean)

    ' Create Variables
    Dim nPeriod As Integer
    Dim nThreshold As Integer
    Dim lNumrec As Integer
    Dim sRelativeSymbol As String

    Dim lIndex As Integer
    Dim lIndex1 As Integer

    Dim afRelStrength() As Single
    Dim afPriceChange() As Single

    Dim afThresholdPos() As Single
    Dim afThresholdNeg() As Single

    Dim afClose() As Single

    Dim afTempfMin() As Single
    Dim afTempfMax() As Single
    Dim oDPRel As CNSDPBase ' Relationship

    ' Get parameters
    nPeriod = CInt(mafParamValue(mnPARAM_PERIOD))
    nThreshold = CInt(mafParamValue(mnPARAM_THRESH))

    sRelativeSymbol = "$SPX"
    lNumrec = lEndRec - lStartRec + 1

    ' For an empty range, a period below 1, or negative bounds, nothing is computed, signaled or
    ' plotted.
    If lNumrec <= 0 Or nPeriod < 1 Then ' 11-02-2004

    ElseIf lEndRec < 0 Or lStartRec < 0 Or lEndRec < lStartRec Then

    Else
      'REDIM arrays for SPEED (helps set all flags to invalid values)
      ReDim afClose(lEndRec)
      ' Arrays are sized lEndRec + 1 so indexes are absolute record numbers. Entries before
      ' lStartRec + nPeriod stay 0.
      ReDim afRelStrength(lEndRec)
      ReDim afPriceChange(lEndRec)
      ReDim afThresholdPos(lEndRec)
      ReDim afThresholdNeg(lEndRec)
      ReDim afTempfMin(lEndRec)
      ReDim afTempfMax(lEndRec)

      ' load the secondary symbol DP
      oDPRel = oDP.GetDPEx(sRelativeSymbol, "US", "", enuSymbolType.enuSymbolTypeIndex, oDP.Periodicity, oDP.Compression)

      If IsNothing(oDPRel) Then

      Else
        ' Make sure the number of records for the rel Symbol equal the current
        ' symbol

        If oDPRel.NumRec > 0 Then
          ' Bars are matched by position, not by date: index close i is paired with the chart
          ' symbol's close i.
          afClose = oDPRel.ArrClose

          ' Resizes to lEndRec + 1. If the index has fewer records, the padded closes are 0, so
          ' the zero guard below leaves those changes at 0.
          ReDim Preserve afClose(lEndRec)

          For lIndex = (lStartRec + nPeriod) To lEndRec
            If afClose(lIndex - nPeriod) <> 0 Then
              ' Index percent change. Example: close 110 against 100 ten bars back gives 10.0. A
              ' zero base close leaves 0.
              afRelStrength(lIndex) = ((afClose(lIndex) - afClose(lIndex - nPeriod)) * 100) / afClose(lIndex - nPeriod)
            End If

            If oDP.ArrClose(lIndex - nPeriod) <> 0 Then
              ' Same calculation for the chart symbol. oDP.ArrClose must hold at least lEndRec + 1
              ' closes.
              afPriceChange(lIndex) = ((oDP.ArrClose(lIndex) - oDP.ArrClose(lIndex - nPeriod)) * 100) / oDP.ArrClose(lIndex - nPeriod)
            End If
          Next lIndex ' i

          ' create threshold bounds on either side of the indicator
          For lIndex1 = (lStartRec + nPeriod) To lEndRec
            ' Example: index change 2.5 with threshold 3 gives an upper band of 5.5 and a lower
            ' band of -0.5.
            afThresholdPos(lIndex1) = afRelStrength(lIndex1) + nThreshold
            afThresholdNeg(lIndex1) = afRelStrength(lIndex1) - nThreshold
          Next lIndex1

          ' -------------------------------------------------------------------
          ' GENERATE SIGNAL with BREAKOUT
          ' -------------------------------------------------------------------

          '*************************************IMPORTANT**********************************************
          'As with all other systems you must built in or provide the function for your signals not
          'to be created prior to the lStart+1.  This is especially important if the difference between
          'ask and bid prices will affect the signals in terms of "stops".  This is true for ALL markets
          'with the exception of FOREX markets.  In forex markets as long as each signal is created using
          'the rules:
          ' Buy at bid
          ' Sell at Ask
          ' On close: Buy at bid - offset
          '           Sell at ask + offset
          ' Your system will fill at the correct prices.
          '*******************************************WARNING**************************************************

          For lIndex = lStartRec + nPeriod + 1 To lEndRec

            ' Buy needs a fresh cross: above the upper band now, below it on the previous bar, and
            ' the index itself rising. Starting at nPeriod + 1 keeps lIndex - 1 inside the
            ' computed range.
            If ((afPriceChange(lIndex) > afThresholdPos(lIndex)) And afRelStrength(lIndex) > 0) Then
              If (afPriceChange(lIndex - 1) < afThresholdPos(lIndex - 1)) Then
                ' The signal value is the price change, which places the marker on this
                ' indicator's scale.
                oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lIndex, afPriceChange(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
              End If

            ElseIf ((afPriceChange(lIndex) < afThresholdNeg(lIndex)) And afRelStrength(lIndex) < 0) Then
              ' Strict comparison, so a previous bar sitting exactly on the lower band does not
              ' allow a sell.
              If (afPriceChange(lIndex - 1) > afThresholdNeg(lIndex - 1)) Then
                oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lIndex, afPriceChange(lIndex), enuPCDChartZone.enuChartZoneSystemPlot)
              End If


            End If

          Next lIndex

          ' Plot Lines, Scale, and Header
          If bPlot Then
            lIndex1 = GetStartIndex(afPriceChange)
            ' Create Scale

            afTempfMin = oIndicators.indMinArray(lStartRec, lNumrec, afTempfMin, afPriceChange)
            afTempfMin = oIndicators.indMinArray(lStartRec, lNumrec, afTempfMin, afThresholdNeg)
            afTempfMin = oIndicators.indMinArray(lStartRec, lNumrec, afTempfMin, afRelStrength)
            ' The scale is derived from the price change, band and index series.
            afTempfMax = oIndicators.indMaxArray(lStartRec, lNumrec, afTempfMax, afPriceChange)
            afTempfMax = oIndicators.indMaxArray(lStartRec, lNumrec, afTempfMax, afThresholdPos)
            afTempfMax = oIndicators.indMaxArray(lStartRec, lNumrec, afTempfMax, afRelStrength)

            oPlot.PlotFullScaleAuto(afTempfMin, afTempfMax)

            ' Plot the threshold bounds and the relative strength indicator
            oPlot.PlotFullIndicator(lStartRec + lIndex1, lEndRec, afThresholdPos, manLineColor(0), manLineStyle(0), manLineWidth(0), afTempfMin, afTempfMax)
            oPlot.PlotFullIndicator(lStartRec + lIndex1, lEndRec, afRelStrength, manLineColor(1), manLineStyle(1), manLineWidth(1), afTempfMin, afTempfMax)
            ' Plot Price Move
            oPlot.PlotFullIndicator(lStartRec + lIndex1, lEndRec, afPriceChange, manLineColor(2), manLineStyle(2), manLineWidth(2), afTempfMin, afTempfMax)
            oPlot.PlotFullIndicator(lStartRec + lIndex1, lEndRec, afThresholdNeg, manLineColor(3), manLineStyle(3), manLineWidth(3), afTempfMin, afTempfMax)
            ' Plot Signals
            oPlot.PlotFullSignals(oSignals, afTempfMin, afTempfMax)
          End If
        End If
      End If
    End If
  End Sub


End Class
