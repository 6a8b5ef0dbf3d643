Imports EldeLin
Imports OSUtility
Imports System.Runtime.InteropServices

''' <summary>
''' Band around an exponential moving average of the close, at ±deviations × the standard error of a
''' regression of the close. It signals when price re-enters the band after piercing it.
''' </summary>
Public Class CSystemKBAND
  Inherits EldeLin.CSystemBase

  ''' <summary>
  ''' Names the system, its lines and its parameters for the host, in the order the code reads
  ''' manLine*(0..2) and mafParamValue(0..2).
  ''' </summary>
  Public Sub New()
    InitializeSystem(enuSystemClass.enuSystemClassTrend)
    InitializeDescription("Kirshenbaum Band", "KBAND", "Re-entry into a band of standard errors around an EMA")
    InitializeDisplaySettings(3, New String() {"EMA", "Upper Band", "Lower Band"})
    InitializeParameters(3, New String() {"MA Periods", "Deviations", "Standard Error Periods"}, _
        New enuParamType() {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger}, _
        New Single() {20, 2, 20})
  End Sub

#Region " Private Const "

#End Region ' Private Const

#Region " System Parameters "

  Public Overrides ReadOnly Property AdvisorText() As String
    Get
      Dim sAdvisorText As String = Nothing
      Dim sProcName As String = String.Empty

      Try
        sAdvisorText = "a Kirshenbaum Band"

      Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
        modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

      End Try

      AdvisorText = sAdvisorText
    End Get
  End Property

#End Region ' System Parameters

#Region " CreateSignals / CreatePlot "

  Public Overrides Function WarmupPeriod(ByRef afMaxParm() As Single) As Integer
    ' Returns For function
    '  >=0 - valid
    '  Neg - error

    '##MODULEID="SBIUTs"
    '##ENDCODE
    Dim nWarmupPeriod As Integer
    Dim sProcName As String = String.Empty

    Try
      ' Warmup is the larger of the MA period (param 0) and the standard error period (param 2).
      ' Param 1 is a multiplier, not a period. Example: 20 and 30 give 30.
      If afMaxParm(0) >= afMaxParm(2) Then
        nWarmupPeriod = CInt(afMaxParm(0))
      Else
        nWarmupPeriod = CInt(afMaxParm(2))
      End If

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try

    WarmupPeriod = nWarmupPeriod

    '##MODULEID="SBIUTe"
  End Function

  Public Overrides Sub CreateSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase)
    '##MODULEID="SBIUSs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, Nothing, False)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try


    '##MODULEID="SBIUSe"
  End Sub

  Public Overrides Sub CreatePlot(oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase)
    ' Plot Indicators used by the system
    ' Standard params for indicator functions are always 
    ' (ByVal lStart,ByVal lPeriod, ByRef afIn(), ByRef afOut())

    '##MODULEID="SBIUPs"
    '##ENDCODE
    Dim sProcName As String = String.Empty

    Try
      RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, True)

    Catch Exc As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
      modOTError.LogError(Exc, Err.Number, Err.Description, Exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)

    End Try


    '##MODULEID="SBIUPe"
  End Sub

#End Region ' CreateSignals / CreatePlot


  Private Sub RunSignals(lStartRec As Integer, lEndRec As Integer, oDP As CNSDPBase, oSignals As CSignalsBase, oIndicators As CIndicatorLibBase, oPlot As CSystemPlotBase, bPlot As Boolean)

    ' define some arrays
    Dim afArr() As Single
    Dim afStdErr() As Single
    Dim afUpper() As Single
    Dim afLower() As Single

    ' Declare Other Variables
    Dim lIndex As Integer
    Dim lNumRec As Integer
    Dim nMAPeriods As Integer
    Dim fDeviations As Single
    Dim nSDPeriod As Integer

    ' Use GET methods to lookup the values entered by the user
    nMAPeriods = CInt(mafParamValue(0))
    fDeviations = mafParamValue(1)
    ' Parameter order: 0 MA period, 1 deviations multiplier, 2 standard error period.
    nSDPeriod = CInt(mafParamValue(2))

    ' Calculate lNumRec
    lNumRec = lEndRec - lStartRec + 1

    ' Check lNumRec and Criteria Array for improper values
    If lNumRec <= 0 Or nMAPeriods < 1 Then ' 11-02-2004

    ElseIf lEndRec < 0 Or lStartRec < 0 Or lEndRec < lStartRec Then

    Else
      ' Calculate Indicator
      ' Here we see the input and output parameters for our functions now become specific.
      ' Our indicator functions, written in the CIndicatorLib class have been coded to use
      ' the client Data Provider's arrays directly. So here we are calling a function that
      ' uses .ArrHigh, .ArrLow, .ArrClose and so forth.

      If oIndicators.indExpMovAvg(lStartRec, lNumRec, oDP.ArrClose, nMAPeriods, afArr) Then

        ' Calculate Standard Error
        If oIndicators.indStdErrReg(lStartRec, lNumRec, oDP.ArrClose, nSDPeriod, afStdErr) Then
          ' afUpper and afLower are allocated inside this call through ByRef. They must not be
          ' plotted before it.
          GenerateSignalsKBAND(lStartRec, lEndRec, nMAPeriods, fDeviations, oDP.ArrHigh, oDP.ArrLow, afArr, afStdErr, afUpper, afLower, oSignals)

          ' Plot Arrays Full Record
          If bPlot Then
            ' Plot Price and Indicator
            lIndex = GetStartIndex(afArr)
            oPlot.PlotPriceIndicator(lStartRec + lIndex, lEndRec, afArr, manLineColor(0), manLineStyle(0), manLineWidth(0))

            ' Plot Upper
            lIndex = GetStartIndex(afUpper)
            oPlot.PlotPriceIndicator(lStartRec + lIndex, lEndRec, afUpper, manLineColor(1), manLineStyle(1), manLineWidth(1))
            ' Plot Lower
            lIndex = GetStartIndex(afLower)
            oPlot.PlotPriceIndicator(lStartRec + lIndex, lEndRec, afLower, manLineColor(2), manLineStyle(2), manLineWidth(2))
          End If
        End If
      End If
    End If

  End Sub


  ''' <summary>
  ''' afDest1 is the midline, afDest2 the standard error, afDest3 the upper band and afDest4 the
  ''' lower band. lPeriods is the MA period only.
  ''' </summary>
  Private Shared Sub GenerateSignalsKBAND(lStartRec As Integer, lEndRec As Integer, lPeriods As Integer, fDeviations As Single,
                                       afHigh() As Single, afLow() As Single,
                                       ByRef afDest1() As Single, ByRef afDest2() As Single, ByRef afDest3() As Single, ByRef afDest4() As Single,
                                       oSignals As CSignalsBase)
    Dim lIndex As Integer
    Dim bLookSell As Boolean
    Dim bLookBuy As Boolean

    ' ReDim discards any earlier contents. Both bands are sized lEndRec + 1.
    ReDim afDest3(lEndRec)
    ReDim afDest4(lEndRec)

    ' Single.MinValue marks "no value". Example: lStartRec 0 and period 20 mark indexes 0 to 18.
    For lIndex = 0 To lEndRec
      If lIndex < lStartRec + lPeriods - 1 Then
        afDest3(lIndex) = System.Single.MinValue
        afDest4(lIndex) = System.Single.MinValue
      Else
        Exit For
      End If
    Next

    For lIndex = (lStartRec + lPeriods - 1) To lEndRec
      ' A missing midline or standard error leaves that bar's bands missing too.
      If afDest2(lIndex) = System.Single.MinValue Or afDest1(lIndex) = System.Single.MinValue Then
        afDest3(lIndex) = System.Single.MinValue
        afDest4(lIndex) = System.Single.MinValue
      Else
        ' Example: midline 100, standard error 2 and deviations 2 give bands of 104 and 96.
        afDest3(lIndex) = afDest1(lIndex) + fDeviations * afDest2(lIndex)
        afDest4(lIndex) = afDest1(lIndex) - fDeviations * afDest2(lIndex)
      End If
    Next lIndex

    ' Finds the first bar with a lower band. If none is found, lIndex ends at lEndRec + 1 and the
    ' signal loop does not run.
    For lIndex = lStartRec + lPeriods To lEndRec
      If afDest4(lIndex) <> System.Single.MinValue Then
        Exit For
      End If
    Next

    ' Continues from the bar found above.
    For lIndex = lIndex To lEndRec
      ' Flags stay armed until a reversal clears them. Both can be armed at once.
      If afHigh(lIndex) > afDest3(lIndex) Then bLookSell = True
      If afLow(lIndex) < afDest4(lIndex) Then bLookBuy = True

      ' A bar whose low pierces the band cannot also close the reversal, so re-entry comes on a
      ' later bar. ElseIf allows at most one signal per bar, with buy checked first.
      If bLookBuy = True And afLow(lIndex) > afDest4(lIndex) Then
        ' Reversal - this is the buy
        oSignals.AddSignalToPlot(enuSignals.enuSignalsLong, lIndex, afDest4(lIndex), enuPCDChartZone.enuChartZonePricePlot)
        bLookBuy = False
      ElseIf bLookSell = True And afHigh(lIndex) < afDest3(lIndex) Then
        ' Reversal - this is the sell
        oSignals.AddSignalToPlot(enuSignals.enuSignalsShort, lIndex, afDest3(lIndex), enuPCDChartZone.enuChartZonePricePlot)
        bLookSell = False
      End If
    Next

  End Sub

End Class
