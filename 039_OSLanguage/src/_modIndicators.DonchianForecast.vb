' Exposes a set of technical indicators to the scripting language as functions that return one
' Single per bar: commodity selection index, detrended price oscillator, directional index minus
' and plus, Donchian channel direction and its upper and lower bands, ease of movement, force
' index, and forecast oscillator with its trigger. Each indicator comes as a pair of overloads.
' The short one reads the current bars from SymbolData and passes them to the full one. The full
' one asks moIndicators for the series over a bar range starting at 0 and runs
' CIndicatorLib.CleanData on the output. On any failure it calls _SetVBAFailure(True) and returns
' a zero-filled array of the same length as the input.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSGraphs
Imports Editor
Imports OSIndi
Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

    ''' <summary>
    ''' Reads high, low and close from the current symbol and hands them to the array overload
    ''' below, so both overloads follow the same rules.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("CSI", "OSIndi.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function CommoditySelectionIndex(ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        ' Starts empty. FilterNativeException writes its extra diagnostic text here while the
        ' exception filter is evaluated, before the Catch body runs.
        Dim sNativeInfo As String = String.Empty
        Try
            ' The array overload has its own filtered Catch, so this one only sees exceptions that
            ' the inner filter let through, or ones thrown while SymbolData builds the arrays.
            Return CommoditySelectionIndex(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods, fCommission)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            ' There is no Return on this path, so after logging the function ends with its default
            ' result, Nothing, rather than an array. When FilterNativeException returns False, the
            ' exception is not caught here and keeps travelling up to the caller.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The full overload. It still reads SymbolData for the symbol type, margin and price factor,
    ''' so even explicitly passed arrays are scored against the current symbol's contract details.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("CSI", "OSIndi.CCommoditySelectionIndex", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function CommoditySelectionIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fCommission As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        ' Declared outside the Try and set to Nothing so the Finally block can test and dispose it
        ' on every path, including when the cast below throws.
        Dim msymbol As INSSymbol = Nothing
        Try
            Dim nFirst As Integer = 0
            ' Here the range end is the bar count, afHigh.Length, and afHigh alone decides it, so
            ' afLow and afClose are expected to be at least as long.
            Dim nLast As Integer = afHigh.Length
            ' Casts SymbolData to IOTDP to reach the symbol object. It supplies Margin and
            ' PriceFactor, which the calculation takes as inputs.
            msymbol = CType(SymbolData, IOTDP).GetSymbolObject()
            ' AndAlso short-circuits, so for any symbol that is not a future the indicator is
            ' never called and control goes to the zero-fill branch. A True result means retvals
            ' now holds the computed series.
            If SymbolData.SymbolType = enuSymbolType.enuSymbolTypeFuture AndAlso moIndicators.indCommoditySelectionIndex(nFirst, nLast, afHigh, afLow, afClose, msymbol.Margin, msymbol.PriceFactor, nPeriods, fCommission, retvals) = True Then
                ' A successful calculation is still reported as a script failure when CleanData
                ' returns False, but the array is returned anyway.
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' ReDim on a Single array yields zeros, so with 250 input bars this returns
                ' retvals(0 To 249), all 0. Charting code always gets one value per bar, even for
                ' a stock symbol or a failed call.
                ReDim retvals(afHigh.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        Finally
            ' Runs after the Return value is taken and also after a caught exception, releasing
            ' the symbol object obtained for this call.
            If msymbol IsNot Nothing Then msymbol.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Forwards the closing prices of the current symbol, the only input this oscillator uses.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DPO", "OSIndi.CDetrendedPriceOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function DetrendedPriceOscillator(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DetrendedPriceOscillator(SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as the other full overloads, but it needs no symbol details, so it works on any
    ''' symbol type.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DPO", "OSIndi.CDetrendedPriceOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function DetrendedPriceOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            ' The range end passed is the element count, not the last index.
            Dim nLast As Integer = afData.Length
            ' Success leaves the oscillator series in retvals. It is then run through CleanData
            ' before it is returned.
            If moIndicators.indDetrendedPriceOscillator(nFirst, nLast, afData, nPeriods, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback length follows afData, the single input series, so the caller can index
                ' result and input together.
                ReDim retvals(afData.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards high, low and close of the current symbol together with the period count.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DI_MINUS", "OSIndi.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function DirectionalIndexMinus(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DirectionalIndexMinus(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Arguments reach the library in a different order from the other indicators here: the period
    ''' count comes before the price arrays.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DI_MINUS", "OSIndi.CDirectionalIndexMinus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function DirectionalIndexMinus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            ' Unlike the channel and oscillator calls above, the range end here is the last index,
            ' afHigh.Length - 1. Changing it to the count would shift the range given to the
            ' library.
            Dim nLast As Integer = afHigh.Length - 1
            If moIndicators.indDirectionalIndexMinus(nFirst, nLast, nPeriods, afHigh, afLow, afClose, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' The zero-filled fallback is sized by afHigh.Length, so for 100 bars it has 100
                ' elements, matching a normal result in length.
                ReDim retvals(afHigh.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the current symbol's high, low and close. It mirrors DirectionalIndexMinus, so
    ''' changes to one usually belong in the other.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DI_PLUS", "OSIndi.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function DirectionalIndexPlus(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DirectionalIndexPlus(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrClose(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    <COTLanguageFunctions()> <CProperty("DI_PLUS", "OSIndi.CDirectionalIndexPlus", "Indicator", "", "", "H,L,C", CProperty.enuLongsShorts.Both)> Public Function DirectionalIndexPlus(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            ' Uses the last index as the range end, the same convention as the minus side.
            Dim nLast As Integer = afHigh.Length - 1
            If moIndicators.indDirectionalIndexPlus(nFirst, nLast, nPeriods, afHigh, afLow, afClose, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                ' Sets the script failure flag before building the zero array, so callers can tell
                ' a zero series from real data.
                _SetVBAFailure(True)
                ReDim retvals(afHigh.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The Donchian channel direction takes close first, then high and low, as the attribute's
    ''' "C,H,L" input list also shows.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DCD", "OSIndi.CDonchianChannelDirection", "Indicator", "", "", "C,H,L", CProperty.enuLongsShorts.Both)> Public Function DonchianChannelDirection(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DonchianChannelDirection(SymbolData.ArrClose(), SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' nOffset is passed straight to the library together with nPeriods. No range check is made on
    ''' either value here.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DCD", "OSIndi.CDonchianChannelDirection", "Indicator", "", "", "C,H,L", CProperty.enuLongsShorts.Both)> Public Function DonchianChannelDirection(ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            ' The range end is afHigh.Length, while the fallback below is sized from afClose. Both
            ' arrays are assumed to have the same length.
            Dim nLast As Integer = afHigh.Length
            If moIndicators.indDonchianChannelDirection(nFirst, nLast, afClose, afHigh, afLow, nPeriods, nOffset, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Falls back to zeros sized by the close series, which is the first input this
                ' indicator takes.
                ReDim retvals(afClose.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The attribute marks this band for long positions, while DonchianChannelLower is marked for
    ''' shorts.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DC_UPPER", "OSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Longs)> Public Function DonchianChannelUpper(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DonchianChannelUpper(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Computes both bands through the same library call and returns only the upper one. A script
    ''' that needs both bands therefore runs the calculation twice.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DC_UPPER", "OSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Longs)> Public Function DonchianChannelUpper(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        ' aLower is needed only because the library call fills both bands. It is discarded once
        ' the function returns.
        Dim aUpper() As Single, aLower() As Single
        Try
            Dim nFirst As Integer = 0
            Dim nLast As Integer = afHigh.Length
            ' Only aUpper is cleaned and checked. Problems in the unused lower band do not set the
            ' failure flag.
            If moIndicators.indDonchianChannels(nFirst, nLast, afHigh, afLow, nPeriods, nOffset, aUpper, aLower) = True Then
                If CIndicatorLib.CleanData(aUpper) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim aUpper(afHigh.Length - 1)
            End If
            ' Returns either the cleaned upper band or the zero fallback. The length equals
            ' afHigh.Length in both cases.
            Return aUpper
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards high and low even though only the lower band is returned, because the shared
    ''' channel calculation needs both series.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DC_LOWER", "OSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Shorts)> Public Function DonchianChannelLower(ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return DonchianChannelLower(SymbolData.ArrHigh(), SymbolData.ArrLow(), nPeriods, nOffset)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Mirror of DonchianChannelUpper. The only difference is which of the two output arrays is
    ''' cleaned, zero-filled and returned.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("DC_LOWER", "OSIndi.CDonchianChannels", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Shorts)> Public Function DonchianChannelLower(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByVal nOffset As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim aUpper() As Single, aLower() As Single
        Try
            Dim nFirst As Integer = 0
            Dim nLast As Integer = afHigh.Length
            ' Here aUpper is the discarded by-product, and only aLower goes through CleanData.
            If moIndicators.indDonchianChannels(nFirst, nLast, afHigh, afLow, nPeriods, nOffset, aUpper, aLower) = True Then
                If CIndicatorLib.CleanData(aLower) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim aLower(afHigh.Length - 1)
            End If
            Return aLower
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Reads volume alongside high and low, so a symbol whose volume series is all zero gives the
    ''' library zero volume to work with.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("EOM", "OSIndi.CEaseofMovement", "Indicator", "", "", "H,L,V", CProperty.enuLongsShorts.Both)> Public Function EaseOfMovement(ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return EaseOfMovement(SymbolData.ArrHigh(), SymbolData.ArrLow(), SymbolData.ArrVolume(), nPeriods)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' nPeriods is handed to the library unchanged. The range covers all afHigh.Length bars from
    ''' index 0.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("EOM", "OSIndi.CEaseofMovement", "Indicator", "", "", "H,L,V", CProperty.enuLongsShorts.Both)> Public Function EaseOfMovement(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            Dim nLast As Integer = afHigh.Length
            ' Volume is the third input, after high and low, matching the "H,L,V" list in the
            ' attribute.
            If moIndicators.indEaseOfMovement(nFirst, nLast, afHigh, afLow, afVolume, nPeriods, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim retvals(afHigh.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Takes no period argument. The force index is computed from the current symbol's close and
    ''' volume alone.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FORCE", "OSIndi.CForceIndex", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> Public Function ForceIndex() As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return ForceIndex(SymbolData.ArrClose(), SymbolData.ArrVolume())
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' The range end comes from afClose, so afVolume is expected to have at least as many elements
    ''' as the closes.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FORCE", "OSIndi.CForceIndex", "Indicator", "", "", "C,V", CProperty.enuLongsShorts.Both)> Public Function ForceIndex(ByVal afClose() As Single, ByVal afVolume() As Single) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim retvals() As Single
        Try
            Dim nFirst As Integer = 0
            Dim nLast As Integer = afClose.Length
            If moIndicators.indForceIndex(nFirst, nLast, afClose, afVolume, retvals) = True Then
                If CIndicatorLib.CleanData(retvals) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Fallback size follows afClose. For 60 closes the caller gets 60 zeros and the
                ' failure flag is set.
                ReDim retvals(afClose.Length - 1)
            End If
            Return retvals
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' nPeriods1 and nPeriods2 are forwarded in order, along with the current symbol's closing
    ''' prices.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FOSC", "OSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillator(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return ForecastOscillator(SymbolData.ArrClose(), nPeriods1, nPeriods2)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the main oscillator line. ForecastOscillatorTrigger below makes the same library
    ''' call and returns the second output instead.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FOSC", "OSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillator(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim FOSC_Values() As Single, FOSC_TriggerValues() As Single
        Try
            Dim nFirst As Integer = 0
            ' Like the directional index calls, this passes the last index, afData.Length - 1, as
            ' the range end.
            Dim nLast As Integer = afData.Length - 1
            ' The single call fills both FOSC_Values and FOSC_TriggerValues. Only the first is
            ' checked and returned here.
            If moIndicators.indForecastOscillator(nFirst, nLast, nPeriods1, nPeriods2, afData, FOSC_Values, FOSC_TriggerValues) = True Then
                If CIndicatorLib.CleanData(FOSC_Values) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ReDim FOSC_Values(afData.Length - 1)
            End If
            Return FOSC_Values
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the closes and both period counts. For the same arguments it gives the trigger
    ''' series that pairs with ForecastOscillator.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FOSC_TRIGGER", "OSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillatorTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Return ForecastOscillatorTrigger(SymbolData.ArrClose(), nPeriods1, nPeriods2)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Repeats the full oscillator calculation and keeps only the trigger output. Calling both
    ''' functions means computing the oscillator twice.
    ''' </summary>
    <COTLanguageFunctions()> <CProperty("FOSC_TRIGGER", "OSIndi.CForecastOscillator", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> Public Function ForecastOscillatorTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Dim FOSC_Values() As Single, FOSC_TriggerValues() As Single
        Try
            Dim nFirst As Integer = 0
            Dim nLast As Integer = afData.Length - 1
            ' Arguments are identical to those in ForecastOscillator, so on success both functions
            ' see the same pair of output series.
            If moIndicators.indForecastOscillator(nFirst, nLast, nPeriods1, nPeriods2, afData, FOSC_Values, FOSC_TriggerValues) = True Then
                If CIndicatorLib.CleanData(FOSC_TriggerValues) = False Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)
                ' Zero-fills the trigger array to afData.Length elements when the calculation
                ' reports failure, so its length matches the input.
                ReDim FOSC_TriggerValues(afData.Length - 1)
            End If
            Return FOSC_TriggerValues
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo) = True
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Module
