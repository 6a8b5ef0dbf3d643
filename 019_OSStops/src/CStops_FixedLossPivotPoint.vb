' Implements a stop-loss exit whose level is the last pivot low (long) or pivot high (short) found
' before entry, moved away from price by a cushion in points, percent, ATR multiples or pips.
' GetStop computes that level and is shared by CalculateExit, which scans bars from entry for the
' first crossing, and by Plot, which draws the pivot and stop segments for each trade.
' CalculateParam works the other way round: from a requested stop level it picks a pivot and
' rewrites the cushion parameter. All methods share the inherited parameter array (cushion, ATR
' periods, max bars) plus the unit and term fields, and CalculateParam may overwrite both the
' cushion and the unit.
Imports EldeLin
Imports System.Runtime.InteropServices


Public Class CStops_FixedLossPivotPoint
  Inherits CStopBase

    Public Sub New()
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, enuTerm.enuTermMedium, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Fixed Loss Pivot Point", "FLPP", "Exits when price falls through the last pivot point before entry less a cushion.")
        MyBase.InitializeDisplaySettings(2, New String() {"Stop Level", "Pivot"}, New System.Drawing.Color() {System.Drawing.Color.Red, System.Drawing.Color.DarkGray}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleDot}, New Short() {1, 1})
        MyBase.InitializeParameters(3, New String() {"Cushion", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {0.5F, 14, 0})
    End Sub

  ''' <summary>
  ''' Text is built from the term and unit fields with the cushion printed as stored; if the native
  ''' filter accepts an exception it is logged and the property returns its default value.
  ''' </summary>
  Public Overrides ReadOnly Property Summary() As String
    Get
      Dim sNativeInfo As String = String.Empty

      Try
        Dim sSummary As String

        Dim sMRT As String
        Select Case mnTerm
          Case enuTerm.enuTermShort
            sMRT = "short Term"
          Case enuTerm.enuTermMedium
            sMRT = "medium Term"
          Case enuTerm.enuTermLong
            sMRT = "long Term"
          Case Else
            sMRT = "? term"
        End Select

        Select Case mnUnit
          Case enuPriceUnit.enuPriceUnitPoints
            sSummary = "Fixed Loss Pivot Point (" & sMRT & ") with a cushion of " & mafParamValue(0).ToString & " points."
          Case enuPriceUnit.enuPriceUnitPercent
            sSummary = "Fixed Loss Pivot Point (" & sMRT & ") with a cushion of " & mafParamValue(0).ToString & " percent."
          Case enuPriceUnit.enuPriceUnitATR
            sSummary = "Fixed Loss Pivot Point (" & sMRT & ") with a cushion of " & mafParamValue(0).ToString & " ATR."
          Case enuPriceUnit.enuPriceUnitPip
            sSummary = "Fixed Loss Pivot Point (" & sMRT & ") with a cushion of " & mafParamValue(0).ToString & " PIPs."
          Case Else
            ' An unknown unit still yields a summary, just without a unit word.
            Debug.Assert(False, "")
            sSummary = "Fixed Loss Pivot Point (" & sMRT & ") with a cushion of " & mafParamValue(0).ToString & "."
        End Select

        Summary = sSummary

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try

    End Get
  End Property

  ''' <summary>
  ''' On input tExitInfo.nExitBar is the current exit bar and serves as the upper search bound; it
  ''' is only replaced when the stop is crossed on or before that bar.
  ''' </summary>
  Public Overrides Sub CalculateExit(ByVal bLong As Boolean, _
                            ByVal oDP As CNSDPBase, _
                            ByVal oIndicators As CIndicatorLibBase, _
                            ByVal lEntryRec As Int32, _
                            ByVal fEntryValue As Single, _
                            ByVal bCloseThruStop As Boolean, _
                            ByVal anLongAdvisor() As Int16, _
                            ByVal anShortAdvisor() As Int16, _
                            ByRef tExitInfo As INSStops.TypeExitInfo)

    Dim sNativeInfo As String = String.Empty

    Try
      ' The entry calculation options and GetStop read the bar before entry, so entry bar 0 or
      ' lower leaves tExitInfo untouched.
      If lEntryRec <= 0 Then Exit Sub
      ' Parameter 1 is the ATR period; only the ATR unit needs it positive.
      If mafParamValue(1) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
        Exit Sub
      End If

      'the stop value in case of "next bar open" is the open!!!
      Select Case mnEntryCalcOption
        ' The chosen option replaces the passed entry value, which matters for the percent cushion
        ' and for the 1% ATR fallback in GetStop.
        Case INSStops.enuEntryCalcOptions.enuOpen
          fEntryValue = oDP.Open(lEntryRec)

        Case INSStops.enuEntryCalcOptions.enuClose
          fEntryValue = oDP.Close(lEntryRec - 1)

        Case INSStops.enuEntryCalcOptions.enuHighLow
          If bLong Then
            fEntryValue = oDP.Low(lEntryRec - 1)
          Else
            fEntryValue = oDP.High(lEntryRec - 1)
          End If

        Case INSStops.enuEntryCalcOptions.enuEntry
          'no need to do anything it's given

        Case Else
          Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
      End Select


      Dim lTmp As Int32
      Dim fTmp1 As Single
      Dim bOK As Boolean

      'activation
      tExitInfo.bActive = True

      ' bActive is set before the lookup, so it stays true even when no pivot exists; the pivot
      ' bar and price outputs are not needed here.
      tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue, lTmp, fTmp1, bOK)

      ' The stop is fixed: the next level always equals the current one.
      tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel
      ' Without a pivot GetStop returns 0, so both levels are left at 0 and no bars are scanned.
      If Not bOK Then Exit Sub

      Dim lBar As Int32
      Dim lSearchEndBar As Int32

      'Work out the ending bar for check (could end early due to maxbars)
      If mafParamValue(2) > 0 Then
        ' Example: entry 100, max bars 10, exit bar 130 gives a search end of 110; with exit bar
        ' 105 the end stays 105.
        If (lEntryRec + mafParamValue(2)) < tExitInfo.nExitBar Then
          lSearchEndBar = lEntryRec + CInt(mafParamValue(2))
        Else
          lSearchEndBar = tExitInfo.nExitBar
        End If
      Else
        lSearchEndBar = tExitInfo.nExitBar
      End If

      Dim afHighArray() As Single
      Dim afLowArray() As Single

      ' With close-through, both arrays hold closes, so a long stop fires only on a close at or
      ' below the level.
      If bCloseThruStop Then
        'Use CLOSES only...
        afHighArray = oDP.ArrClose()
        afLowArray = oDP.ArrClose()
      Else
        'Use HIGHS/LOWS ...
        afHighArray = oDP.ArrHigh()
        afLowArray = oDP.ArrLow()
      End If

      If bLong = True Then
        ' The range includes the entry bar itself and the first crossing wins; if none occurs,
        ' nExitBar and nSigExit keep their incoming values.
        For lBar = lEntryRec To lSearchEndBar
          '******************************************
          ' NB - we drop out as soon as one is hit,
          '******************************************
          If afLowArray(lBar) <= tExitInfo.fCurrentLossLevel Then
            tExitInfo.nExitBar = lBar
            tExitInfo.nSigExit = enuStops.enuStopLossPivot
            Exit For
          End If
        Next lBar

      Else
        For lBar = lEntryRec To lSearchEndBar
          '******************************************
          ' NB - we drop out as soon as one is hit,
          '******************************************
          If afHighArray(lBar) >= tExitInfo.fCurrentLossLevel Then
            tExitInfo.nExitBar = lBar
            tExitInfo.nSigExit = enuStops.enuStopLossPivot
            Exit For
          End If

        Next lBar
      End If

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Needs a requested stop above zero on the loss side of entry (long at or below entry, short at
  ''' or above). fStopLevel is ByRef and may be moved onto a pivot, and only the cushion parameter
  ''' (index 0) is rewritten.
  ''' </summary>
  Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, _
                                      ByRef fStopLevel As Single, _
                                      ByVal oDP As CNSDPBase, _
                                      ByVal oIndicators As CIndicatorLibBase, _
                                      ByVal lEntryRec As Int32, _
                                      ByVal lEndRec As Int32, _
                                      ByVal bLong As Boolean)

    Dim sNativeInfo As String = String.Empty

    Try
      'for LT MSE
      If fStopLevel <= 0 Then Exit Sub
      If bLong And (fStopLevel > fEntryValue) Then Exit Sub
      If (Not bLong) And (fStopLevel < fEntryValue) Then Exit Sub

      'get all pivot points
      Dim oCalc As CCalculationsBase

      Dim lPPRec, lTmp As Int32
      Dim fPPValue, fDiff As Single
      Dim bFound As Boolean = False

      Dim afTmp(0) As Single

      ' Same pivot calculation as GetStop; row 1 is read for longs and row 0 for shorts, and a
      ' negative result ends the method with nothing changed.
      oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, afTmp)

      ' The search starts at the entry bar, not the bar before as in GetStop, and each found pivot
      ' bar is fed back as the next lookup bar.
      lTmp = lEntryRec
      Do While bFound = False
        lPPRec = oCalc.IntegerData(IIf(bLong, 1, 0), lTmp)
        If lPPRec < 0 Then Exit Sub

        If bLong Then
          fPPValue = oDP.Low(lPPRec)
          ' fDiff is how far the pivot sits beyond the requested stop on the profit side and
          ' becomes the cushion; e.g. long stop 95 with pivot low 97 gives 2.
          fDiff = fPPValue - fStopLevel
        Else
          fPPValue = oDP.High(lPPRec)
          fDiff = fStopLevel - fPPValue
        End If
        ' Here the pivot is beyond the requested stop, so the stop snaps to the pivot, capped at
        ' entry, and the search ends. Example: long entry 100, stop 95, pivot 93 gives stop 93 and
        ' cushion 0.
        If fDiff < 0 Then
          'the pivot point is farther away from entry, so we try out the next one
          'if none is found in the entire data range the function is exit earlier
          'due to lPPRec < 0
          fStopLevel = IIf(bLong, Math.Min(fEntryValue, fPPValue), Math.Max(fEntryValue, fPPValue))
          If bLong Then
            fDiff = IIf(fEntryValue < fPPValue, fPPValue - fEntryValue, 0)
          Else
            fDiff = IIf(fEntryValue > fPPValue, fEntryValue - fPPValue, 0)
          End If
          bFound = True
        Else
          'pivot point found
          bFound = IIf(bLong, IIf(fPPValue - fDiff < fEntryValue, True, False), IIf(fPPValue + fDiff > fEntryValue, True, False))
        End If
        lTmp = lPPRec
      Loop

      'change the unit in case we are at the early bars
      If (lEntryRec - CInt(mafParamValue(1))) < 0 Then
        mnUnit = enuPriceUnit.enuPriceUnitPoints
      End If

      Dim fATR As Single
      If mnUnit = enuPriceUnit.enuPriceUnitATR And (lEntryRec - CInt(mafParamValue(1))) >= 0 Then
        fATR = oDP.ATREx(lEntryRec, mafParamValue(1))
        ' A non-finite or non-positive ATR leaves the cushion unchanged. Example: fDiff 2 with ATR
        ' 1.6 gives 1.25.
        If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
          mafParamValue(0) = Math.Round(fDiff / fATR, 2)
        End If
      ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
        ' Example: fDiff 2 with entry 100 gives a 2 percent cushion.
        mafParamValue(0) = Math.Round(100 * fDiff / fEntryValue, 2)
      ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
        ' Pip units apply only to forex symbols; other symbol types fall through to points,
        ' matching GetStop.
        mafParamValue(0) = CSng(Math.Round(fDiff, 2)) / CSng(oDP.ProfitData.Pip)
      Else
        mafParamValue(0) = Math.Round(fDiff, 2)
      End If

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the stop rounded to tick size and reports the pivot bar and price through nPP and fPP.
  ''' When no pivot exists, bOK stays false and the return value is 0. Example: long, pivot low
  ''' 50.00, cushion 0.5 ATR with ATR 1.2 gives 49.40 before tick rounding.
  ''' </summary>
  Private Function GetStop(ByVal oDP As CNSDPBase, _
                           ByVal oIndicators As CIndicatorLibBase, _
                           ByVal bLong As Boolean, _
                           ByVal lEntryRec As Int32, _
                           ByVal fEntryValue As Single, _
                           ByRef nPP As Int32, _
                           ByRef fPP As Single, _
                           ByRef bOK As Boolean) As Single

    'Get pivot point
    bOK = False

    Dim oCalc As CCalculationsBase

    'setting the array to 0 size will cause in CNSDP.GetCalculation
    'the Indicator being processed fully and not for a given instance
    'e.g. PC -2 (short term), meanng the indicator is (re-)processed for the data
    'range to run the backtest - see GetCalculation for the Details
    'its all to save code writing to enhance the performance

    Dim afTmp(0) As Single

    ' The pivot is looked up at the bar before entry, so a pivot formed on the entry bar itself is
    ' not used.
    oCalc = CType(oDP, COTDPBase).GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, afTmp)

    'we use the last entry
    nPP = oCalc.IntegerData(IIf(bLong, 1, 0), lEntryRec - 1)
    If nPP >= 0 Then
      bOK = True

      Dim fATR As Single
      Dim fCushion As Single

      If mnUnit = enuPriceUnit.enuPriceUnitATR Then
        ' ATR is measured at the bar before entry, whereas CalculateParam uses the entry bar.
        fATR = oDP.ATREx(lEntryRec - 1, mafParamValue(1))
        If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
          fCushion = mafParamValue(0) * fATR
        Else
          ' An out-of-range or non-positive ATR falls back to a cushion of 1% of the entry value.
          fCushion = fEntryValue * 0.01F
        End If
      ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
        fCushion = fEntryValue * mafParamValue(0) / 100
      ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip AndAlso oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
        fCushion = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
      Else
        ' Points, or pip units on a non-forex symbol, use the cushion as a raw price distance.
        fCushion = mafParamValue(0)
      End If

      If bLong Then
        fPP = oDP.Low(nPP)
        GetStop = CStopBase.RoundLevel((fPP - fCushion), oDP.TickSize)
      Else
        fPP = oDP.High(nPP)
        GetStop = CStopBase.RoundLevel((fPP + fCushion), oDP.TickSize)
      End If

    End If

    Exit Function

  End Function

  ''' <summary>
  ''' Each trade from the signals is replayed with the same max-bars cap and entry value rules as
  ''' CalculateExit. Its segments are gathered into shared arrays and drawn in one multi-line call
  ''' over the whole data range.
  ''' </summary>
  Public Overrides Sub Plot(ByVal oDP As CNSDPBase, _
                   ByVal oSignals As CSignalsBase, _
                   ByVal oIndicators As CIndicatorLibBase, _
                   ByVal oPlot As CSystemPlotBase, _
                   ByVal anLongAdvisor() As Int16, _
                   ByVal anShortAdvisor() As Int16)

    Dim sNativeInfo As String = String.Empty

    Try
      If oDP.NumRec <= 0 Then
        Exit Sub
      End If

      ' Same ATR-period guard as CalculateExit, so no stop is drawn when it could not be computed.
      If mafParamValue(1) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
        Exit Sub
      End If

      Dim lTradeEntryRec, lTradeExitRec, lTradeNo, lQty As Int32
      Dim fEntryValue As Single
      Dim bIsLong As Boolean

      Dim fStopLevel As Single

      Dim bOK As Boolean

      Dim lPPRec As Int32
      Dim fPPValue As Single

      Dim aafStopVal()() As Single
      Dim aafStopBar()() As Single
      Dim alStopType() As Int32

      Dim anSignalArray() As Int16
      Dim lKey As Int32

      ' Trade 0 fetches the first trade; each later call passes the last trade number. The loop
      ' ends when no trade is returned or the entry bar is not positive.
      bOK = oSignals.GetNextTrade(0, lTradeEntryRec, lTradeExitRec, lTradeNo, lQty, fEntryValue, bIsLong)
      Do While bOK = True And lTradeEntryRec > 0
        If mafParamValue(2) > 0 Then
          ' Example: entry 200, max bars 5, exit 220 gives a plotted exit of 205.
          If lTradeExitRec > (lTradeEntryRec + mafParamValue(2)) Then
            lTradeExitRec = lTradeEntryRec + CInt(mafParamValue(2))
          End If
        End If

        Select Case mnEntryCalcOption
          Case INSStops.enuEntryCalcOptions.enuOpen
            fEntryValue = oDP.Open(lTradeEntryRec)

          Case INSStops.enuEntryCalcOptions.enuClose
            fEntryValue = oDP.Close(lTradeEntryRec - 1)

          Case INSStops.enuEntryCalcOptions.enuHighLow
            If bIsLong Then
              fEntryValue = oDP.Low(lTradeEntryRec - 1)
            Else
              fEntryValue = oDP.High(lTradeEntryRec - 1)
            End If

          Case INSStops.enuEntryCalcOptions.enuEntry
            'no need to do anything it's given

          Case Else
            Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
        End Select

        '****************************************************************
        ' Now some code to put the odd bits of data into seperate stops
        '****************************************************************
        fStopLevel = GetStop(oDP, oIndicators, bIsLong, lTradeEntryRec, fEntryValue, lPPRec, fPPValue, bOK)

        If bOK Then
          'plot pivot point line
          PlotLine(lPPRec, fPPValue, lTradeEntryRec, fStopLevel, 1, aafStopVal, aafStopBar, alStopType, anSignalArray, lKey)
          'plot stop line
          PlotLine(lTradeEntryRec, fStopLevel, lTradeExitRec, fStopLevel, 0, aafStopVal, aafStopBar, alStopType, anSignalArray, lKey)
        End If
        '****************************************************************

        bOK = oSignals.GetNextTrade(lTradeNo, lTradeEntryRec, lTradeExitRec, lTradeNo, lQty, fEntryValue, bIsLong)
      Loop

      '***********************************************************
      ' Ok so lets draw the stop line(s)
      PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, aafStopVal, aafStopBar, alStopType, anSignalArray, lKey, manLineColor, manLineStyle, manLineWidth)

    Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
      modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
    End Try

  End Sub


  ''' <summary>
  ''' Only the cushion (index 0) is adjustable, matching CalculateParam, which writes no other
  ''' parameter.
  ''' </summary>
  Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
    Get
      Dim sNativeInfo As String = String.Empty

      Try
        ParamAdjustable = (nParamIndex = 0)

      Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
        modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
      End Try

    End Get
  End Property

End Class
