' Exposes plugin and library indicators as functions of the scripting language, each returning a
' Single array for the current symbol. Most functions pack their arguments into an array and pass
' it to PluginData, together with the indicator's display name and a Boolean flag. RSS and RelMom
' instead go through the private helpers PluginDataRS1 and PluginDataRelMom, which also set a
' reference-symbol string. Each public function wraps its call in the same filtered Try block and
' logs native-exception details through modOTError. Both helpers look up the name in
' CLanguageLib.mcolIndicators, build the indicator from the stored key, and return an all-zero
' series if the lookup or the data request fails.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSIndi
Imports Editor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Among the CProperty arguments, the enuLongsShorts value is the one that varies in kind
    ''' across the file: Shorts for most functions, Longs for IntrinsicTrendUpper and LeadingSpanA,
    ''' and NONE for IntrinsicTrendLower and LeadingSpanB.
    ''' </summary>
    <COTLanguageFunctions(), _
     CProperty("GAP_RNG_DOWN", _
               "OSGapTrader.CIndicatorOpenRangeLower", _
               "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function GapOpenRangeLower(ByVal nAfterHour As Integer, ByVal nAfterMin As Integer) As Single()
        ' If the filtered exception is caught, fRet is never assigned, so the function returns
        ' Nothing rather than an empty or zero-filled array.
        Dim fRet As Single()
        ' Passed to FilterNativeException in the exception filter and then appended to the logged
        ' stack trace under the NATIVE EXCEPTION INFO/STACK heading.
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Hour and minute become the two parameters of Open Range Lower, with False as
            ' PluginData's flag.
            fRet = PluginData("Open Range Lower", False, {nAfterHour, nAfterMin})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
            ' sees the exception's context; only exceptions the filter accepts reach this handler,
            ' and Err.Number and Err.Description describe ex because VB fills the Err object on
            ' entering a Catch block.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        ' Holds the series from PluginData, or Nothing after a logged failure; callers must handle
        ' both.
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("GAP_RNG_UP", "OSGapTrader.CIndicatorOpenRangeUpper", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function GapOpenRangeUpper(ByVal nAfterHour As Integer, ByVal nAfterMin As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Sends the same hour/minute array and the same False flag as GapOpenRangeLower, so
            ' the two calls differ only in which named indicator is resolved.
            fRet = PluginData("Open Range Upper", False, {nAfterHour, nAfterMin})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_CENTER", "OSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrend(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' The center line shares the Intrinsic Trend Line indicator with both bands; here the
            ' array is {fMajorPivotSense, 0, 0} and the flag is True.
            fRet = PluginData("Intrinsic Trend Line", True, {fMajorPivotSense, 0, 0})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_LOWER", "OSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function IntrinsicTrendLower(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Uses the same indicator and the same (sense, bandwidth, 0) layout as
            ' IntrinsicTrendUpper; the False flag is the only difference in the call.
            fRet = PluginData("Intrinsic Trend Line", False, {fMajorPivotSense, fBandwidth, 0})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_UPPER", "OSIntrinsicTrend.CIntrinsicTrendIndLine", "Plugins", "", "", "", CProperty.enuLongsShorts.Longs)> _
    Public Function IntrinsicTrendUpper(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Uses the True flag with the bandwidth in slot 1; this pairs with
            ' IntrinsicTrendLower, which sends an identical array with False.
            fRet = PluginData("Intrinsic Trend Line", True, {fMajorPivotSense, fBandwidth, 0})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_LENGTH", "OSIntrinsicTrend.CIntrinsicTrendIndLength", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrendLength(ByVal fMajorPivotSense As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' A one-element array, since the length indicator takes only the pivot sensitivity.
            fRet = PluginData("Intrinsic Trend Length", True, {fMajorPivotSense})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_SMOOTH", "OSIntrinsicTrend.CIntrinsicTrendIndSmoothness", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrendSmooth(ByVal fMajorPivotSense As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' As with IntrinsicTrendLength, only the sensitivity is sent; the name passed to
            ' PluginData picks the smoothness variant.
            fRet = PluginData("Intrinsic Trend Smoothness", True, {fMajorPivotSense})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_QUALITY", _
               "OSIntrinsicTrend.CIntrinsicTrendIndTrendQuality", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrendQuality(ByVal fMajorPivotSense As Single, ByVal fBandwidth As Single, ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Three slots in the order sense, bandwidth, period count; the mixed literal widens
            ' nPeriods to Single, so 20 arrives as 20.0.
            fRet = PluginData("Intrinsic Trend Quality", True, {fMajorPivotSense, fBandwidth, nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_SLOPE", "OSIntrinsicTrend.CIntrinsicTrendIndTrendSlope", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrendSlope(ByVal fMajorPivotSense As Single, ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Two slots, sense then period count.
            fRet = PluginData("Intrinsic Trend Slope", True, {fMajorPivotSense, nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IT_STRENGTH", "OSIntrinsicTrend.CIntrinsicTrendIndStrength", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function IntrinsicTrendStrength(ByVal fMajorPivotSense As Single, ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Same {sense, periods} layout as IntrinsicTrendSlope; only the indicator name
            ' changes.
            fRet = PluginData("Intrinsic Trend Strength", True, {fMajorPivotSense, nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IC_CONV", "OSIchiCloud.CConversionLine", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function ConversionLine(ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' The conversion and base lines each take a single period count, unlike the leading
            ' spans, which need all four cloud settings.
            fRet = PluginData("Ichi Conversion Line", True, {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IC_BASE", "OSIchiCloud.CBaseLine", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function BaseLine(ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Same single-period layout as ConversionLine, looked up as Ichi Base Line.
            fRet = PluginData("Ichi Base Line", True, {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IC_LSA", "OSIchiCloud.CIchiCloud", "Plugins", "", "", "", CProperty.enuLongsShorts.Longs)> _
    Public Function LeadingSpanA(ByVal nConversionPeriods As Integer, ByVal nBasePeriods As Integer, ByVal nSpanBPeriods As Integer, ByVal nLeadShift As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Four Integer slots in the order conversion periods, base periods, span-B periods,
            ' lead shift; LeadingSpanB sends this identical array with False, so the two spans
            ' differ only by the flag.
            fRet = PluginData("Ichi Cloud", True, {nConversionPeriods, nBasePeriods, nSpanBPeriods, nLeadShift})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("IC_LSB", "OSIchiCloud.CIchiCloud", "Plugins", "", "", "", CProperty.enuLongsShorts.NONE)> _
    Public Function LeadingSpanB(ByVal nConversionPeriods As Integer, ByVal nBasePeriods As Integer, ByVal nSpanBPeriods As Integer, ByVal nLeadShift As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' The flag is False here against True in LeadingSpanA, and the attribute marks this
            ' span NONE rather than Longs.
            fRet = PluginData("Ichi Cloud", False, {nConversionPeriods, nBasePeriods, nSpanBPeriods, nLeadShift})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("FCCI", "OSAdvancedCycleTraderTwo.CFocusedCCI", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function FCCI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Minimum then maximum period bound; FRSI uses the same two-slot layout.
            fRet = PluginData("Focused CCI", True, {nMinPeriods, nMaxPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("FRSI", "OSAdvancedCycleTraderTwo.CFocusedRelStrengthIndex", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function FRSI(ByVal nMinPeriods As Integer, ByVal nMaxPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Same {min, max} order as FCCI, resolved under the Focused RSI name.
            fRet = PluginData("Focused RSI", True, {nMinPeriods, nMaxPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("OSF", "OSAdvancedCycleTraderTwo.COptiSmooth", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function OSF(ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' A single period count with the True flag, which 18 of the 22 PluginData calls in
            ' this module use.
            fRet = PluginData("OptiSmooth Filter", True, {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("SmoothD", "OSAdvancedCycleTraderTwo.CSmoothD", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function SmoothD(ByVal nShortPeriods As Integer, ByVal nMaxPeriods As Integer, ByVal nTriggerPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Three Integer periods in the order short, max, trigger.
            fRet = PluginData("SmoothD", True, {nShortPeriods, nMaxPeriods, nTriggerPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("RSS", "OSRS1.CRS1SmoothStrength", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function RSS(ByVal nPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nUnits As Integer, ByVal sRefSymbol As String) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Routed through PluginDataRS1 because the reference symbol is a string and must be
            ' set via ParameterValueString; that helper returns zeros instead of throwing on a
            ' missing indicator, so this handler only sees exceptions raised inside it.
            fRet = PluginDataRS1("RS1 Smooth Strength", nPeriods, nSmoothingPeriods, nUnits, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

#Region "OSIndicatorLib - RS1"

    ''' <summary>
    ''' Creates the indicator from the key stored under sIndicatorName in
    ''' CLanguageLib.mcolIndicators, loads its numeric and string parameters, and requests
    ''' entry-filter data on SymbolData. On success, the values pass through CIndicatorLib.CleanData
    ''' and are returned. If the name is absent or GetEntryFilterData returns False, the VBA failure
    ''' flag is raised and a zero-filled series is returned.
    ''' </summary>
    Private Function PluginDataRS1(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal nSmoothingPeriods As Integer, ByVal nUnits As Integer, ByVal sRefSymbol As String) As Single()
        ' Slot 3 holds 0 as a numeric placeholder; the loop below copies fParams by index, so the
        ' indicator must report at most four parameters or the copy indexes past this array.
        Dim fParams() As Single = {nPeriods, nSmoothingPeriods, nUnits, 0}
        Dim sGuid As String
        Dim oInd As CIndicatorBase
        Dim nLoop As Integer
        Dim afirVals() As Single, afirRVI() As Single
        Dim bTrigger As Boolean
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sGuid = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
            ' The key read from the collection, converted with CStr, decides which indicator
            ' object gdelCreatePlottable returns.
            oInd = gdelCreatePlottable(sGuid)
            For nLoop = 0 To oInd.NumParameters - 1 : oInd.ParameterValue(nLoop) = fParams(nLoop) : Next
            ' The reference symbol is set as the string value of slot 3, the same slot that
            ' received the numeric 0.
            oInd.ParameterValueString(3) = sRefSymbol
            ' A new CIndicatorLib instance is passed on every call; only afirVals is used
            ' afterwards, and afirRVI and bTrigger are discarded.
            If oInd.GetEntryFilterData(SymbolData, New CIndicatorLib, afirVals, afirRVI, bTrigger) Then
                CIndicatorLib.CleanData(afirVals)
                Return afirVals
            End If
        End If
        ' Reached when the name is not registered or the data request reports failure; for
        ' example, with SymbolData.NumRec = 500, ReDim afirVals(499) yields 500 elements, all 0,
        ' so the caller still gets one value per record.
        _SetVBAFailure(True)
        ReDim afirVals(SymbolData.NumRec - 1)
        Return afirVals
    End Function

#End Region

    <COTLanguageFunctions(), _
     CProperty("MF", "OSIndi.CIndMoneyFlow", "Indicator", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function MF(ByVal nPeriods As Integer) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Money Flow is registered under the Indicator category instead of Plugins, yet it is
            ' fetched through PluginData with the same single-period layout.
            fRet = PluginData("Money Flow", True, {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("RelMom", "OSIndi.CIndRelativeMomentum", "Indicator", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function RelMom(ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Routed through PluginDataRelMom because the reference symbol has to be set as a
            ' string parameter rather than packed into the Single array.
            fRet = PluginDataRelMom("Relative Momentum", nPeriods, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

#Region "OSIndicatorLib - RelMom"

    ''' <summary>
    ''' Follows the same flow as PluginDataRS1 with a two-slot array: the period count in slot 0,
    ''' and slot 1 holding 0 numerically with the reference symbol as its string value. The same
    ''' zero-series fallback and VBA failure flag apply on a missing name or a False result.
    ''' </summary>
    Private Function PluginDataRelMom(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim fParams() As Single = {nPeriods, 0}
        Dim sGuid As String
        Dim oInd As CIndicatorBase
        Dim nLoop As Integer
        Dim afirVals() As Single, afirRVI() As Single
        Dim bTrigger As Boolean
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sGuid = CStr(CLanguageLib.mcolIndicators.Item(sIndicatorName))
            oInd = gdelCreatePlottable(sGuid)
            ' Copies NumParameters values from the two-element fParams, so the Relative Momentum
            ' indicator must report at most two parameters.
            For nLoop = 0 To oInd.NumParameters - 1 : oInd.ParameterValue(nLoop) = fParams(nLoop) : Next
            oInd.ParameterValueString(1) = sRefSymbol
            If oInd.GetEntryFilterData(SymbolData, New CIndicatorLib, afirVals, afirRVI, bTrigger) Then
                CIndicatorLib.CleanData(afirVals)
                Return afirVals
            End If
        End If
        _SetVBAFailure(True)
        ' With NumRec = 0 this is ReDim afirVals(-1), which VB accepts as an empty array; with
        ' NumRec = 1 it is a single zero.
        ReDim afirVals(SymbolData.NumRec - 1)
        Return afirVals
    End Function

#End Region

    <COTLanguageFunctions(), _
     CProperty("Fib", "OSFibonacciTrader.CIndFibLevel", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function Fib(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal fLevel As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Sensitivity, ATR period count and level, in that order.
            fRet = PluginData("Fibonacci Level", True, {fSensitivity, nATRPeriods, fLevel})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("HRI", "OSFibonacciTrader.CIndHarmonicRetracement", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function HRI(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal bUseMinorLevels As Boolean) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Under VB conversion rules, CSng turns True into -1 and False into 0, so the
            ' indicator receives -1 (not 1) when minor levels are requested; the fourth slot is a
            ' fixed 0.
            fRet = PluginData("Harmonic Retracement", True, {fSensitivity, nATRPeriods, CSng(bUseMinorLevels), 0})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

    <COTLanguageFunctions(), _
     CProperty("MVX15", "OSMVX15.CMVX15Indicator", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
    Public Function MVX15(ByVal fSensitivity As Single) As Single()
        Dim fRet As Single()
        Dim sNativeErrInfo As String = String.Empty
        Try
            ' Single-parameter call: only the sensitivity is sent.
            fRet = PluginData("MVX-15 Indicator", True, {fSensitivity})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers, sNativeErrInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrInfo, False)
        End Try
        Return fRet
    End Function

End Module
