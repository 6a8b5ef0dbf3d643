' Exposes script-language functions that wrap indicator library calls and return one Single per
' bar. The market breadth functions ask moIndicators.indMarketBreadth for a series chosen by an
' indicator selector and an exchange. TRIN and the put/call ratios then smooth that series with a
' simple moving average over nPeriods. The math functions apply an element-wise transform across
' the whole input array. Every wrapper follows the same pattern: on success it runs CleanData, and
' on failure it raises _SetVBAFailure(True) and returns a zero-filled array of the expected
' length. Exceptions are passed through FilterNativeException and logged with LogError.
Imports System.Drawing.Color
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports Editor
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.CIndicatorLibBase.enuSteadyStateFilterType
Imports EldeLin.modOTError
Imports EldeLin.modOTMath
Imports OSIndi.CIndicatorLib
Imports OSIndi.CIndicatorLib.enuCycleType
Imports OSIndi.CIndicatorLib.enuMovingAverageType
Imports OSIndi.CIndicatorLib.enuRSIType

Partial Public Module _modIndicators

#Region " Declarations "

#Region " OTL Language Indicators "

#End Region

#End Region

#Region " OTL Language Functions "

#Region " Market Breadth "

    ''' <summary>
    ''' Fetches the breadth series for the enu2W selector and the given exchange straight into
    ''' afResult, with no smoothing. On both the success and failure paths the returned array has at
    ''' least SymbolData.NumRec elements.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_HL2WK", "OSIndi.CMarketBreadth2W", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_HighLowRatio2Week(ByVal nExchange As enuMarketBreadthExchange) As Single()
        ' Starts empty so that the text appended to the log is still defined when the filter
        ' writes no native stack into it.
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            ' The call returns True on success and fills afResult. nBegin and nEnd are received
            ' but not used in this unsmoothed variant.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enu2W, _
             nExchange, SymbolData, afResult, nBegin, nEnd) Then
                ' The Boolean result of CleanData is ignored here. So, unlike the math functions,
                ' a breadth series that CleanData reports on never raises the failure flag.
                CleanData(afResult)
                ' Pads a short result up to one slot per bar. For example, with NumRec = 500 and
                ' 480 values returned, ReDim Preserve keeps indices 0..479 and appends zeros at
                ' 480..499. A result longer than NumRec is returned unchanged.
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                ' On failure the flag is raised and a new array of NumRec zeros replaces whatever
                ' afResult held. Callers therefore still get a bar-aligned array instead of
                ' Nothing.
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            ' After logging, control leaves the Try block without a Return, so the function
            ' returns Nothing rather than an array. The log text is the managed stack followed by
            ' the native stack captured by the filter.
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Identical to the 2-week wrapper except that it uses the enu4W selector, including the
    ''' padding to NumRec and the zero-filled failure result.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_HL4WK", "OSIndi.CMarketBreadth4W", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
     Public Function MB_HighLowRatio4Week(ByVal nExchange As enuMarketBreadthExchange) As Single()
        ' Filled by FilterNativeException only when an exception reaches the filter.
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            ' The requested exchange is passed through unchanged. Only the selector differs from
            ' the 2-week function.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enu4W, _
             nExchange, SymbolData, afResult, nBegin, nEnd) Then
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Runs in two stages: the TRIN breadth series goes into afIntermediate, and its nPeriods
    ''' simple moving average becomes the returned afResult.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_TRIN", "OSIndi.CMarketBreadthARMS", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
        Public Function MB_TradersIndex(ByVal nExchange As enuMarketBreadthExchange, ByVal nPeriods As Integer) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim afIntermediate() As Single
            Dim nBegin, nEnd As Integer
            ' AndAlso short-circuits, so the moving average is never computed when the breadth
            ' call fails. The nBegin and nEnd reported by the breadth call bound the averaging
            ' range. For example, with nPeriods = 10, indSimpleMovAvg averages ten consecutive
            ' values of afIntermediate within that range.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuTRIN, _
             nExchange, SymbolData, afIntermediate, nBegin, nEnd) AndAlso _
             moIndicators.indSimpleMovAvg( _
             nBegin, nEnd, afIntermediate, nPeriods, afResult) Then
                ' Only the smoothed array is cleaned and padded. afIntermediate is dropped once
                ' the average exists.
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                ' A failure in either stage ends up here with the same zero-filled result, so the
                ' caller cannot tell which stage failed.
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Single-stage breadth wrapper for the enuBullishPercentIndex selector. The exchange is passed
    ''' through and no smoothing is applied.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_BPI", "OSIndi.CMarketBreadthBPI", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_BullishPercentIndex(ByVal nExchange As enuMarketBreadthExchange) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuBullishPercentIndex, _
             nExchange, SymbolData, afResult, nBegin, nEnd) Then
                ' As in the other single-stage wrappers, CleanData's result does not affect the
                ' failure flag.
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Single-stage breadth wrapper for the enuMcClellanOscillator selector, with the same padding
    ''' and failure handling as the 2-week function.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_MCO", "OSIndi.CMarketBreadthMCO", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_McClellanOscillator(ByVal nExchange As enuMarketBreadthExchange) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            ' nBegin and nEnd are returned but not used, because no smoothing follows.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuMcClellanOscillator, _
             nExchange, SymbolData, afResult, nBegin, nEnd) Then
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Single-stage breadth wrapper for the enuMcClellanSummationIndex selector, with the same
    ''' padding and failure handling as the other unsmoothed wrappers.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_MSI", "OSIndi.CMarketBreadthMSI", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_McClellanSummationIndex(ByVal nExchange As enuMarketBreadthExchange) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            ' The only difference from the oscillator wrapper is the selector value.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuMcClellanSummationIndex, _
             nExchange, SymbolData, afResult, nBegin, nEnd) Then
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes no exchange argument. It smooths the equities put/call series over nPeriods in the
    ''' same two stages as TRIN.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_PCRE", "OSIndi.CMarketBreadthPCRE", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_PutCallRatioEquities(ByVal nPeriods As Integer) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim afIntermediate() As Single
            Dim nBegin, nEnd As Integer
            ' The exchange argument is the literal 0, so callers of this function cannot choose an
            ' exchange.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuPutCallRatioEquities, _
             0, SymbolData, afIntermediate, nBegin, nEnd) AndAlso _
             moIndicators.indSimpleMovAvg( _
             nBegin, nEnd, afIntermediate, nPeriods, afResult) Then
                ' Cleans and pads the averaged output, not the raw ratio series.
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Same two-stage shape as the equities version, using the enuPutCallRatioIndexes selector and
    ''' the fixed exchange 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_PCRI", "OSIndi.CMarketBreadthPCRI", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_PutCallRatioIndexes(ByVal nPeriods As Integer) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim afIntermediate() As Single
            Dim nBegin, nEnd As Integer
            ' If the breadth call fails, AndAlso skips the average and the zero-filled NumRec
            ' array is returned.
            If moIndicators.indMarketBreadth( _
            enuMarketBreadthIndicator.enuPutCallRatioIndexes, _
            0, SymbolData, afIntermediate, nBegin, nEnd) AndAlso _
            moIndicators.indSimpleMovAvg( _
             nBegin, nEnd, afIntermediate, nPeriods, afResult) Then
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Same two-stage shape again, using the enuPutCallRatioTotal selector, exchange 0, and an
    ''' nPeriods moving average.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_PCRT", "OSIndi.CMarketBreadthPCRT", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
        Public Function MB_PutCallRatioTotal(ByVal nPeriods As Integer) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim afIntermediate() As Single
            Dim nBegin, nEnd As Integer
            ' The range that indSimpleMovAvg averages over comes from the nBegin and nEnd this
            ' call reports.
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuPutCallRatioTotal, _
             0, SymbolData, afIntermediate, nBegin, nEnd) AndAlso _
             moIndicators.indSimpleMovAvg( _
             nBegin, nEnd, afIntermediate, nPeriods, afResult) Then
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes no parameters and returns the enuVIX breadth series for exchange 0 without smoothing.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MB_VIX", "OSIndi.CMarketBreadthVIX", "Market Breadth", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function MB_VolatilityIndex() As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin, nEnd As Integer
            If moIndicators.indMarketBreadth( _
             enuMarketBreadthIndicator.enuVIX, _
             0, SymbolData, afResult, nBegin, nEnd) Then
                ' CleanData's result is ignored, as in the other breadth wrappers.
                CleanData(afResult)
                If afResult.Length < SymbolData.NumRec Then
                    ReDim Preserve afResult(SymbolData.NumRec - 1)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(SymbolData.NumRec - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

#End Region

#Region " Math "

    ''' <summary>
    ''' The math wrappers work on the caller's array rather than on SymbolData. They process indices
    ''' 0 through afData.Length - 1, and their output length follows the input, not NumRec.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ABS", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function Absolute(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            ' An empty input gives nEnd = -1. If the library call then fails, ReDim afResult(-1)
            ' produces a zero-length array.
            Dim nEnd As Integer = afData.Length - 1
            If moIndicators.indAbsoluteValue(nBegin, nEnd, afData, afResult) Then
                ' Here a False result from CleanData raises the failure flag, yet the cleaned
                ' array is still returned. The caller gets both the data and the flag.
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback is sized to the input length, so the output stays index-aligned
                ' with afData.
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise arc cosine over the whole input, with the same success, cleaning and fallback
    ''' rules as Absolute.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ACOS", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function Acosine(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            Dim nEnd As Integer = afData.Length - 1
            ' Passes the full 0..Length-1 range, so every input element gets an output element.
            If moIndicators.indACoSine(nBegin, nEnd, afData, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise arc sine over the whole input, following the same pattern as Acosine.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ASIN", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function Asine(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            Dim nEnd As Integer = afData.Length - 1
            ' If the library call returns False, the result is replaced by a zero array the size
            ' of afData.
            If moIndicators.indASine(nBegin, nEnd, afData, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise arc tangent over the whole input, following the same pattern as the other
    ''' single-input math wrappers.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ATAN", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function Atangent(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            Dim nEnd As Integer = afData.Length - 1
            ' CleanData is applied only when this call succeeds.
            If moIndicators.indATan(nBegin, nEnd, afData, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Two-input variant that pairs afData1(i) with afData2(i) through indATan2 for each index in
    ''' the range.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("ATAN2", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function Atangent2(ByVal afData1() As Single, ByVal afData2() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            ' The range and the fallback size come only from afData1. For example, a 100-element
            ' afData1 requests indices 0..99, so afData2 needs at least 100 elements to cover
            ' them.
            Dim nEnd As Integer = afData1.Length - 1
            If moIndicators.indATan2(nBegin, nEnd, afData1, afData2, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' The fallback length follows afData1 whatever the length of afData2.
                ReDim afResult(afData1.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise cosine over the whole input, with the same success, cleaning and fallback rules
    ''' as Absolute.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("COS", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function CoSine(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            Dim nEnd As Integer = afData.Length - 1
            ' The output covers the same 0..Length-1 range as the input.
            If moIndicators.indCoSine(nBegin, nEnd, afData, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Element-wise hyperbolic cosine over the whole input, following the same pattern as CoSine.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("COSH", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function CoSineH(ByVal afData() As Single) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Dim afResult() As Single
            Dim nBegin As Integer = 0
            Dim nEnd As Integer = afData.Length - 1
            ' A False result from CleanData raises the failure flag but still returns the cleaned
            ' array.
            If moIndicators.indCoSineH(nBegin, nEnd, afData, afResult) Then
                If Not CleanData(afResult) Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afResult(afData.Length - 1)
            End If
            Return afResult
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameterless form that runs the cumulative sum over the series returned by
    ''' SymbolData.ArrClose(). It has none of the success checks or fallback arrays the other
    ''' wrappers use.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CUMSUM", "", "Math", , , , CProperty.enuLongsShorts.Longs)> _
    Public Function CumulativeSum() As Single()
        Dim sNativeStack As String = String.Empty
        Try
            ' Delegates to the array-taking CumulativeSum overload of this module. Any result or
            ' failure handling comes from that overload, and this wrapper only adds the exception
            ' filter and logging.
            Return _modIndicators.CumulativeSum(SymbolData.ArrClose())
        Catch e As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(e, Err.Number, Err.Description, e.StackTrace + _
             ControlChars.NewLine + ControlChars.NewLine + _
             "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + _
             sNativeStack, False)
        End Try
    End Function

#End Region

#End Region

End Module
