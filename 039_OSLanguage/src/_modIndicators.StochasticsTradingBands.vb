' Exposes stochastics, standard error band, time series forecast, trading band, trading channel,
' trading range, trend intensity and triple exponential indicators as attributed functions. Each
' function returns one Single series. Most indicators come as a pair of overloads. The one taking
' only periods reads High, Low or Close arrays from SymbolData and forwards them to the one taking
' explicit arrays. That overload sets a window starting at 0, calls the matching moIndicators
' routine, passes the chosen output through CIndicatorLib.CleanData and reports problems through
' _SetVBAFailure. A failed calculation still yields a zero-filled array as long as the input,
' while exceptions accepted by the native-exception filter are logged instead of rethrown.
Option Strict Off
Option Explicit On

Imports OSIndi
Imports EldeLin
Imports System.Runtime.InteropServices

Partial Public Module _modIndicators
    '//private objects
    '-------------------------
    '//functions
    '-------------------------
#Region "Indicators"
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("SEB_UPPER", "", "Indicator", "14, 14, 0", "", "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function StandardErrorBandUpper(ByVal afData() As Single, ByVal nLRPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nOffset As Integer) As Single()
        ' Declared outside the Try because locals declared inside a Try block are not visible in
        ' its Catch clause, and both the exception filter and the log message use this string.
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The window runs from 0 to the element count of the input, so 50 closes give nPerL =
            ' 0 and nPerR = 50.
            Dim nPerR As Integer = afData.Length()
            ' The band routine produces three series at once. Only the top series is cleaned and
            ' returned; the bottom and average lines are dropped after the call.
            Dim pfOutBottom() As Single
            Dim pfOutAvgLine() As Single
            Dim pfOutTop() As Single

            ' The three output arrays are not allocated here, so their contents come only from
            ' what the routine hands back through these arguments. A True result is the only path
            ' that returns those contents.
            If moIndicators.indStandardErrorBands(nPerL, nPerR, afData, nLRPeriods, nSmoothingPeriods, nOffset, pfOutBottom, pfOutAvgLine, pfOutTop) Then
                ' Only the returned series is cleaned. A False result from CleanData raises the
                ' failure flag, but the array is still returned to the caller.
                If Not CIndicatorLib.CleanData(pfOutTop) Then
                    _SetVBAFailure(True)
                End If
            Else
                ' The routine reported failure, so the failure flag is set and the series is
                ' rebuilt below instead of using whatever the output argument holds.
                _SetVBAFailure(True)
                ' ReDim to Length - 1 gives Length elements of Single, all 0. For example, 50
                ' inputs give indices 0 through 49, so callers get an input-length series instead
                ' of Nothing, and an empty input gives an empty array.
                ReDim pfOutTop(afData.Length - 1)
            End If

            StandardErrorBandUpper = pfOutTop

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            ' The When filter runs before the stack unwinds, which is why
            ' Marshal.GetExceptionPointers can still reach the native exception record. Exceptions
            ' the filter rejects propagate to the caller. A caught exception leaves the function
            ' result unassigned, so the caller receives Nothing.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function

    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("STO", "OSIndi.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Stochastics(ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer) As Single()
        ' Same error-handling pattern as the other wrappers: this string feeds the filter and the
        ' logged stack text.
        Dim sStack As String = String.Empty

        Try
            ' Reads the high, low and close series of the current symbol, the same three listed as
            ' H,L,C in the attribute, and leaves all work to the array overload. This Catch sees
            ' only exceptions raised while reading SymbolData or ones the inner filter let
            ' through.
            Stochastics = Stochastics(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriodK, nPeriodKslow, nPeriodD)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function
    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("STO", "OSIndi.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function Stochastics(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriodK As Integer, ByVal nPeriodKslow As Integer, ByVal nPeriodD As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' Only afHigh sets the window and the fallback size. afLow and afClose are passed with
            ' no length check of their own.
            Dim nPerR As Integer = afHigh.Length()
            Dim pfOut() As Single
            ' indStochastic yields two series. This overload returns the first (pfOut), and
            ' StochasticDPerc returns the second from an identical call.
            Dim pfOUtData() As Single

            ' The three period arguments reach the library unchanged; no range check on K, slow K
            ' or D is made here.
            If moIndicators.indStochastic(nPerL, nPerR, afHigh, afLow, afClose, nPeriodK, nPeriodKslow, nPeriodD, pfOut, pfOUtData) Then
                If Not CIndicatorLib.CleanData(pfOut) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afHigh, so 20 bars give a 20-element array of zeros.
                ReDim pfOut(afHigh.Length - 1)
            End If

            ' On success the cleaned first output is returned; a CleanData failure above still
            ' falls through to here.
            Stochastics = pfOut

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try

    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("STO_D", "OSIndi.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function StochasticDPerc(ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Forwards the symbol's high, low and close series to the array overload, mirroring
            ' Stochastics but keeping the other output.
            StochasticDPerc = StochasticDPerc(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), lPeriodK, lPeriodKslow, lPeriodD)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("STO_D", "OSIndi.CStochastics", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function StochasticDPerc(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal lPeriodK As Integer, ByVal lPeriodKslow As Integer, ByVal lPeriodD As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim lPerL As Integer = 0
            ' Count of afHigh, the same right bound Stochastics passes, so both functions compute
            ' over an identical window.
            Dim lPerR As Integer = afHigh.Length()
            Dim pfOutK() As Single
            ' pfOutD receives the second indStochastic output, the slot that Stochastics discards
            ' as pfOUtData. pfOutK is filled but not used.
            Dim pfOutD() As Single


            If moIndicators.indStochastic(lPerL, lPerR, afHigh, afLow, afClose, lPeriodK, lPeriodKslow, lPeriodD, pfOutK, pfOutD) Then
                ' Cleaning and the failure flag apply to the D series only.
                If Not CIndicatorLib.CleanData(pfOutD) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback with one element per high, for example 100 highs give 100
                ' zeros.
                ReDim pfOutD(afHigh.Length - 1)
            End If

            StochasticDPerc = pfOutD

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TSF", "OSIndi.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TimeSeriesForecast(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Only the close series is needed, matching the C entry in the attribute.
            TimeSeriesForecast = TimeSeriesForecast(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TSF", "OSIndi.CTimeSeriesForecast", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TimeSeriesForecast(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' Unlike the other wrappers in this module, the right bound here is the last index and
            ' not the count, so 30 closes give nPerR = 29. The fallback below still allocates all
            ' 30 elements.
            Dim nPerR As Integer = afData.Length() - 1
            Dim pfOut() As Single


            ' Argument order differs from the other calls: the period count comes before the data
            ' array.
            If moIndicators.indTimeSeriesForecast(nPerL, nPerR, nPeriods, afData, pfOut) Then
                If Not CIndicatorLib.CleanData(pfOut) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Sized from afData.Length, not from nPerR, so a failed run returns one zero per
                ' input value.
                ReDim pfOut(afData.Length - 1)
            End If

            TimeSeriesForecast = pfOut

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TB_LOWER", "OSIndi.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function TradingBandLower(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Only highs and lows are read, matching the H,L entry in the attribute; no close
            ' series is involved.
            TradingBandLower = TradingBandLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, fPercent)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TB_LOWER", "OSIndi.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function TradingBandLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The count of afHigh bounds the window; afLow is not measured.
            Dim nPerR As Integer = afHigh.Length()
            ' indPriceEnvelopes fills both envelopes in one call. This function keeps pfDown and
            ' TradingBandUpper keeps pfUp, so requesting both bands runs the calculation twice.
            Dim pfUp() As Single
            Dim pfDown() As Single

            ' fPercent is declared Integer here and passed through unchanged, so a script cannot
            ' pass a fractional percent to this wrapper.
            If moIndicators.indPriceEnvelopes(nPerL, nPerR, afHigh, afLow, nPeriods, fPercent, pfUp, pfDown) Then
                If Not CIndicatorLib.CleanData(pfDown) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A failed envelope calculation returns one zero per high.
                ReDim pfDown(afHigh.Length - 1)
            End If

            TradingBandLower = pfDown

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TB_UPPER", "OSIndi.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function TradingBandUpper(ByVal nPeriods As Integer, ByVal fPercent As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Same inputs as TradingBandLower. Only the attribute's Longs setting and the chosen
            ' output differ from the lower band.
            TradingBandUpper = TradingBandUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, fPercent)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TB_UPPER", "OSIndi.CPriceEnvelopes", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function TradingBandUpper(ByVal afHigh() As Single,
                                     ByVal afLow() As Single,
                                     ByVal nPeriods As Integer,
                                     ByVal fPercent As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' Window bounds match TradingBandLower, so the two bands line up element by element
            ' when both succeed.
            Dim nPerR As Integer = afHigh.Length()
            Dim pfUp() As Single
            Dim pfDown() As Single

            If moIndicators.indPriceEnvelopes(nPerL, nPerR, afHigh, afLow, nPeriods, fPercent, pfUp, pfDown) Then
                ' Only the upper envelope is cleaned; pfDown is computed and discarded.
                If Not CIndicatorLib.CleanData(pfUp) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero fallback the length of afHigh, consistent with the lower band.
                ReDim pfUp(afHigh.Length - 1)
            End If

            TradingBandUpper = pfUp

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRCI", "OSIndi.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingChannelIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Forwards high, low and close plus both period counts in their original order to the
            ' array overload.
            TradingChannelIndex = TradingChannelIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods1, nPeriods2)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRCI", "OSIndi.CTradingChannelIndex", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The right bound is the length of afHigh, shared by all three input series.
            Dim nPerR As Integer = afHigh.Length()
            Dim pfOUt() As Single

            ' nPeriods1 and nPeriods2 are handed to the library in that order; swapping them here
            ' would change which window each one controls inside indTradingChannelIndex.
            If moIndicators.indTradingChannelIndex(nPerL, nPerR, afHigh, afLow, afClose, nPeriods1, nPeriods2, pfOUt) Then
                If Not CIndicatorLib.CleanData(pfOUt) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' On failure, one zero per high is returned.
                ReDim pfOUt(afHigh.Length - 1)
            End If

            TradingChannelIndex = pfOUt

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRA", "OSIndi.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRange() As Single()
        Dim sStack As String = String.Empty

        Try
            ' Takes no parameters; the result depends only on the symbol's current high and low
            ' series.
            TradingRange = TradingRange(SymbolData.ArrHigh(), SymbolData.ArrLow())
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRA", "OSIndi.CTradingRange", "Indicator", "", "", "H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRange(ByVal afHigh() As Single, ByVal afLow() As Single) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The count of afHigh bounds the window for both input arrays.
            Dim nPerR As Integer = afHigh.Length()
            Dim pfOUt() As Single

            ' The routine takes no period argument, so the window bounds and the two arrays are
            ' all it receives.
            If moIndicators.indTradingRange(nPerL, nPerR, afHigh, afLow, pfOUt) Then
                If Not CIndicatorLib.CleanData(pfOUt) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback sized to afHigh.
                ReDim pfOUt(afHigh.Length - 1)
            End If

            TradingRange = pfOUt

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRC", "OSIndi.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRangeToClose() As Single()
        Dim sStack As String = String.Empty

        Try
            ' No period arguments; the high, low and close series fully determine the result.
            TradingRangeToClose = TradingRangeToClose(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose())
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRC", "OSIndi.CTradingRangeToClose", "Indicator", "", "", "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TradingRangeToClose(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The window uses the count of afHigh, as in TradingRange, so the two series share
            ' bounds for the same symbol.
            Dim nPerR As Integer = afHigh.Length()
            Dim pfOUt() As Single

            ' Close is passed as a third series after high and low; no period is involved.
            If moIndicators.indTradingRangeToClose(nPerL, nPerR, afHigh, afLow, afClose, pfOUt) Then
                If Not CIndicatorLib.CleanData(pfOUt) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A failed call yields one zero per high.
                ReDim pfOUt(afHigh.Length - 1)
            End If

            TradingRangeToClose = pfOUt

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRII", "OSIndi.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TrendIntensityIndex(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Only closes are read, together with the two period counts in caller order.
            TrendIntensityIndex = TrendIntensityIndex(SymbolData.ArrClose(), nPeriods1, nPeriods2)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRII", "OSIndi.CTrendIntensityIndex", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TrendIntensityIndex(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' The count of afData sets the window; for 200 closes nPerR is 200.
            Dim nPerR As Integer = afData.Length()
            Dim pfOut() As Single

            ' The two period counts are passed after the data array, in the same order the caller
            ' supplied them.
            If moIndicators.indTrendIntensityIndex(nPerL, nPerR, afData, nPeriods1, nPeriods2, pfOut) Then
                If Not CIndicatorLib.CleanData(pfOut) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero fallback with one element per close.
                ReDim pfOut(afData.Length - 1)
            End If

            TrendIntensityIndex = pfOut

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRIX", "OSIndi.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TripleExponentialAverage(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Forwards the close series and the single period count.
            TripleExponentialAverage = TripleExponentialAverage(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//function

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRIX", "OSIndi.CTrix", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TripleExponentialAverage(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            Dim nPerL As Integer = 0
            ' Count-based right bound, for example 60 closes give 60.
            Dim nPerR As Integer = afData.Length()
            Dim pfOut() As Single

            ' Single output routine: the data array, then the period count, then the result array.
            If moIndicators.indTrix(nPerL, nPerR, afData, nPeriods, pfOut) Then
                If Not CIndicatorLib.CleanData(pfOut) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A failed calculation yields 60 zeros for 60 closes.
                ReDim pfOut(afData.Length - 1)
            End If

            TripleExponentialAverage = pfOut

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function
    '//property object

    <Editor.COTLanguageFunctions()>
    <Editor.CProperty("TRIX_MOM", "OSIndi.CTrixMomentum", "Indicator", "", "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function TrixMomentum(ByVal nPeriods As Integer) As Single()
        Dim sStack As String = String.Empty

        Try
            ' Passes the symbol's closes and the period count to the array form of TrixMomentum.
            ' Its exceptions are filtered and logged the same way as in every other wrapper in
            ' this module.
            TrixMomentum = TrixMomentum(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStack) = True
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStack, False)
        End Try
    End Function

#End Region

End Module
