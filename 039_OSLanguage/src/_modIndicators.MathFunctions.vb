' Exposes math and plugin functions to the scripting language, each tagged with
' COTLanguageFunctions and a CProperty that gives its script keyword and category. The array
' functions share one flow: pass the whole input range, index 0 through Length-1, to a routine on
' the shared moIndicators object, take the result from that routine's last argument, and run
' Single results through CleanData. A failed call or a failed clean raises the script failure flag
' through _SetVBAFailure, and a failed call also returns a zero-filled array of the input's
' length. Overloads that take only periods read their data from SymbolData.ArrClose() and forward
' to the array form. The plugin functions convert their arguments to Single, pack them in a fixed
' order and hand them, with a plot-object name and True, to PluginData. Every function logs native
' exceptions accepted by FilterNativeException through modOTError.LogError and then returns
' Nothing.
Option Strict Off
Option Explicit On
Imports System
Imports System.Convert
Imports System.math
Imports System.Runtime.InteropServices
Imports Editor
Imports OSEditor.CProperty
Imports OSUtility.CUtility
Imports OSUtility.CUICalendar
Imports OSUtility.CUIDataSet
Imports OSUtility.CUIKeyValues
Imports OSUtility.modUtility
Imports EldeLin
Imports EldeLin.modConstants
Imports EldeLin.modStorage.PortfolioLoadModeEnum
Imports EldeLin._modInput
Imports EldeLin.BarDataIntervalEnum
Imports EldeLin._CSymbolData
Imports OSEditor.CInputOSVersion
Imports OSEditor.CInputOSVersion.ConditionOperatorEnum
Imports Indicators
Imports Indicators.CConstants
Imports Indicators.CConstants.OptionPriceMode
Imports Indicators.CConstants.ReturnCodes
Imports Indicators.CIndicatorLib
Imports Indicators.CConstants.PlotStyleEnum
Imports OSIndi.CIndicators
Imports OSIndi
Imports Optimization
Imports Optimization.CConstants
Imports Optimization.modData
Imports Optimization.modManage
Imports EldeLin.modIndicators


Partial Public Module _modIndicators

    'Indicators library

    'cumulative sum, return array with the cums.
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("CUMSUM", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function CumulativeSum(ByVal afData() As Single) As Single()
        ' sErr starts empty on each call, is passed to FilterNativeException, and its text is
        ' appended to the logged stack trace after the native-exception marker if the catch runs.
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        ' Declared without bounds, so anResult is Nothing until the library call assigns it or the
        ' failure branch sizes it.
        Dim anResult() As Single

        Try
            ' The range always covers the whole input: for a five-element array nStartIndex is 0
            ' and nEndIndex is 4, and an empty array gives nEndIndex -1.
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' The Boolean return reports success; the wrapper reads the computed values only from
            ' the last argument, anResult.
            bReturn = moIndicators.indCumulativeSum(nStartIndex, nEndIndex, _
              afData, anResult)

            ' Success alone is not enough: the result still goes through CleanData before it is
            ' returned.
            If bReturn Then
                ' If CleanData returns False the array is still returned, but the script-level
                ' failure flag is raised so the caller can tell the values are not usable.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                ' A failed library call raises the same failure flag as a failed clean.
                Call _SetVBAFailure(True)
                ' ReDim with upper bound Length-1 builds a zero-filled array the size of the
                ' input, for example five elements give indices 0 to 4 all set to 0, and an empty
                ' input gives an empty array, so callers that index by bar still line up.
                ReDim anResult(afData.Length - 1)
            End If

            ' Both the success and failure paths reach this return; the flag, not the array, tells
            ' them apart.
            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Only exceptions that FilterNativeException accepts reach this line; others propagate
            ' to the caller. After logging, control falls to End Function, so the function returns
            ' Nothing rather than an array.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'EXP, return the array with functions exp applied to the elements.
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("EXP", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Exponential(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' Same flow as CumulativeSum, with indExponential computing over the 0 to Length-1
            ' range of afData.
            bReturn = moIndicators.indExponential(nStartIndex, nEndIndex, _
              afData, anResult)

            ' Exponential results go through CleanData before return; a False from it keeps the
            ' array but flags the failure.
            If bReturn Then
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On failure the caller receives zeros of the input's length rather than partial
                ' library output.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' After a logged native exception the function returns Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'Fraction Portion, return the array with the fractional part of the numbers (x-trunc(x)).
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("FRAC", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Fraction(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indFracPortion gets the full range; for a three-element array the bounds passed are
            ' 0 and 2.
            bReturn = moIndicators.indFracPortion(nStartIndex, nEndIndex, _
              afData, anResult)

            ' A successful call still depends on CleanData to avoid raising the failure flag.
            If bReturn Then
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' The zero-filled replacement keeps the result the same length as afData.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'INT, return the array rounded to integer values
    'If the original array is Single, then array Integer is returned.
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("INT", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function GetInt(ByVal afData() As Single) As Integer()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        ' The result is Integer, so any conversion from Single happens inside indInteger; this
        ' wrapper does no casting itself.
        Dim anResult() As Integer

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' Same full-range call as the Single functions, with an Integer result array.
            bReturn = moIndicators.indInteger(nStartIndex, nEndIndex, _
              afData, anResult)

            ' Unlike the Single functions, success is not followed by CleanData, so only a failed
            ' call raises the failure flag here.
            If Not bReturn Then
                Call _SetVBAFailure(True)
                ' On failure a zero-filled Integer array of the input's length is returned, for
                ' example four zeros for a four-element input.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Native exceptions the filter accepts are logged and the caller gets Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'LOG, return the array with the natural logarithm of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("LOG", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Logarithm(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indLog runs over indices 0 to Length-1 of afData, with results read back from
            ' anResult.
            bReturn = moIndicators.indLog(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' CleanData runs on the logarithm output; a False return flags the failure while
                ' the array is still returned.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A failed call yields a zero-filled array sized like the input.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'LOG10, return the array with the logarithm in base 10 of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("LOG10", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Logarithm10(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' Same flow as Logarithm, with indLog10 doing the computation over the whole array.
            bReturn = moIndicators.indLog10(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' A False from CleanData raises the failure flag but does not replace the array.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' Failure path: zeros of the input's length, with the flag set.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'MIDPOINT, return the array with midpoint of the last nPeriods values.
    'The midpoint is exactly in the middle thanks to the addtion in the numerator.
    'This array has the same size as the input array
    <COTLanguageFunctions(), _
      CProperty("MID", "", "Math", "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function MidPoint(ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty

        Try
            ' Uses the array from SymbolData.ArrClose() and forwards to the two-argument overload,
            ' which does the range setup, cleaning and failure handling; nPeriods passes through
            ' unchanged.
            Return MidPoint(SymbolData.ArrClose(), nPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' This catch covers native exceptions from SymbolData.ArrClose() or any the inner
            ' overload lets through; after logging the result is Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'MIDPOINT, return the array with midpoint of the last nPeriods values.
    'The midpoint is exactly in the middle thanks to the addtion in the numerator.
    'This array has the same size as the input array
    <COTLanguageFunctions(), _
      CProperty("MID", "", "Math", "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function MidPoint(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' nPeriods is passed as given, so any limit on the window length relative to the array
            ' is left to indMidPoint.
            bReturn = moIndicators.indMidPoint(nStartIndex, nEndIndex, nPeriods, _
              afData, anResult)

            If bReturn Then
                ' The midpoint values go through CleanData; on False the flag is raised and the
                ' array kept.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On a failed call the result is all zeros, one per input element.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'MODE, return the array with the mode(the value that occurs most frequently)
    'of the last nPeriods values.
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("MODE", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Mode(ByVal nPeriods As Integer, ByVal nType As Integer) As Single()
        Dim sErr As String = String.Empty

        Try
            ' Reads the array from SymbolData.ArrClose() and forwards nPeriods and nType unchanged
            ' to the three-argument overload.
            Return Mode(SymbolData.ArrClose(), nPeriods, nType)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Logs native exceptions raised while fetching the data or passed up from the inner
            ' overload, then returns Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'MODE, return the array with the mode(the value that occurs most frequently)
    'of the last nPeriods values.
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("MODE", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Mode(ByVal afData() As Single, ByVal nPeriods As Integer,
                            ByVal nType As Integer) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' Both nPeriods and nType go to indMode as given; nType's meaning is defined by
            ' indMode, not here.
            bReturn = moIndicators.indMode(nStartIndex, nEndIndex, nPeriods, nType, _
              afData, anResult)

            If bReturn Then
                ' The mode values are cleaned like every other Single result before return.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A failed indMode call gives a zero-filled array of the input's length.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'POWER, return the array each element of which has been raised to the power dblExp
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("POWER", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Power(ByVal afData() As Single, ByVal dblExponent As Double) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' dblExponent stays Double while the data and result are Single; it is passed to
            ' indRaiseToPower as given, ahead of the data and result arrays.
            bReturn = moIndicators.indRaiseToPower(nStartIndex, nEndIndex, dblExponent, _
              afData, anResult)

            If bReturn Then
                ' CleanData runs on the powered values; a False return keeps the array but flags
                ' the failure.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' The failure path returns zeros sized to afData.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'ROUND, return the array with each element rounded to the nearest integer.
    'This array has the same size as the input array
    'If the original array is Single, then array Single is returned.
    <COTLanguageFunctions(), CProperty("ROUND", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Round(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' Unlike GetInt, indRoundTheArray fills a Single array, so the result goes through
            ' CleanData like the other Single functions.
            bReturn = moIndicators.indRoundTheArray(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' A False from CleanData raises the failure flag; the rounded array is still
                ' returned.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On a failed call the result is replaced by zeros of the input's length.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'SIN, return the array with the sine of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("SIN", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Sine(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indSine runs over the full index range of afData.
            bReturn = moIndicators.indSine(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' The sine values are cleaned before return; a False from CleanData flags the
                ' failure.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A failed indSine call returns zeros, one per input element.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'SINH, return the array with the hyperbolic sine of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("SINH", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function SineH(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indSineH receives the same 0 to Length-1 bounds as every other function here.
            bReturn = moIndicators.indSineH(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' A False from CleanData raises the failure flag but keeps the computed array.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' Failure path: a zero-filled array of the input's length.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'SQRT, return the array with the square root of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("SQRT", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function SquareRoot(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indSquareRoot runs over the whole array; any handling of negative inputs is inside
            ' the library call, not in this wrapper.
            bReturn = moIndicators.indSquareRoot(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' CleanData is the only check applied to the square-root output before it reaches
                ' the script.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A failed call returns zeros sized to the input.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'SUM, return the array each element of which is equal to the sum of the last nperiods values.
    'This array has the same size as the input array
    <COTLanguageFunctions(), _
      CProperty("SUM", "", "Math", "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Summation(ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty

        Try
            ' Uses the array from SymbolData.ArrClose() and forwards to the array overload with
            ' nPeriods unchanged.
            Return Summation(SymbolData.ArrClose(), nPeriods)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Native exceptions raised here or passed up from the inner overload are logged, and
            ' the result is Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'SUM, return the array each element of which is equal to the sum of the last nperiods values.
    'This array has the same size as the input array
    <COTLanguageFunctions(), _
      CProperty("SUM", "", "Math", "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Summation(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' nPeriods is passed to indSummation as given; the wrapper adds no check of it against
            ' the array length.
            bReturn = moIndicators.indSummation(nStartIndex, nEndIndex, nPeriods, _
              afData, anResult)

            If bReturn Then
                ' The sums go through CleanData; on False the flag is raised and the array kept.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On a failed call the result is all zeros, one per input element.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'TAN, return the array with the tangent of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("TAN", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Tangent(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indTan runs over the full range of afData.
            bReturn = moIndicators.indTan(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' A False from CleanData raises the failure flag while the tangent array is still
                ' returned.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A failed indTan call returns a zero-filled array of the input's length.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'TANH, return the array with the hyperbolic tangent of the array components
    'This array has the same size as the input array
    <COTLanguageFunctions(), CProperty("TANH", "", "Math", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> Public Function Tangenth(ByVal afData() As Single) As Single()
        Dim sErr As String = String.Empty
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim bReturn As Boolean
        Dim anResult() As Single

        Try
            nStartIndex = 0
            nEndIndex = afData.Length - 1

            ' indTanH gets the same full-range bounds as the other element functions.
            bReturn = moIndicators.indTanH(nStartIndex, nEndIndex, _
              afData, anResult)

            If bReturn Then
                ' CleanData runs on the hyperbolic tangent output before return; a False return
                ' flags the failure.
                If Not OSIndi.CIndicatorLib.CleanData(anResult) Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' Failure path: zeros sized to afData, with the failure flag set.
                ReDim anResult(afData.Length - 1)
            End If

            Return anResult

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Native exceptions accepted by the filter are logged and the function returns
            ' Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'TRENDBREAK, returns the trendbreak projection along with the market's
    'current trendline support and resistance projections.
    'The bullish and bearish trendline breaks are depicted by a BreakSetup pattern.
    <COTLanguageFunctions(), CProperty("TB", "OSTrendBreak.CTBIndicator", "Plugins", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> _
      Public Function TrendBreak(ByVal nPeriod As Integer) As Single()

        Dim sErr As String = String.Empty
        ' dblPeriod is a Single because PluginData receives its parameters here as a Single array.
        Dim dblPeriod As Single

        Try
            'Set Parameters
            dblPeriod = nPeriod

            ' PluginData receives the plot-object name, True, and a one-element parameter array;
            ' an Integer period is exact as a Single up to 16,777,216, beyond which the conversion
            ' rounds.
            Return PluginData("TB Indicator", True, _
              New Single() {dblPeriod})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Native exceptions from PluginData that the filter accepts are logged, and the
            ' function returns Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'PRICERETRACE
    <COTLanguageFunctions(), CProperty("PRT", "TradabilityIndex.CPriceRetracement", "Plugins", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> _
      Public Function PriceRetracement( _
      ByVal nPoint As Integer, _
      ByVal nPriceType As Integer _
      ) As Single()

        ' The plot-object name is a local constant, so the string passed to PluginData is written
        ' in one place.
        Const PRICE_RETRACEMENT_PLOTOBJECT As String = "Price Retracement"

        Dim sErr As String = String.Empty
        Dim dblPoint As Single
        Dim dblPriceType As Single

        Try
            ' Both conversions widen Integer to Single; for example nPoint 3 and nPriceType 1
            ' become 3.0 and 1.0.
            dblPoint = CType(nPoint, Single)
            dblPriceType = CType(nPriceType, Single)

            ' The parameter array is positional, point first and price type second; swapping them
            ' changes what PluginData receives.
            Return PluginData(PRICE_RETRACEMENT_PLOTOBJECT, True, _
              New Single() {dblPoint, dblPriceType})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' After logging a native exception the function returns Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'RETRACE
    <COTLanguageFunctions(), _
      CProperty("RET", "TradabilityIndex.CRetracement", "Plugins", "", "", "", CProperty.enuLongsShorts.Shorts)> _
      Public Function Retracement(ByVal nTerm As Integer, _
      ByVal nPoint As Integer) As Single()

        ' The plot-object name is a local constant passed as PluginData's first argument.
        Const RETRACEMENT_PLOTOBJECT As String = "Retracement"

        Dim sErr As String = String.Empty
        Dim dblTerm As Single
        Dim dblPoint As Single

        Try
            ' Term and point are widened from Integer to Single so they can go into the Single
            ' parameter array.
            dblTerm = CType(nTerm, Single)
            dblPoint = CType(nPoint, Single)

            ' Order is term then point; Retracement(2, 1) sends {2, 1} to PluginData.
            Return PluginData(RETRACEMENT_PLOTOBJECT, True, _
              New Single() {dblTerm, dblPoint})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' Native exceptions the filter accepts are logged, and the caller gets Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

    'TRADABILITY INDEX
    <COTLanguageFunctions(), CProperty("TI", "TradabilityIndex.CTradabilityIndex", "Plugins", _
      "", "", "", CProperty.enuLongsShorts.Shorts)> _
      Public Function TradabilityIndex(ByVal nLookbackPeriod As Integer, _
      ByVal nShortPeriod As Integer, _
      ByVal nLongPeriod As Integer, _
      ByVal fTILevel As Single) As Single()

        ' The plot-object name is a local constant passed to PluginData with the four parameters.
        Const TRADABILITY_INDEX_PLOTOBJECT As String = "Tradability Index Filter"

        Dim sErr As String = String.Empty
        Dim dblLookbackPeriod As Single
        Dim dblShortPeriod As Single
        Dim dblLongPeriod As Single
        Dim fTradabilityIndexLevel As Single

        Try
            ' The three period arguments are widened from Integer to Single for the parameter
            ' array.
            dblLookbackPeriod = CType(nLookbackPeriod, Single)
            dblShortPeriod = CType(nShortPeriod, Single)
            dblLongPeriod = CType(nLongPeriod, Single)
            ' fTILevel is already a Single, so this conversion leaves the value unchanged.
            fTradabilityIndexLevel = CType(fTILevel, Single)

            ' The four values go in the order lookback, short, long, level; TradabilityIndex(20,
            ' 5, 10, 0.5) sends {20, 5, 10, 0.5}.
            Return PluginData(TRADABILITY_INDEX_PLOTOBJECT, True, _
              New Single() {dblLookbackPeriod, dblShortPeriod, dblLongPeriod, fTradabilityIndexLevel})

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sErr)
            ' As in the other plugin functions, a logged native exception leaves the result as
            ' Nothing.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace _
              & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErr, False)
        End Try

    End Function

End Module
