' Implements a fixed-distance protective stop: the level sits a set distance from the entry price
' and never moves during the trade. The distance can be measured in points, percent, PIPs or
' multiples of ATR. GetStop turns parameter 0 into a price level. CalculateExitEx places that
' level and scans forward for the first bar that touches it. CalculateParamEx runs the conversion
' backwards to derive parameter 0 from a given stop level, and PlotEx draws the level across each
' trade. All three Ex routines resolve the entry price the same way from mnEntryCalcOption and
' share mafParamValue, indexed 0 stop size, 1 ATR periods, 2 max bars, while the public overrides
' only wrap them with error logging.
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports EldeLin

Public Class CStops_FixedLoss
    Inherits CStopBase

    Public Sub New()
        ' The default unit is ATR, and the entry price comes straight from the caller (enuEntry);
        ' the remaining flags are passed to the base class as they stand.
        MyBase.InitializeStop(False, True, enuPriceUnit.enuPriceUnitATR, True, True, False, INSStops.enuEntryCalcOptions.enuEntry, False)
        MyBase.InitializeDescription("Fixed Loss Stop", "FL", "Exits when price moves against the trade by a fixed distance from the entry price.")
        ' Declares one plotted line, red, solid, width 1, which PlotEx refers to as style index 0.
        MyBase.InitializeDisplaySettings(1, New String() {"Stop Level"}, New System.Drawing.Color() {System.Drawing.Color.Red}, New enuLineStyle() {enuLineStyle.enuLineStyleSolid}, New Short() {1})
        ' The order here fixes the indexes used everywhere below: 0 stop size, 1 ATR periods, 2
        ' max bars. Max Bars defaults to 0, which disables the bar cap because every check on it
        ' requires a value above zero.
        MyBase.InitializeParameters(3, New String() {"Stop", "ATR Periods", "Max Bars"}, New enuParamType() {enuParamType.enuParamTypeFloat, enuParamType.enuParamTypePeriod, enuParamType.enuParamTypeInteger}, New Single() {2, 14, 0})
    End Sub

    Public Overrides ReadOnly Property Summary() As String
        Get
            Const cFncName As String = "CStops_FixedLoss.Summary"
            Dim sSummary As String 'Return value
            Dim sNativeErrInfo As String = String.Empty

            ' Only the unit word depends on mnUnit; the number is parameter 0 as stored, so an ATR
            ' stop of 2 reads "Fixed Loss Stop with a stop of 2 ATR."
            Try
                'Make readable description
                Select Case mnUnit
                    Case enuPriceUnit.enuPriceUnitPoints
                        sSummary = "Fixed Loss Stop with a stop of " & mafParamValue(0).ToString & " points."
                    Case enuPriceUnit.enuPriceUnitPercent
                        sSummary = "Fixed Loss Stop with a stop of " & mafParamValue(0).ToString & " percent."
                    Case enuPriceUnit.enuPriceUnitATR
                        sSummary = "Fixed Loss Stop with a stop of " & mafParamValue(0).ToString & " ATR."
                    Case enuPriceUnit.enuPriceUnitPip
                        sSummary = "Fixed Loss Stop with a stop of " & mafParamValue(0).ToString & " PIPs."
                    ' An unknown unit asserts in debug builds and still yields a summary, just
                    ' without a unit word.
                    Case Else
                        Debug.Assert(False, "")
                        sSummary = "Fixed Loss Stop with a stop of " & mafParamValue(0).ToString & "."
                End Select

            Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
                'Log errors, adding on any info returned from native filter
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try

            Summary = sSummary
        End Get
    End Property

    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
        Const cFncName As String = "CStops_FixedLoss.CalculateExit"
        Dim sNativeErrInfo As String = String.Empty

        ' The When filter runs FilterNativeException before the stack unwinds, so it can capture
        ' native exception data into sNativeErrInfo; exceptions for which it returns False are not
        ' caught here and pass on to the caller.
        Try
            CalculateExitEx(bLong, oDP, oIndicators, lEntryRec, fEntryValue, bCloseThruStop, anLongAdvisor, anShortAdvisor, tExitInfo)

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try

    End Sub

    Public Overrides Sub CalculateParam(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
        Const cFncName As String = "CStops_FixedLoss.CalculateParam"
        Dim sNativeErrInfo As String = String.Empty

        Try
            ' Same wrapper pattern as CalculateExit; fStopLevel is ByRef, but CalculateParamEx
            ' only reads it and writes its result into parameter 0.
            CalculateParamEx(fEntryValue, fStopLevel, oDP, oIndicators, lEntryRec, lEndRec, bLong)

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Converts parameter 0 into a price distance for the active unit, subtracts it from the entry
    ''' for longs or adds it for shorts, then rounds through RoundLevel with the tick size. Example:
    ''' ATR unit, parameter 0 = 2, ATR 1.5, entry 100, long gives a distance of 3 and a level of 97
    ''' before rounding.
    ''' </summary>
    Private Function GetStop(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal bLong As Boolean, ByVal lEntryRec As Integer, ByVal fEntryValue As Single) As Single
        Const cFncName As String = "CStops_FixedLoss.GetStop"
        Dim sStop As Single

        Dim fATR As Single
        Dim fStopSize As Single

        If mnUnit = enuPriceUnit.enuPriceUnitATR Then
            'Get ATR
            fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
            ' An ATR outside ±1E38 or not above zero is treated as unusable, and the distance
            ' falls back to 1 percent of entry, e.g. 1.0 for an entry of 100, whatever parameter 0
            ' says.
            If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                fStopSize = mafParamValue(0) * fATR
            Else
                fStopSize = fEntryValue * 0.01F
            End If
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
            ' Example: entry 50 with parameter 0 = 2 gives a distance of 1.0, so a long stop at 49
            ' and a short stop at 51.
            fStopSize = fEntryValue * mafParamValue(0) / 100
        ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip Then
            If oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                ' The PIP distance is parameter 0 times the symbol's pip size from ProfitData.
                fStopSize = mafParamValue(0) * CSng(oDP.ProfitData.Pip)
            Else
                Debug.Assert(False, "How did PIPs get to be a price unit for a non FX pair?")
                ' A non-forex symbol asserts in debug builds and treats parameter 0 as a raw price
                ' distance, the same as points.
                fStopSize = mafParamValue(0)
            End If
        Else
            ' Points, and any other unit, use parameter 0 directly as the price distance.
            fStopSize = mafParamValue(0)
        End If

        'Calculate stop
        sStop = RoundLevel(fEntryValue + CSng(IIf(bLong, -fStopSize, fStopSize)), oDP.TickSize)
        'Return stop
        GetStop = sStop
    End Function

    ''' <summary>
    ''' Passes Nothing for all point arrays, so the result is only drawn onto oPlot.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short)
        'Wrapper for PlotEx to obey interface
        Const cFncName As String = "CStops_FixedLoss.Plot"
        Dim sNativeErrInfo As String = String.Empty

        Try
            PlotEx(oDP, oSignals, oIndicators, oPlot, anLongAdvisor, anShortAdvisor, False, False, Nothing, Nothing, Nothing, Nothing)

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs PlotEx without a plot object, so the segments are only collected into the ByRef arrays
    ''' and their count returned.
    ''' </summary>
    Public Overrides Function GetPlotInfo(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
        Const cFncName As String = "CStops_FixedLoss.GetPlotInfo"
        Dim nNumUsedArrays As Integer
        Dim sNativeErrInfo As String = String.Empty

        Try
            nNumUsedArrays = PlotEx(oDP, oSignals, oIndicators, Nothing, anLongAdvisor, anShortAdvisor, False, False, afX, afY, anStyleIndex, anNumPoints)

            GetPlotInfo = nNumUsedArrays

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Only parameter 0, the stop size, reports as adjustable; this matches CalculateParamEx, which
    ''' writes only index 0.
    ''' </summary>
    Public Overrides ReadOnly Property ParamAdjustable(ByVal nParamIndex As Integer) As Boolean
        Get
            Const cFncName As String = "CStops_FixedLoss.ParamAdjustable"
            Dim bAdjustable As Boolean
            Dim sNativeErrInfo As String = String.Empty

            Try
                bAdjustable = nParamIndex = 0

                ParamAdjustable = bAdjustable

            Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
                'Log errors, adding on any info returned from native filter
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
            End Try
        End Get
    End Property

#Region " Testable (over-rideable property) Methods "

#If DEBUG Then
    ''' <summary>
    ''' Public in DEBUG builds and Private otherwise. Places the fixed stop, then scans bars from
    ''' entry up to the cap and records the first bar that crosses the stop. If no bar crosses,
    ''' nExitBar and nSigExit keep what the caller passed in, although bActive and both loss levels
    ''' are still set.
    ''' </summary>
    Public Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
#Else
    Private Sub CalculateExitEx(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByRef tExitInfo As EldeLin.INSStops.TypeExitInfo)
#End If
        Const cFncName As String = "CStops_FixedLoss.CalculateExitEx"
        Dim i As Integer
        Dim nMaxExitBar As Integer
        Dim nEndRec As Integer
        Dim afHigh() As Single
        Dim afLow() As Single
        Dim sNativeErrInfo As String = String.Empty

        Try
            'If entry record is less than 1, return, n/a
            If lEntryRec <= 0 Then GoTo NormalExit

            'If invalid parameters, exit. These can happen if DP used has fewer 
            'records than the original optimization DP, so returns are not normal in this case.
            If mafParamValue(1) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then GoTo NormalExit


            'Set entry value
            Select Case mnEntryCalcOption
                Case INSStops.enuEntryCalcOptions.enuOpen
                    ' enuOpen reads the open of the entry bar itself, unlike the other options,
                    ' which look one bar back.
                    fEntryValue = oDP.Open(lEntryRec)
                ' enuClose and enuHighLow read bar lEntryRec - 1, and so does the ATR
                ' lookup. This is why lEntryRec must be at least 1 before this point.
                Case INSStops.enuEntryCalcOptions.enuClose
                    fEntryValue = oDP.Close(lEntryRec - 1)
                Case INSStops.enuEntryCalcOptions.enuHighLow
                    If bLong Then
                        ' HighLow anchors a long on the prior bar's low and a short on the prior
                        ' bar's high.
                        fEntryValue = oDP.Low(lEntryRec - 1)
                    Else
                        fEntryValue = oDP.High(lEntryRec - 1)
                    End If
                Case INSStops.enuEntryCalcOptions.enuEntry
                    'Do nothing, entry price will be used
                Case Else
                    ' An unknown option asserts in debug builds and leaves fEntryValue as passed
                    ' in.
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            'Initialize exit
            tExitInfo.bActive = True
            tExitInfo.fCurrentLossLevel = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)
            ' A fixed stop never moves, so the next level always equals the current one.
            tExitInfo.fNextLossLevel = tExitInfo.fCurrentLossLevel

            'Find exit point
            'Get price array of entry
            If bCloseThruStop Then
                ' With bCloseThruStop both arrays point to closes, so only a close at or beyond
                ' the stop triggers an exit, and intrabar highs and lows are ignored.
                afHigh = oDP.ArrClose
                afLow = oDP.ArrClose
            Else
                afHigh = oDP.ArrHigh
                afLow = oDP.ArrLow
            End If

            'Look for exit
            If mafParamValue(2) > 0 Then
                ' The incoming nExitBar is the last bar to scan, and Max Bars can only shorten it.
                ' Example: entry 10, Max Bars 5, nExitBar 30 gives a cap of 15 and scans bars 10
                ' through 15 inclusive; with nExitBar 12 the cap stays 12.
                If lEntryRec + mafParamValue(2) < tExitInfo.nExitBar Then
                    nMaxExitBar = lEntryRec + CInt(mafParamValue(2))
                Else
                    nMaxExitBar = tExitInfo.nExitBar
                End If
            Else
                nMaxExitBar = tExitInfo.nExitBar
            End If

            If bLong Then
                ' The scan includes the entry bar itself, so a stop touched on the entry bar exits
                ' on that bar.
                For i = lEntryRec To nMaxExitBar
                    ' A long stop sits below entry, so a low at or under the level counts as a
                    ' hit; equality triggers the exit.
                    If afLow(i) <= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = i
                        tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                        GoTo NormalExit
                    End If
                Next
            Else
                For i = lEntryRec To nMaxExitBar
                    ' Mirror of the long case: a short exits when a high reaches or exceeds the
                    ' level above entry.
                    If afHigh(i) >= tExitInfo.fCurrentLossLevel Then
                        tExitInfo.nExitBar = i
                        tExitInfo.nSigExit = enuStops.enuStopFixedLoss
                        GoTo NormalExit
                    End If
                Next
            End If

' Early exits and hits all jump here; the label sits inside the Try, so leaving this way bypasses
' the Catch.
NormalExit:

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

#If DEBUG Then
    ''' <summary>
    ''' Inverse of GetStop: given a stop level, it measures the distance from the resolved entry and
    ''' stores the matching parameter 0. Example: long, entry 100, stop 97, ATR unit with ATR 1.5
    ''' gives a distance of 3 and parameter 0 = 2; in percent units, entry 50 and stop 49 give 2.
    ''' The stored value is not rounded to tick size.
    ''' </summary>
    Public Sub CalculateParamEx(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
#Else
    Private Sub CalculateParamEx(ByVal fEntryValue As Single, ByRef fStopLevel As Single, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal lEntryRec As Integer, ByVal lEndRec As Integer, ByVal bLong As Boolean)
#End If
        Const cFncName As String = "CStops_FixedLoss.CalculateParamEx"
        Dim fATR As Single
        Dim fStopSize As Single
        Dim sNativeErrInfo As String = String.Empty

        ' The distance is signed, so a long stop placed above entry, or a short stop below it,
        ' yields a negative parameter 0.
        Try
            'Check bad condition
            If lEntryRec <= 0 Then GoTo NormalExit

            'Check bad parameters
            If mafParamValue(1) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then GoTo NormalExit

            'Modify the entry value based on entry calculation options
            Select Case mnEntryCalcOption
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
                    'Do nothing, entry price will be used
                Case Else
                    Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
            End Select

            'Make sure stop calculates in same direction as CalculateStop does
            fStopSize = CSng(IIf(bLong, fEntryValue - fStopLevel, fStopLevel - fEntryValue))

            'Calculate Parameter
            If mnUnit = enuPriceUnit.enuPriceUnitATR Then
                'Get ATR
                fATR = oDP.ATREx(lEntryRec - 1, CInt(mafParamValue(1)))
                If fATR > -1.0E+38 And fATR < 1.0E+38 And fATR > 0 Then
                    ' When ATR is unusable, parameter 0 is left unchanged here; GetStop instead
                    ' falls back to 1 percent of entry.
                    mafParamValue(0) = fStopSize / fATR
                End If
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPercent Then
                ' Example: a distance of 1.5 on an entry of 75 stores 2 (percent).
                mafParamValue(0) = 100 * fStopSize / fEntryValue
            ElseIf mnUnit = enuPriceUnit.enuPriceUnitPip Then
                If oDP.SymbolType = enuSymbolType.enuSymbolTypeForex Then
                    ' Divides by the same pip size GetStop multiplies by, so 30 pips round-trip to
                    ' the same parameter 0.
                    mafParamValue(0) = fStopSize / CSng(oDP.ProfitData.Pip)
                Else
                    Debug.Assert(False, "How did PIPs get to be a price unit for a non FX pair?")
                    mafParamValue(0) = fStopSize
                End If
            Else
                ' Points and any other unit store the raw price distance.
                mafParamValue(0) = fStopSize
            End If

NormalExit:

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub


#If DEBUG Then
    ''' <summary>
    ''' Walks every trade from oSignals, resolves its entry price like CalculateExitEx, and adds a
    ''' flat segment at the GetStop level from the entry bar to the trade's end bar, capped by Max
    ''' Bars. With a plot object it also draws all segments at once, and it returns the number of
    ''' arrays used. bAlwaysAbove forces every trade to be treated as short and bAlwaysBelow as
    ''' long; both wrappers in this class pass False.
    ''' </summary>
    Public Function PlotEx(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal bAlwaysAbove As Boolean, ByVal bAlwaysBelow As Boolean, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
#Else
    Private Function PlotEx(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short, ByVal bAlwaysAbove As Boolean, ByVal bAlwaysBelow As Boolean, ByRef afX()() As Single, ByRef afY()() As Single, ByRef anStyleIndex() As Short, ByRef anNumPoints() As Integer) As Integer
#End If
        Const cFncName As String = "CStops_FixedLoss.PlotEx"
        Dim sStop As Single
        Dim lStartRec As Integer
        Dim lEndRec As Integer
        Dim lEntryRec As Integer 'Bar # of signal (Dim as Integer if write error bars)
        Dim lExitRec As Integer 'Exit bar # (date) of the last trade (Dim as Integer if write error bars)
        Dim fEntryValue As Single
        Dim bLong As Boolean
        Dim bFound As Boolean
        Dim nNumUsedArrays As Integer
        Dim sNativeErrInfo As String = String.Empty

        'for each Trade
        Try
            ' With no records, nothing is collected or drawn and 0 is returned.
            If oDP.NumRec <= 0 Then
                PlotEx = 0
                Exit Function
            End If

            'Exit if invalid parameters
            If mafParamValue(1) <= 0 And mnUnit = enuPriceUnit.enuPriceUnitATR Then
                PlotEx = 0
                Exit Function
            End If

            ' The first search starts at record 0; each later search starts from the previous
            ' trade's exit record.
            bFound = oSignals.GetNextTrade(0, lEntryRec, lEndRec, lExitRec, lStartRec, fEntryValue, bLong)
            ' The direction override is reapplied after every fetch because GetNextTrade reassigns
            ' bLong.
            If bAlwaysAbove Then bLong = False
            If bAlwaysBelow Then bLong = True
            ' The loop stops when no trade is found or the entry record is 0 or less, which the
            ' prior-bar reads below could not handle.
            While bFound And lEntryRec > 0

                'Check for trade length limit

                If mafParamValue(2) > 0 Then
                    ' A trade that runs longer than mafParamValue(2) bars is drawn only up to
                    ' the capped bar, as CalculateExit scans.
                    If lEndRec > lEntryRec + mafParamValue(2) Then lEndRec = lEntryRec + CInt(mafParamValue(2))
                End If

                'Set entry value
                Select Case mnEntryCalcOption
                    Case INSStops.enuEntryCalcOptions.enuOpen
                        ' Same entry resolution as CalculateExitEx, so the drawn level matches the
                        ' level used for exits.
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
                        'Do nothing, entry price will be used
                    Case Else
                        Debug.Assert(False, "Invalid entry calculation option in CalculateExit!")
                End Select

                ' The stop is computed per trade, so each trade's segment sits at its own level.
                sStop = GetStop(oDP, oIndicators, bLong, lEntryRec, fEntryValue)

                'Add plot information
                PlotLine(lEntryRec, sStop, lEndRec, sStop, 0, afX, afY, anNumPoints, anStyleIndex, nNumUsedArrays)

                ' Go to next entry signal
                bFound = oSignals.GetNextTrade(lExitRec, lEntryRec, lEndRec, lExitRec, lStartRec, fEntryValue, bLong)
                If bAlwaysAbove Then bLong = False
                If bAlwaysBelow Then bLong = True
            End While

NormalExit:
            'Draw lines of one constant style everywhere
            If Not oPlot Is Nothing Then PlotPriceMultiLine(oPlot, 0, oDP.NumRec - 1, afX, afY, anNumPoints, anStyleIndex, nNumUsedArrays, manLineColor, manLineStyle, manLineWidth)

            ' Returns the segment array count, which GetPlotInfo passes on to its caller.
            PlotEx = nNumUsedArrays

        Catch ex As Exception When FilterNativeException(GetExceptionPointers(), sNativeErrInfo)
            'Log errors, adding on any info returned from native filter
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Function
#End Region
End Class
