' Wraps the shared native indicator engine moIndicators so that scripts can compute moving
' averages, volume indices, parabolic SAR, oscillators and random-walk values over price series.
' Most indicators come in pairs. The overload without series arguments reads the loaded symbol's
' close, high, low or volume arrays from SymbolData and hands them to the overload that takes
' explicit arrays. That worker asks the engine for the whole series (start 0, count equal to the
' input length), cleans the result with CIndicatorLib.CleanData, and raises the shared failure
' flag through _SetVBAFailure(True) when either step returns False. Exceptions accepted by
' modOTError.FilterNativeException are logged together with native stack text instead of
' propagating.
Imports System.Runtime.InteropServices
Imports Editor
Imports OSIndi
Imports EldeLin

Partial Public Module _modIndicators
#Region "Universal Links To Custom Plugins"
#Region "Series"
#End Region
#Region "Traditional"
#End Region
#End Region

#Region "Custom Plugins"
    '///////////////////////////////////////////////////////////////////////////////////////////////////
    'GLOBAL INDICATOR INSTANCES, TO PREVENT DATA LOSS, ALWAYS USE THESE INSTANCES IN
    'ALL YOUR OWN CUSTOM CODE (EXCEPT @ "SYMBOLS") BELOW THIS POINT IN THIS MODULE
    '///////////////////////////////////////////////////////////////////////////////////////////////////

#Region "Indicator Wrappers"
    ''' <summary>
    ''' Triangular moving average of any series. The sixth CProperty argument names the input series
    ''' an indicator reads. "C" here matches the close-driven wrappers, and the "C,V", "V" and
    ''' "H,L,C" tags below line up with the SymbolData arrays that their parameterless overloads
    ''' pass along.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("TMA", "OSIndi.CTriangularMovingAverage", "Indicator", , , "C")>
    Public Function MovingAverageTriangular(afData() As Single, nPeriods As Integer) As Single()
        ' Declared outside the Try because a Try-block local is not visible to the Catch filter or
        ' handler; the filter receives it and its text is appended to the logged stack.
        Dim sNativeError As String = String.Empty
        Try
            ' Left unallocated here; a successful engine call supplies the values, and the failure
            ' branch below sizes the array itself.
            Dim adTMA() As Single
            'And send to DLL to start calcs...process each bar
            If moIndicators.indTriangularMovingAverage(0, afData.Length, afData, nPeriods, adTMA) Then
                ' A False from CleanData only raises the failure flag; the array is still returned
                ' as CleanData left it.
                If Not CIndicatorLib.CleanData(adTMA) Then _SetVBAFailure(True)
            Else
                ' When the engine reports failure, the flag is set and the result is replaced by a
                ' zero-filled array the length of the input, so callers still get one value per
                ' bar instead of Nothing. For example, 250 bars gives ReDim adTMA(249), which is
                ' 250 zeros, and an empty input gives ReDim(-1), which is a zero-length array.
                _SetVBAFailure(True)
                ReDim adTMA(afData.Length - 1)
            End If
            Return adTMA

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            ' Reached only when FilterNativeException returns True; any other exception propagates
            ' to the caller. After logging, the function ends without a Return, so the caller
            ' receives Nothing rather than an array.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Weighted moving average of the symbol's closing prices, computed by the array overload
    ''' below.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("WMA", "OSIndi.CWeightedMovAvg", "Indicator", , , "C")>
    Public Function MovingAverageWeighted(nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return MovingAverageWeighted(SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Weighted moving average over afData, processed from bar 0 through afData.Length - 1 by
    ''' indWeightedMovAvg.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("WMA", "OSIndi.CWeightedMovAvg", "Indicator", , , "C")>
    Public Function MovingAverageWeighted(afData() As Single, nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim adWMA() As Single
            'And send to DLL to start calcs...process each bar
            If moIndicators.indWeightedMovAvg(0, afData.Length, afData, nPeriods, adWMA) Then
                ' Same rule as the triangular average: a failed clean flags the failure but keeps
                ' the array.
                If Not CIndicatorLib.CleanData(adWMA) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback keeps the output length equal to afData.Length, with every value zero.
                ReDim adWMA(afData.Length - 1)
            End If
            Return adWMA

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Zero-lag exponential moving average of the symbol's closes; nPeriods is passed through
    ''' unchanged.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("ZMA", "OSIndi.CZeroLagExpMovAvg", "Indicator", , , "C")>
    Public Function MovingAverageZeroLagExponential(nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return MovingAverageZeroLagExponential(SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the zero-lag average; it follows the same call, clean and fallback sequence as
    ''' the other wrappers, using indZeroLagExponentialMovingAverage.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("ZMA", "OSIndi.CZeroLagExpMovAvg", "Indicator", , , "C")>
    Public Function MovingAverageZeroLagExponential(afData() As Single, nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim adZMA() As Single
            'And send to DLL to start calcs...process each bar
            If moIndicators.indZeroLagExponentialMovingAverage(0, afData.Length, afData, nPeriods, adZMA) Then
                If Not CIndicatorLib.CleanData(adZMA) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' With 100 input bars, a failed engine call yields 100 zeros here, so a caller
                ' that plots or compares bar by bar does not hit an index mismatch.
                ReDim adZMA(afData.Length - 1)
            End If
            Return adZMA

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Bars percentage goes through PluginData with the key "BarsPerc" instead of moIndicators.
    ''' This wrapper itself makes no CleanData call, sets no failure flag and builds no zero-filled
    ''' fallback; its result is whatever PluginData returns for nPeriods.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("BARSPERC", "OSIndi.CBarsPerc", "Indicator", , , "C")>
    Public Function BarsPercentage(nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return PluginData("BarsPerc", True, nPeriods)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////
    'GENERAL FUNCTIONS
    '/////////////////////////////////////////////////////////////////////////////////////
    <COTLanguageFunctions()>
    <CProperty("NVI", "OSIndi.CNegVolIndex", "Indicator", , , "C,V")>
    Public Function NegativeVolumeIndex() As Single()
        ' Negative volume index of the loaded symbol, reading close and volume to match the "C,V"
        ' tag.
        Dim sNativeError As String = String.Empty
        Try
            Return NegativeVolumeIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the negative volume index. The bar count comes from afClose alone, so callers
    ''' should pass an afVolume of the same length, since the engine is asked for afClose.Length
    ''' entries of both.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("NVI", "OSIndi.CNegVolIndex", "Indicator", , , "C,V")>
    Public Function NegativeVolumeIndex(afClose() As Single, afVolume() As Single) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afNVI() As Single
            ' One engine call covers bars 0 through afClose.Length - 1 of both series and fills
            ' afNVI.
            If moIndicators.indNegVolumeIndex(0, afClose.Length, afClose, afVolume, afNVI) Then
                If Not CIndicatorLib.CleanData(afNVI) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afClose, not afVolume.
                ReDim afNVI(afClose.Length - 1)
            End If
            Return afNVI

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' On-balance volume of the loaded symbol, built from its close and volume arrays.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("OBV", "OSIndi.COnBalanceVolume", "Indicator", , , "C,V")>
    Public Function OnBalanceVolume() As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return OnBalanceVolume(SymbolData.ArrClose, SymbolData.ArrVolume)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for on-balance volume. As with the volume indices, the close array sets the bar count
    ''' and the volume array is expected to match it.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("OBV", "OSIndi.COnBalanceVolume", "Indicator", , , "C,V")>
    Public Function OnBalanceVolume(afClose() As Single, afVolume() As Single) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afRes() As Single
            If moIndicators.indOnBalanceVol(0, afClose.Length, afClose, afVolume, afRes) Then
                If Not CIndicatorLib.CleanData(afRes) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback sized to the close series.
                ReDim afRes(afClose.Length - 1)
            End If
            Return afRes

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Parabolic SAR of the loaded symbol's high, low and close arrays; fSARStep and fSARMax pass
    ''' through unchanged to the array overload.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("SAR", "OSIndi.CParabolicSAR", "Indicator", , , "H,L,C")>
    Public Function ParabolicSAR(ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return ParabolicSAR(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, fSARStep, fSARMax)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for parabolic SAR. The count comes from afHigh.Length only, so afLow and afClose
    ''' should be the same length as afHigh.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("SAR", "OSIndi.CParabolicSAR", "Indicator", , , "H,L,C")>
    Public Function ParabolicSAR(afHigh() As Single, afLow() As Single, afClose() As Single, ByVal fSARStep As Single, ByVal fSARMax As Single) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afSAR() As Single
            ' Both SAR settings go to the engine in this order, step first and then maximum, so
            ' swapping the arguments changes the result.
            If moIndicators.indParabolicSAR(0, afHigh.Length, afHigh, afLow, afClose, fSARStep, fSARMax, afSAR) Then
                If Not CIndicatorLib.CleanData(afSAR) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback uses afHigh's length, consistent with the count passed to the
                ' engine.
                ReDim afSAR(afHigh.Length - 1)
            End If
            Return afSAR

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Percentage volume oscillator of the loaded symbol, reading only its volume, which matches
    ''' the "V" tag.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PCTVOL", "OSIndi.CPercVolOscillator", "Indicator", , , "V")>
    Public Function PercentageVolumeOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return PercentageVolumeOscillator(SymbolData.ArrVolume, nPeriods1, nPeriods2)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the volume oscillator; nPeriods1 and nPeriods2 are forwarded in the same order
    ''' they arrive.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PCTVOL", "OSIndi.CPercVolOscillator", "Indicator", , , "V")>
    Public Function PercentageVolumeOscillator(ByVal afVolume() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afOscillator() As Single

            If moIndicators.indPercentageVolumeOscillator(0, afVolume.Length, afVolume, nPeriods1, nPeriods2, afOscillator) Then
                If Not CIndicatorLib.CleanData(afOscillator) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The fallback is sized from afVolume, the only input series.
                ReDim afOscillator(afVolume.Length - 1)
            End If
            Return afOscillator

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Positive volume index of the loaded symbol from close and volume; it mirrors the negative
    ''' index wrapper but calls indPosVolumeIndex.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PVI", "OSIndi.CPosVolIndex", "Indicator", , , "C,V")>
    Public Function PositiveVolumeIndex() As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return PositiveVolumeIndex(SymbolData.ArrClose, SymbolData.ArrVolume)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the positive volume index; afClose sets the bar count for both inputs.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PVI", "OSIndi.CPosVolIndex", "Indicator", , , "C,V")>
    Public Function PositiveVolumeIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afPVI() As Single
            If moIndicators.indPosVolumeIndex(0, afClose.Length, afClose, afVolume, afPVI) Then
                If Not CIndicatorLib.CleanData(afPVI) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Same zero-filled fallback rule, sized from afClose.
                ReDim afPVI(afClose.Length - 1)
            End If
            Return afPVI

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    '/////////////////////////////////////////////////////////////////////////////////////
    'MOMENTUM FUNCTIONS
    '/////////////////////////////////////////////////////////////////////////////////////
    <COTLanguageFunctions()>
    <CProperty("PRO", "OSIndi.CPriceOscillator", "Indicator", , , "C")>
    Public Function PriceOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        ' Price oscillator over the symbol's closes, with the two periods passed through in order.
        Dim sNativeError As String = String.Empty
        Try
            Return PriceOscillator(SymbolData.ArrClose, nPeriods1, nPeriods2)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the price oscillator on any series. A call such as PriceOscillator(afData, 10,
    ''' 20) sends 0, afData.Length, afData, 10 and 20 to indPriceOscillator.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("PRO", "OSIndi.CPriceOscillator", "Indicator", , , "C")>
    Public Function PriceOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afPC() As Single

            If moIndicators.indPriceOscillator(0, afData.Length, afData, nPeriods1, nPeriods2, afPC) Then
                If Not CIndicatorLib.CleanData(afPC) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback length equals afData.Length.
                ReDim afPC(afData.Length - 1)
            End If

            Return afPC

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Price rate of change over the symbol's closes.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("ROC", "OSIndi.CPriceRateChange", "Indicator", , , "C")>
    Public Function PriceRateOfChange(ByVal nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return PriceRateOfChange(SymbolData.ArrClose, nPeriods)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the rate of change, covering the full length of afData with one engine call.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("ROC", "OSIndi.CPriceRateChange", "Indicator", , , "C")>
    Public Function PriceRateOfChange(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Dim afRoc() As Single
            If moIndicators.indPriceRateOfChange(0, afData.Length, afData, nPeriods, afRoc) Then
                If Not CIndicatorLib.CleanData(afRoc) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-filled fallback sized to afData.
                ReDim afRoc(afData.Length - 1)
            End If
            Return afRoc

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Random-walk high of the loaded symbol. It is tagged Longs in CProperty, while the low
    ''' counterpart below is tagged Shorts; both read high, low and close.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("RWI_HIGH", "OSIndi.CRandomWalk", "Indicator", , , "H,L,C", CProperty.enuLongsShorts.Longs)>
    Public Function RandomWalkHigh(nLBMin As Integer, nLBMax As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return RandomWalkHigh(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nLBMin, nLBMax)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Worker for the random-walk high; nLBMin and nLBMax are passed to the engine as they arrive.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("RWI_HIGH", "OSIndi.CRandomWalk", "Indicator", , , "H,L,C", CProperty.enuLongsShorts.Longs)>
    Public Function RandomWalkHigh(afHigh() As Single, afLow() As Single, afClose() As Single, nLBMin As Integer, nLBMax As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            ' One engine call fills three outputs (high, low and the ATR-named array), but only
            ' afRWIHigh is returned. None of the three arrays is kept, so RandomWalkLow goes
            ' through its own overload.
            Dim afRWIHigh() As Single
            Dim afRWILow() As Single
            Dim afATR() As Single
            If moIndicators.indRandomWalk(0, afHigh.Length, afHigh, afLow, afClose, nLBMin, nLBMax, afRWIHigh, afRWILow, afATR) Then
                ' Only the high series is cleaned, and only its failure raises the flag; afRWILow
                ' and afATR are never checked.
                If Not CIndicatorLib.CleanData(afRWIHigh) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback sized from afHigh, the array that supplied the engine's count.
                ReDim afRWIHigh(afHigh.Length - 1)
            End If
            Return afRWIHigh

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

    ''' <summary>
    ''' Random-walk low of the loaded symbol. It passes the symbol's high, low and close plus both
    ''' lookback bounds unchanged to the RandomWalkLow overload that takes explicit arrays.
    ''' </summary>
    <COTLanguageFunctions()>
    <CProperty("RWI_LOW", "OSIndi.CRandomWalk", "Indicator", , , "H,L,C", CProperty.enuLongsShorts.Shorts)>
    Public Function RandomWalkLow(nLBMin As Integer, nLBMax As Integer) As Single()
        Dim sNativeError As String = String.Empty
        Try
            Return RandomWalkLow(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nLBMin, nLBMax)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            ' Same logging path as the other wrappers; after a logged exception the caller
            ' receives Nothing.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function

#End Region

#End Region

End Module
