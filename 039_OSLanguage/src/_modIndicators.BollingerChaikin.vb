' Exposes technical indicators as functions of the host scripting language: beta against a
' reference symbol, the three Bollinger bands, bull power, Chaikin money flow, oscillator and
' volatility, Chande momentum, choppiness and CCI. Each indicator has two overloads. The short
' overload reads the current symbol's series from SymbolData and forwards them to the long
' overload. The long overload calls the matching moIndicators routine with start index 0 and a
' count, then applies CleanData to the output on success, or builds a zero-filled array on
' failure; either problem calls _SetVBAFailure(True). Exceptions accepted by FilterNativeException
' are logged with native details, and the function then returns Nothing.
Option Explicit On
Imports os = Editor
Imports EldeLin
Partial Public Module _modIndicators
#Region " Beta Indicators/Functions"

    '*****************************************************************************
    'Calculates: BETA
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BETA", "OSIndi.CBeta", "Indicator", "", "", "", 2)> _
    Function Beta(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' sErrorSource is declared before the Try because a variable declared inside the Try block
        ' would be out of scope in the Catch clause. The filter passes it to
        ' FilterNativeException, and the Catch appends it to the logged message.
        Dim sErrorSource As String = String.Empty
        ' The Catch filter calls Marshal.GetExceptionPointers inside its When clause. That clause
        ' runs while the exception is being dispatched, before the stack unwinds, which is when
        ' the native pointer data is still available.
        Try
            ' The current symbol's closing prices are the primary series. The reference symbol
            ' stays a name until the three-argument overload resolves it, so both overloads share
            ' one calculation path.
            Return Beta(SymbolData.ArrClose(), nPeriods, sRefSymbol)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            ' Runs only when FilterNativeException returns True. The VB runtime sets Err() from
            ' the caught exception, so its number and description go into the log with the .NET
            ' stack trace. The Catch has no Return, so the function then ends with its default
            ' value, Nothing, rather than an array. Exceptions the filter rejects keep propagating
            ' to the caller.
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: BETA
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BETA", "OSIndi.CBeta", "Indicator", "", "", "", 2)> _
    Function Beta(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Serves the same role as in the one-argument overload: it must exist before the Try so
        ' that both the filter and the log call in the Catch can use it.
        Dim sErrorSource As String = String.Empty
        Try
            ' afResult starts as Nothing. The success branch returns it as it comes back, so it
            ' relies on indBeta having allocated and filled it.
            Dim afResult() As Single
            ' Passes start index 0, the full length of afData as the count, then nPeriods, then
            ' the two series. The second series is the close array that GetClose returns for
            ' sRefSymbol. In this routine the period precedes the data, so check each routine's
            ' own argument order when editing.
            If moIndicators.indBeta(0, afData.Length, nPeriods, afData, GetClose(sRefSymbol), afResult) Then
                ' A True from indBeta is followed by CleanData on afResult. If CleanData returns
                ' False, afResult is still returned, but _SetVBAFailure(True) is called first, so
                ' a cleaning problem is recorded without withholding the series.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                ' Reports the failed calculation before building the fallback array, so the
                ' recorded failure does not depend on what the fallback contains.
                _SetVBAFailure(True)
                ' Replaces whatever the routine left with a fresh zero-filled array sized to
                ' afData. For example, 250 closes give indices 0 to 249, all 0, so code that
                ' indexes the result by bar position still finds every bar.
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
#End Region
#Region " Bollinger Bands Functions"
    '*****************************************************************************
    'Calculates: BOL_LOWER
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_LOWER", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 1)> _
    Function BollingerBandLower(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Bollinger bands use closes only, which matches the "C" in the attribute. The
            ' parameters pass through unchanged to the overload that does the work.
            Return BollingerBandLower(SymbolData.ArrClose(), nPeriods, fDeviations)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
   '*****************************************************************************
   'Calculates: BOL_LOWER
   'Outputs: Single()
   '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_LOWER", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 1)> _
    Function BollingerBandLower(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' indBollingerBands fills four arrays in one call. This function keeps afLower and
            ' drops the rest. The upper and middle functions make the same call, so each band
            ' function runs the full computation on its own.
            Dim afUpper() As Single
            Dim afAverage() As Single
            Dim afStdDev() As Single
            Dim afLower() As Single
            ' Count is afData.Length from start index 0, so the routine spans every bar of the
            ' input. nPeriods and fDeviations go to the routine unchanged.
            If moIndicators.indBollingerBands(0, afData.Length, afData, nPeriods, fDeviations, afUpper, afAverage, afStdDev, afLower) Then
                ' Only afLower goes through CleanData here. The other three outputs are discarded
                ' unchecked, so a problem in them never triggers the failure flag from this
                ' function.
                If Not OSIndi.CIndicatorLib.CleanData(afLower) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback takes its size from afData rather than from any output array,
                ' because the outputs may not be allocated after a failed call.
                ReDim afLower(afData.Length - 1)
            End If
            Return afLower
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: BOL_MIDDLE
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_MIDDLE", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 3)> _
    Function BollingerBandMiddle(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Uses the same close series and parameters as the lower and upper band functions, so
            ' all three are computed from identical input on a given chart.
            Return BollingerBandMiddle(SymbolData.ArrClose(), nPeriods, fDeviations)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
   '*****************************************************************************
   'Calculates: BOL_MIDDLE
   'Outputs: Single()
   '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_MIDDLE", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 3)> _
    Function BollingerBandMiddle(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Declares the same four output arrays as the other band functions, because
            ' indBollingerBands needs all of them even though only one is returned.
            Dim afUpper() As Single
            Dim afAverage() As Single
            Dim afStdDev() As Single
            Dim afLower() As Single
            ' Uses the same argument list as the lower and upper band calls, so changing the
            ' routine's signature means updating all three functions together.
            If moIndicators.indBollingerBands(0, afData.Length, afData, nPeriods, fDeviations, afUpper, afAverage, afStdDev, afLower) Then
                ' The one output returned here is the only one cleaned, and only its CleanData
                ' result decides whether _SetVBAFailure(True) is called.
                If Not OSIndi.CIndicatorLib.CleanData(afStdDev) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-fills an array of afData.Length elements. For example, 20 closes give a
                ' 20-element series of 0, which keeps the result aligned with the bars.
                ReDim afStdDev(afData.Length - 1)
            End If
            Return afStdDev
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: BOL_UPPER
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_UPPER", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 0)> _
    Function BollingerBandUpper(ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Reads closes from the current symbol and forwards both parameters unchanged, so the
            ' upper band follows the same routing as the lower and middle bands.
            Return BollingerBandUpper(SymbolData.ArrClose(), nPeriods, fDeviations)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
   '*****************************************************************************
   'Calculates: BOL_UPPER
   'Outputs: Single()
   '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BOL_UPPER", "OSIndi.CBollingerBands", "Indicator", "", "", "C", 0)> _
    Function BollingerBandUpper(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal fDeviations As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afUpper() As Single
            Dim afAverage() As Single
            Dim afStdDev() As Single
            Dim afLower() As Single
            ' The call is identical to the other band functions. The outputs are ordered upper,
            ' average, standard deviation, lower, and this function keeps the first.
            If moIndicators.indBollingerBands(0, afData.Length, afData, nPeriods, fDeviations, afUpper, afAverage, afStdDev, afLower) Then
                ' Only afUpper is cleaned and checked. A False from CleanData flags failure but
                ' still returns the cleaned array.
                If Not OSIndi.CIndicatorLib.CleanData(afUpper) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback length comes from afData because afUpper may be unallocated after
                ' the failed call.
                ReDim afUpper(afData.Length - 1)
            End If
            Return afUpper
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
#End Region
#Region " Bull Power Functions"
    '*****************************************************************************
    'Calculates: BULL
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BULL", "OSIndi.CBullPower", "Indicator", "", "", "H,C", 2)> _
    Function BullPower(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Reads highs and closes, in the order the two-series overload expects, matching "H,C"
            ' in the attribute.
            Return BullPower(SymbolData.ArrHigh(), SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
   '*****************************************************************************
   'Calculates: BULL
   'Outputs: Single()
   '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("BULL", "OSIndi.CBullPower", "Indicator", "", "", "H,C", 2)> _
    Function BullPower(ByVal afHigh() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' The count is taken from afHigh.Length alone and applies to both afHigh and afClose.
            ' Nothing here compares their lengths, so callers should pass series of equal length.
            If moIndicators.indBullPower(0, afHigh.Length, afHigh, afClose, nPeriods, afResult) Then
                ' Post-processes the output as the other indicators do. A cleaning failure is
                ' recorded, but the array still reaches the caller.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero-filled fallback follows afHigh's length, the same array that supplied
                ' the count to indBullPower.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
#End Region
#Region " Chaikin, Chande, Choppiness and CCI Functions"

    '*****************************************************************************
    'Calculates: CHMF
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHMF", "OSIndi.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", 2)> _
    Function ChaikinMoneyFlow(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Passes high, low, close and volume in that order, matching "H,L,C,V" in the
            ' attribute. Reordering these arguments would silently mix up the series.
            Return ChaikinMoneyFlow(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHMF
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHMF", "OSIndi.CChaikinMoneyFlow", "Indicator", "", "", "H,L,C,V", 2)> _
    Function ChaikinMoneyFlow(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' Here nPeriods comes before the four series, and the count again comes from
            ' afHigh.Length. The other three arrays are expected to cover the same bars.
            If moIndicators.indChaikinMoneyFlow(0, afHigh.Length, nPeriods, afHigh, afLow, afClose, afVolume, afResult) Then
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure the result length is the bar count of afHigh. For example, 60 highs
                ' give a 60-element array of 0.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHOSC
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHOSC", "OSIndi.CChaikinOsc", "Indicator", "", "", "H,L,C,V", 2)> _
    Function ChaikinOscillator() As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Takes no period parameter, so the short form has no arguments at all; any windowing
            ' is decided inside indChaikinOsc.
            Return ChaikinOscillator(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), SymbolData.ArrVolume())
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHOSC
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHOSC", "OSIndi.CChaikinOsc", "Indicator", "", "", "H,L,C,V", 2)> _
    Function ChaikinOscillator(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' Unlike the money-flow call, no period is passed: only the start, the count from
            ' afHigh and the four series.
            If moIndicators.indChaikinOsc(0, afHigh.Length, afHigh, afLow, afClose, afVolume, afResult) Then
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afHigh like the other multi-series indicators,
                ' keeping one result value per bar.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHVTY
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHVTY", "OSIndi.CChaikinVolatility", "Indicator", "", "", "H,L", 2)> _
    Function ChaikinVolatility(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Needs only highs and lows, matching "H,L" in the attribute. nPeriods passes through
            ' unchanged.
            Return ChaikinVolatility(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHVTY
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHVTY", "OSIndi.CChaikinVolatility", "Indicator", "", "", "H,L", 2)> _
    Function ChaikinVolatility(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' The count from afHigh.Length also governs afLow, and nPeriods follows the two series
            ' in this routine's argument order.
            If moIndicators.indChaikinVolatility(0, afHigh.Length, afHigh, afLow, nPeriods, afResult) Then
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Builds an afHigh-sized zero series when indChaikinVolatility reports failure.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CMO
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CMO", "OSIndi.CChandeMomentum", "Indicator", "", "", "C", 2)> _
    Function ChandeMomentumOscillator(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Forwards the current symbol's closes with nPeriods. All indicator work happens in
            ' the two-argument overload.
            Return ChandeMomentumOscillator(SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CMO
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CMO", "OSIndi.CChandeMomentum", "Indicator", "", "", "C", 2)> _
    Function ChandeMomentumOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            If moIndicators.indChandeMomentumOscillator(0, afData.Length - 1, nPeriods, afData, afResult) Then
                ' The output is cleaned and, on a cleaning failure, still returned after
                ' _SetVBAFailure(True).
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized to afData.Length regardless of the count passed to the
                ' routine. For example, 100 closes give indices 0 to 99, all 0.
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHP
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHP", "OSIndi.CChoppiness", "Indicator", "", "", "H,L,C", 2)> _
    Function Choppiness(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Reads high, low and close, matching "H,L,C" in the attribute, and passes them with
            ' nPeriods last.
            Return Choppiness(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CHP
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CHP", "OSIndi.CChoppiness", "Indicator", "", "", "H,L,C", 2)> _
    Function Choppiness(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' The three series precede nPeriods, and the count comes from afHigh.Length from start
            ' index 0.
            If moIndicators.indChoppiness(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, afResult) Then
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback of afHigh's length, so a failed calculation still yields
                ' one value per bar.
                ReDim afResult(afHigh.Length - 1)
            End If
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CCI
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CCI", "OSIndi.CCCI", "Indicator", "", "", "H,L,C", 2)> _
    Function CommodityChannelIndex(ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            ' Uses the same three series as choppiness, in the same order, forwarding nPeriods
            ' unchanged.
            Return CommodityChannelIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
    '*****************************************************************************
    'Calculates: CCI
    'Outputs: Single()
    '*****************************************************************************
    <os.COTLanguageFunctions(), os.CProperty("CCI", "OSIndi.CCCI", "Indicator", "", "", "H,L,C", 2)> _
    Function CommodityChannelIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErrorSource As String = String.Empty
        Try
            Dim afResult() As Single
            ' Argument layout matches indChoppiness: start, count from afHigh, the three series,
            ' then the period.
            If moIndicators.indCCI(0, afHigh.Length, afHigh, afLow, afClose, nPeriods, afResult) Then
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' On failure the routine's output is discarded and replaced by zeros of afHigh's
                ' length, after the failure has been flagged.
                ReDim afResult(afHigh.Length - 1)
            End If
            ' On the success path the array is whatever indCCI produced after CleanData. On the
            ' failure path it is the zero series built above.
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorSource)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorSource, False)
        End Try
    End Function
#End Region
End Module
