' Exposes price indicators (mass index, median price, momentum, money flow index, envelopes and
' several moving averages) as language functions, each in two overloads. The overload without
' arrays reads the current symbol's series from SymbolData and forwards them to the overload that
' takes arrays. That overload calls the matching moIndicators routine over the whole range from
' index 0. A successful result goes through CIndicatorLib.CleanData. A failed call raises the
' shared failure flag through _SetVBAFailure and is replaced by a zero array as long as the input.
' Exceptions are caught and logged only when modOTError.FilterNativeException accepts them;
' otherwise they propagate to the caller.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports EldeLin.CIndicatorLibBase
Imports EldeLin.DataVars_CIndicatorlLibBase
Imports OSIndi.CIndicatorLib
Imports EldeLin
Imports Editor
Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

    ''' <summary>
    ''' Convenience overload that supplies the symbol's high and low series, so all range handling
    ''' and failure mapping stay in the array overload below. If the inner overload's filter rejects
    ''' an exception, this overload's filter is consulted again before the exception leaves.
    ''' </summary>
    <CProperty("MASSI", "OSIndi.CMassIndex", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MassIndex(nPeriods1 As Integer, nPeriods2 As Integer) As Single()
        ' Starts empty and is handed to the exception filter; the handler appends whatever text it
        ' holds afterwards. It therefore has to exist before the Try, because the filter runs
        ' before the Catch body.
        Dim sStackDescription As String = String.Empty

        Try

            ' Assigning the function name sets the return value. If an exception is caught, this
            ' assignment never completes and the caller receives Nothing rather than a zero array.
            MassIndex = MassIndex(
            SymbolData.ArrHigh(),
            SymbolData.ArrLow(),
            nPeriods1,
            nPeriods2)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            ' The detail text joins the managed stack trace with the native stack description
            ' gathered by the filter. Err.Number and Err.Description are read from the VB Err
            ' object at catch time.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core overload that works on arrays supplied by the caller, so it can be applied to derived
    ''' series and not only to the symbol's raw high and low.
    ''' </summary>
    <CProperty("MASSI", "OSIndi.CMassIndex", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MassIndex(afHigh() As Single,
               afLow() As Single,
               nPeriods1 As Integer,
               nPeriods2 As Integer) As Single()
        Dim sStackDescription As String = String.Empty
        ' Left unallocated. The indicator routine receives it as its output argument and fills it
        ' on success; on failure it is sized further down instead.
        Dim afResult() As Single


        Try

            ' The range always starts at index 0 and its count comes from afHigh alone, so afLow
            ' is expected to be at least as long. If afHigh is Nothing, reading Length throws
            ' before the routine is called, and that exception is handled only if the filter
            ' accepts it.
            If moIndicators.indMassIndex(
                0,
                afHigh.Length,
                afHigh,
                afLow,
                nPeriods1,
                nPeriods2,
                afResult) Then

                ' Success from the routine does not guarantee a clean outcome. When CleanData
                ' returns False, the array is still returned, but the shared failure flag is
                ' raised for the caller to inspect.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' The zero-filled fallback keeps the output aligned with the input bars. With 250
                ' bars, ReDim afResult(249) gives 250 zeros at indices 0 to 249. An empty input
                ' gives ReDim afResult(-1), which is an empty array.
                ReDim afResult(afHigh.Length - 1)

            End If

            ' On the failure branch the returned length always equals the input length. On the
            ' success branch it is whatever the routine produced.
            MassIndex = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper that feeds the symbol's high and low series to the array overload. It uses the same
    ''' forwarding and catch pattern as MassIndex.
    ''' </summary>
    <CProperty("MP", "OSIndi.CMedianPrice", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MedianPrice() As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MedianPrice = MedianPrice(
            SymbolData.ArrHigh(),
            SymbolData.ArrLow())

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Array overload with no period arguments: the routine gets only the range and the two series.
    ''' </summary>
    <CProperty("MP", "OSIndi.CMedianPrice", "Indicator", "", "", "H,L", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MedianPrice(afHigh() As Single,
               afLow() As Single) As Single()
        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' Same contract as indMassIndex: start 0, count taken from afHigh, result returned
            ' through the last argument.
            If moIndicators.indMedianPrice(
                0,
                afHigh.Length,
                afHigh,
                afLow,
                afResult) Then

                ' A False result from CleanData marks the run as failed but still returns the
                ' computed values.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' Zero array of afHigh's length, so a failed median still lines up bar for bar
                ' with the input.
                ReDim afResult(afHigh.Length - 1)

            End If

            MedianPrice = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper that uses only the closing series, passing nPeriods unchanged to the array overload.
    ''' </summary>
    <CProperty("MOM", "OSIndi.CMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function Momentum(nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            Momentum = Momentum(
            SymbolData.ArrClose(),
            nPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    <CProperty("MOM", "OSIndi.CMomentum", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function Momentum(afClose() As Single,
               nPeriods As Integer) As Single()
        ' Filled only by the exception filter. It stays empty when the filter adds nothing, in
        ' which case the log shows just the header line.
        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' Here the count comes from afClose.Length, because closes are the only input series.
            If moIndicators.indMomentum(
                0,
                afClose.Length,
                afClose,
                nPeriods,
                afResult) Then

                ' Cleaning happens only after a successful computation. The failure branch's zeros
                ' are never passed to CleanData.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' For example, 100 closes with an unsuccessful run return 100 zeros.
                ReDim afResult(afClose.Length - 1)

            End If

            Momentum = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper that passes four series in the order high, low, close, volume. The array overload
    ''' takes them positionally, so this order has to match its parameter list.
    ''' </summary>
    <CProperty("MFI", "OSIndi.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MoneyFlowIndex(nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MoneyFlowIndex = MoneyFlowIndex(
            SymbolData.ArrHigh(),
            SymbolData.ArrLow(),
            SymbolData.ArrClose(),
            SymbolData.ArrVolume(),
            nPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core money flow overload. All four arrays share one range whose length comes from afHigh.
    ''' </summary>
    <CProperty("MFI", "OSIndi.CMoneyFlowIndex", "Indicator", "", "", "H,L,C,V", CProperty.enuLongsShorts.Both)>
    <COTLanguageFunctions()>
    Public Function MoneyFlowIndex(afHigh() As Single,
               afLow() As Single,
               afClose() As Single,
               afVolume() As Single,
               nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' Only afHigh's length is passed, so afLow, afClose and afVolume are each expected to
            ' be at least that long.
            If moIndicators.indMoneyFlowIndex(
                0,
                afHigh.Length,
                afHigh,
                afLow,
                afClose,
                afVolume,
                nPeriods,
                afResult) Then

                ' As elsewhere, a False result from CleanData raises the failure flag without
                ' discarding the result.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' The fallback is again sized from afHigh, not from the volume or close arrays.
                ReDim afResult(afHigh.Length - 1)

            End If

            MoneyFlowIndex = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper for the type-selecting moving average. It reads the closes and passes sType through
    ''' untouched, so the letter is interpreted only in the array overload.
    ''' </summary>
    <CProperty("MOV", "OSIndi.CSimpleMovAvg", "Indicator", """S""", "", "C", CProperty.enuLongsShorts.NONE)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverage(nPeriods As Integer,
                                  sType As String
                                  ) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MovingAverage = MovingAverage(SymbolData.ArrClose(), nPeriods, sType)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Dispatcher that chooses an averaging method from sType and delegates to that method's array
    ''' overload. Each target does its own failure mapping and cleaning, so this function adds
    ''' handling only for unknown codes.
    ''' </summary>
    <CProperty("MOV", "OSIndi.CSimpleMovAvg", "Indicator", """S""", "", "C", CProperty.enuLongsShorts.NONE)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverage(afData() As Single,
                                  nPeriods As Integer,
                                  sType As String
                                  ) As Single()
        Dim sStackDescription As String = String.Empty


        Try

            ' The whole string is compared against single letters in either case. "E" and "e" both
            ' select exponential, but "Exp", " E" or an empty string fall through to Case Else.
            Select Case sType

                Case "E", "e"

                    ' Exceptions raised inside the selected function are first offered to that
                    ' function's own filter. This Try sees only what escapes from there.
                    MovingAverage = MovingAverageExponential(afData, nPeriods)

                Case "S", "s"

                    MovingAverage = MovingAverageSimple(afData, nPeriods)

                Case "T", "t"

                    ' Triangular, weighted and zero-lag variants are reached only through their
                    ' own functions; no averaging is computed in this dispatcher itself.
                    MovingAverage = MovingAverageTriangular(afData, nPeriods)

                Case "W", "w"

                    MovingAverage = MovingAverageWeighted(afData, nPeriods)

                Case "Z", "z"

                    MovingAverage = MovingAverageZeroLagExponential(afData, nPeriods)

                Case Else

                    ' An unknown type code is treated like a failed computation: the shared
                    ' failure flag is raised first.
                    _SetVBAFailure(True)

                    'Return zeroes...
                    Dim afResult() As Single

                    ' The zeros match afData's length; for example, sType = "X" with 100 closes
                    ' returns 100 zeros. If afData is Nothing, Length throws here and only the
                    ' filter decides whether it is logged.
                    ReDim afResult(afData.Length - 1)

                    MovingAverage = afResult

            End Select

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper that supplies the closes and keeps the three period arguments in the order
    ''' efficiency, fast, slow.
    ''' </summary>
    <CProperty("AMA", "", "Indicator", "14, 14, 14", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageAdaptive(nEffPeriods As Integer,
                                          nFastPeriods As Integer,
                                          nSlowPeriods As Integer
                                         ) As Single()

        Dim sStackDescription As String = String.Empty

        Try

            MovingAverageAdaptive = MovingAverageAdaptive(SymbolData.ArrClose(),
                                                        nEffPeriods, nFastPeriods, nSlowPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core adaptive average over an arbitrary series. The three periods are passed straight
    ''' through without any range check here.
    ''' </summary>
    <CProperty("AMA", "", "Indicator", "14, 14, 14", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageAdaptive(afData() As Single,
                                          nEffPeriods As Integer,
                                          nFastPeriods As Integer,
                                          nSlowPeriods As Integer
                                         ) As Single()

        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' The routine receives the periods in the order fast, slow, efficiency, which differs
            ' from this function's own order of efficiency, fast, slow. Keep this mapping intact
            ' if either signature changes.
            If moIndicators.indMovingAverageAdaptive(
                0,
                afData.Length,
                afData,
                nFastPeriods,
                nSlowPeriods,
                nEffPeriods,
                afResult) Then

                ' Only the adaptive result array is cleaned. A False return raises the flag but
                ' keeps the values.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' Zero array sized from afData, matching the length the other moving averages
                ' return on failure.
                ReDim afResult(afData.Length - 1)

            End If

            MovingAverageAdaptive = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function


    ''' <summary>
    ''' Lower-band wrapper: passes high and low together with period, offset and both percentages to
    ''' the array overload.
    ''' </summary>
    <CProperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", CProperty.enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeLower(nPeriods As Integer,
                                               nOffset As Integer,
                                               fPctAbove As Single,
                                               fPctBelow As Single
                                               ) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MovingAverageEnvelopeLower = MovingAverageEnvelopeLower(
            SymbolData.ArrHigh(),
            SymbolData.ArrLow(),
            nPeriods, nOffset,
            fPctAbove, fPctBelow)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core lower envelope. It runs the full two-band computation and keeps one of the two outputs.
    ''' </summary>
    <CProperty("ENV_LOWER", "", "Indicator", "9,1,1,0", "", "H,L", CProperty.enuLongsShorts.Shorts)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeLower(afHigh() As Single,
               afLow() As Single,
               nPeriods As Integer,
               nOffset As Integer,
               fPctAbove As Single,
               fPctBelow As Single
               ) As Single()
        Dim sStackDescription As String = String.Empty
        ' Both band arrays are declared because the envelope routine fills two outputs in one
        ' call, even though this function returns only afMA1.
        Dim afMA0(), afMA1() As Single


        Try

            ' Computes both bands from high and low. Which band each function exposes is decided
            ' solely by which output array it returns.
            If moIndicators.indMovingAverageEnvelope(
                0,
                afHigh.Length,
                afHigh,
                afLow,
                nPeriods,
                nOffset,
                fPctAbove,
                fPctBelow,
                afMA0,
                afMA1) Then

                ' Only the returned band goes through CleanData; afMA0 is discarded without being
                ' checked.
                If Not OSIndi.CIndicatorLib.CleanData(afMA1) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' On failure only afMA1 is sized to afHigh's length, since it is the only array
                ' returned.
                ReDim afMA1(afHigh.Length - 1)

            End If

            MovingAverageEnvelopeLower = afMA1


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Upper-band wrapper, with the same argument forwarding as the lower wrapper.
    ''' </summary>
    <CProperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeUpper(nPeriods As Integer,
                                               nOffset As Integer,
                                               fPctAbove As Single,
                                               fPctBelow As Single
                                               ) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MovingAverageEnvelopeUpper = MovingAverageEnvelopeUpper(
            SymbolData.ArrHigh(),
            SymbolData.ArrLow(),
            nPeriods, nOffset,
            fPctAbove, fPctBelow)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core upper envelope. It makes the identical envelope call as the lower function, so
    ''' requesting both bands computes the envelope twice.
    ''' </summary>
    <CProperty("ENV_UPPER", "", "Indicator", "9,1,1,0", "", "H,L", CProperty.enuLongsShorts.Longs)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageEnvelopeUpper(afHigh() As Single,
               afLow() As Single,
               nPeriods As Integer,
               nOffset As Integer,
               fPctAbove As Single,
               fPctBelow As Single
               ) As Single()
        Dim sStackDescription As String = String.Empty
        Dim afMA0(), afMA1() As Single


        Try

            If moIndicators.indMovingAverageEnvelope(
                0,
                afHigh.Length,
                afHigh,
                afLow,
                nPeriods,
                nOffset,
                fPctAbove,
                fPctBelow,
                afMA0,
                afMA1) Then

                ' Mirror image of the lower function: afMA0 is the array cleaned and returned
                ' here, and afMA1 is ignored.
                If Not OSIndi.CIndicatorLib.CleanData(afMA0) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' The fallback sizes afMA0 from afHigh, keeping the band aligned with the bars.
                ReDim afMA0(afHigh.Length - 1)

            End If

            MovingAverageEnvelopeUpper = afMA0


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper for the exponential average on closes. The MovingAverage dispatcher routes type "E"
    ''' to the array overload directly, bypassing this one.
    ''' </summary>
    <CProperty("EMA", "OSIndi.CExpMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageExponential(nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MovingAverageExponential = MovingAverageExponential(SymbolData.ArrClose(), nPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core exponential average over any series, using the common range, clean and fallback steps.
    ''' </summary>
    <CProperty("EMA", "OSIndi.CExpMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageExponential(afData() As Single,
               nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' Start 0 and count afData.Length cover the entire series; nPeriods is passed
            ' unchecked.
            If moIndicators.indExpMovAvg(
                0,
                afData.Length,
                afData,
                nPeriods,
                afResult) Then

                ' A False result from CleanData raises the shared flag while still returning the
                ' computed values.
                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ReDim afResult(afData.Length - 1)

            End If

            MovingAverageExponential = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper for the simple average on closes. Type "S" in the dispatcher reaches the array
    ''' overload without passing through here.
    ''' </summary>
    <CProperty("SMA", "OSIndi.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageSimple(nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            MovingAverageSimple = MovingAverageSimple(SymbolData.ArrClose(), nPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Core simple average. It follows the exponential overload step for step, except that it calls
    ''' indSimpleMovAvg.
    ''' </summary>
    <CProperty("SMA", "OSIndi.CSimpleMovAvg", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageSimple(afData() As Single,
               nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty
        Dim afResult() As Single


        Try

            ' The whole series is processed from index 0; the result comes back through afResult.
            If moIndicators.indSimpleMovAvg(
                0,
                afData.Length,
                afData,
                nPeriods,
                afResult) Then

                If Not OSIndi.CIndicatorLib.CleanData(afResult) Then _SetVBAFailure(True)
            Else
                _SetVBAFailure(True)

                ' For example, 20 bars with a failed call return 20 zeros.
                ReDim afResult(afData.Length - 1)

            End If

            MovingAverageSimple = afResult


            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try


    End Function

    ''' <summary>
    ''' Wrapper that forwards the closes to the triangular array overload of the same name. The
    ''' dispatcher also calls that overload for type "T".
    ''' </summary>
    <CProperty("TMA", "OSIndi.CTriangularMovingAverage", "Indicator", "", "", "C", CProperty.enuLongsShorts.Both)> _
    <COTLanguageFunctions()> _
    Public Function MovingAverageTriangular(nPeriods As Integer) As Single()
        Dim sStackDescription As String = String.Empty

        Try

            ' A caught exception leaves this function's return value as Nothing, the same as in
            ' the other wrappers.
            MovingAverageTriangular = MovingAverageTriangular(SymbolData.ArrClose(), nPeriods)

            'NATIVE EXCEPTION HANDLING ###############################################
        Catch ex As Exception When _
                    modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackDescription)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackDescription, False)
        End Try

    End Function


End Module
