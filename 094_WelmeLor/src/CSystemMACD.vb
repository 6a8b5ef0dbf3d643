Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

''' <summary>
''' Finds MACD swing highs and lows with a zigzag, then passes them to GenericDivergence to compare
''' against the close.
''' </summary>
Public Class CSystemMACD
  Inherits EldeLin.CSystemBase

  ''' <summary>
  ''' Names the system, its lines and its parameters for the host, in the order the code reads
  ''' manLine*(0..2) and mafParamValue(0..3). EMA Periods and Strength reach GenericDivergence as
  ''' its indicator and close slope tolerances, 0 like the other divergence systems' levels.
  ''' </summary>
  Public Sub New()
    InitializeSystem(enuSystemClass.enuSystemClassDivergence)
    InitializeDescription("MACD Divergence", "MACD", "Divergences between the close and the MACD")
    InitializeDisplaySettings(3, New String() {"MACD", "Connector", "Divergence"})
    InitializeParameters(4, New String() {"Fast Periods", "Slow Periods", "EMA Periods", "Strength"}, _
        New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat}, _
        New Single() {12, 26, 0, 0})
  End Sub

#Region " System Parameters "


#End Region ' System Parameters

#Region "Setup / CreateSignals / CreatePlot"

  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ' Returns For function
    '  >=0 - valid
    '  Neg - error

    '##MODULEID="STGWARs"
    '##ENDCODE
    Dim nWarmupPeriod As Integer
    Dim sProcName As String = String.Empty

    Try
      ' Warmup is the larger of the two MACD periods. The EMA period and strength (params 2 and 3)
      ' are not included.
      If afMaxParm(0) >= afMaxParm(1) Then
        nWarmupPeriod = CInt(afMaxParm(0))
      Else
        nWarmupPeriod = CInt(afMaxParm(1))
      End If

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    WarmupPeriod = nWarmupPeriod

    '##MODULEID="STGWARe"
  End Function

  Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
    '##MODULEID="STGWSIGSs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try


    '##MODULEID="STGWSIGSe"
  End Sub


  Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    ' Plot Indicators used by the system
    ' Standard params for indicator functions are always 
    ' (ByVal lStart,ByVal lPeriod, ByRef afIn(), ByRef afOut())

    '##MODULEID="STGWPLOTs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try


    '##MODULEID="STGWPLOTe"
  End Sub

#End Region

  Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

    ' Declare Other Variables
    Dim lNumRec As Integer
    Dim lStart As Integer

    Dim nStartPeriod As Integer
    Dim nEndPeriod As Integer
    Dim nEMAPeriod As Integer

    Dim nStrength As Integer

    Dim afTempMACD() As Single
    Dim afMACDHigh() As Integer, afMACDLow() As Integer

    ' Define TempArrays
    Dim afTempf(3) As Single
    Dim afTempfTS(3) As String

    Dim fMIN As Single, fMAX As Single

    ' Max nStrength
    Dim fAutoMaxStrength As Single

    ' Use GET methods to lookup the values entered by the user
    nStartPeriod = CInt(mafParamValue(0))
    nEndPeriod = CInt(mafParamValue(1))
    nEMAPeriod = CInt(mafParamValue(2))
    nStrength = CInt(mafParamValue(3))

    ' Calculate lNumRec
    lNumRec = lEndRec - lStartRec + 1
    ' Fixed reversal amount passed to the zigzag. The user's strength parameter goes to
    ' GenericDivergence instead.
    fAutoMaxStrength = 25.0

    ' Check lNumRec and Criteria Array for improper values
    If lNumRec <= 0 Or nStartPeriod < 1 Or nEndPeriod < 1 Then ' 11-02-2004

    ElseIf lEndRec < 0 Or lStartRec < 0 Or lEndRec < lStartRec Then

    Else


      ' Calculate Indicator
      If oIndicators.indMACD(0, lEndRec + 1, oDP.ArrClose, nStartPeriod, nEndPeriod, afTempMACD) Then
        ' get the high and lows
        If oIndicators.indZigZagOld(0, lEndRec + 1, afTempMACD, afTempMACD, fAutoMaxStrength, afMACDHigh, afMACDLow) Then
          ' CHANGE TO GENERIC .. 7/25/2004
          GenericDivergence(lStartRec, lEndRec, nEMAPeriod, nStrength, afMACDHigh, afMACDLow, oDP.ArrClose, afTempMACD, bPlot, afTempMACD, afTempMACD, manLineColor, manLineStyle, manLineWidth, 1, oDP, oSignals, oPlot)

          If bPlot Then

            ' Define Min and Max of Full Indicator
            lStart = GetStartIndex(afTempMACD)
            ' The minimum starts at the offset from GetStartIndex, so earlier entries do not set
            ' the floor of the scale.
            fMIN = oIndicators.indMin(lStartRec + lStart, lNumRec - lStart, afTempMACD)
            fMAX = oIndicators.indMax(lStartRec, lNumRec, afTempMACD)

            ' Plot Scale For Indicators 12-06-2002
            afTempf(0) = fMIN
            ' Ticks at the minimum and maximum are drawn with empty labels.
            afTempfTS(0) = ""
            afTempf(1) = fMAX
            afTempfTS(1) = ""
            oPlot.PlotFullScaleCustom(2, afTempf, afTempfTS, afTempMACD, afTempMACD, True, oPlot.Palette(enuPCDPalette.enuPalScale))

            oPlot.PlotFullIndicator(lStartRec + lStart, lEndRec, afTempMACD, manLineColor(0), manLineStyle(0), manLineWidth(0), afTempMACD, afTempMACD)

            ' Plot Signals
            oPlot.PlotFullSignals(oSignals, afTempMACD, afTempMACD)
          End If
        End If
      End If
    End If
  End Sub


End Class
