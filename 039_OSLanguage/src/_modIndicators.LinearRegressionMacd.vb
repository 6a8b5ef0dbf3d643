' Exposes technical indicators to the scripting language as functions that each return an array of
' Single values: the Klinger trigger, the linear regression curve, line, slope and slope
' histogram, lowest low, MACD with its trigger and histogram, the moving-average crossover count
' and the market facilitation index. Most indicators come as a pair of overloads, and the one
' without data arrays reads the current symbol's series from SymbolData and delegates to the array
' form. The array form calls the matching routine on the shared moIndicators object and passes a
' successful result through CleanData. On any failure it sets the module's failure flag through
' _SetVBAFailure. When the routine reports failure, a zero-filled array as long as the input is
' returned instead, so callers still get one slot per input element. Exceptions accepted by the
' native-exception filter are logged rather than rethrown.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports EldeLin.modOTWin32
Imports EldeLin.modOTXml
Imports EldeLin.modOTDebug
Imports OSIndi.CIndicatorLib

Imports OSEditor.COTQuote.enuOTDataFields
Imports OSEditor.COT.enuOTProviders
Imports OSEditor.COTChartTemplate.enuClassTypes

Imports OSGraphs.CLine

Partial Public Module _modIndicators

#Region "Patch 5"

#Region " Linear Regression Indicators "

    ''' <summary>
    ''' Returns only the trigger series of the Klinger oscillator, computed from high, low, close
    ''' and volume; the oscillator line the routine also produces is discarded. Unlike the other
    ''' indicators here it has no overload that reads SymbolData, so callers must supply all four
    ''' arrays.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("KVO_TRIGGER", "OSIndi.CKlingerOscillator", "Indicator", , , "H,L,C,V", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function KlingerOscillatorTrigger(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal nPeriods As Integer) As Single()
        ' Boolean despite its prefix: True means the library routine succeeded.
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim sStackTrace As String = String.Empty
        Dim anKlingerOsc() As Single
        Dim anTrigger() As Single

        Try
            nStartIndex = 0

            ' The range runs from element 0 to the last index of afClose, so the close array sets
            ' the length, and the other three arrays are passed alongside it unchecked. Both
            ' outputs come back through the routine's parameters.
            nRetCode = moIndicators.indKlingerOscillator(nStartIndex, afClose.Length() - 1, nPeriods, afHigh, afLow, afClose, afVolume, anKlingerOsc, anTrigger)
            If nRetCode = True Then
                ' A CleanData result other than True only raises the failure flag; the array is
                ' still returned as it stands.
                If CleanData(anTrigger) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' With 500 closes this gives indices 0 to 499, so the caller receives 500 zeros,
                ' matching the input length.
                ReDim anTrigger(afClose.Length() - 1)
            End If

            ' This method uses Return instead of assigning to its name, so when the filtered
            ' handler runs it ends without a result and yields Nothing.
            Return anTrigger

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            ' The When filter runs before the stack unwinds, while Marshal.GetExceptionPointers
            ' still describes the exception; exceptions it rejects propagate to the caller
            ' unchanged. sStackTrace starts empty, is handed to the filter and is then appended to
            ' the log entry under the native-exception heading.
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Linear regression curve on the current symbol's closing prices; nPeriods is forwarded
    ''' unchanged to the array overload below.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG", "OSIndi.CLinearRegressionCurve", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionCurve(ByVal nPeriods As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            ' Assigning to the function name means a logged exception before this completes leaves
            ' the result as Nothing.
            LinearRegressionCurve = LinearRegressionCurve(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Array form used by the overload above; scripts can also pass any other Single series, for
    ''' example another indicator's output.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG", "OSIndi.CLinearRegressionCurve", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionCurve(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afLinearReg() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            ' nEndIndex is the element count, not the last index: for a 100-element series the
            ' routine receives 0 and 100.
            nEndIndex = afData.Length()

            ' nPeriods gets no range check here, so an unusable period is left for the library to
            ' reject through its return code, which leads to the zero-array fallback.
            nRetCode = moIndicators.indLinearRegressionCurve(nStartIndex, nEndIndex, afData, nPeriods, afLinearReg)
            If nRetCode = True Then
                If CleanData(afLinearReg) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A zero array of afData.Length elements keeps the output aligned element for
                ' element with the input.
                ReDim afLinearReg(afData.Length() - 1)
            End If

            LinearRegressionCurve = afLinearReg

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' LNREG_LINE variant on closing prices; it differs from the curve only in the library routine
    ''' it finally reaches.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_LINE", "OSIndi.CLinearRegressionLine", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionLine(ByVal nPeriods As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            LinearRegressionLine = LinearRegressionLine(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_LINE", "OSIndi.CLinearRegressionLine", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionLine(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afLinearReg() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' Argument order matches the curve call: bounds, data, period, output.
            nRetCode = moIndicators.indLinearRegressionLine(nStartIndex, nEndIndex, afData, nPeriods, afLinearReg)
            If nRetCode = True Then
                If CleanData(afLinearReg) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afLinearReg(afData.Length() - 1)
            End If

            LinearRegressionLine = afLinearReg

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Slope variant, again reading closing prices and forwarding nPeriods.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_SLOPE", "OSIndi.CLinearRegressionSlope", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionSlope(ByVal nPeriods As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            LinearRegressionSlope = LinearRegressionSlope(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_SLOPE", "OSIndi.CLinearRegressionSlope", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionSlope(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afLinearReg() As Single
        Dim afSlope() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' Unlike the curve and line routines, this one takes the period before the data and
            ' fills two outputs; only afLinearReg is cleaned and returned below.
            nRetCode = moIndicators.indLinearRegressionSlope(nStartIndex, nEndIndex, nPeriods, afData, afLinearReg, afSlope)
            If nRetCode = True Then
                If CleanData(afLinearReg) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afLinearReg(afData.Length() - 1)
            End If

            LinearRegressionSlope = afLinearReg

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Slope histogram on closes; nMAPeriods1 and nMAPeriods2 are forwarded untouched along with
    ''' the regression period.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_HIST", "OSIndi.CLinearRegressionSlopeHist", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionSlopeHistogram(ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            LinearRegressionSlopeHistogram = LinearRegressionSlopeHistogram(SymbolData.ArrClose, nPeriods, nMAPeriods1, nMAPeriods2)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("LNREG_HIST", "OSIndi.CLinearRegressionSlopeHist", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LinearRegressionSlopeHistogram(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nMAPeriods1 As Integer, ByVal nMAPeriods2 As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim anHistogram() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' A single call does all the work, returning the finished series in anHistogram; this
            ' wrapper only supplies the bounds and the three periods.
            nRetCode = moIndicators.indLinearRegressionSlopeHistogram(nStartIndex, nEndIndex, afData, nPeriods, nMAPeriods1, nMAPeriods2, anHistogram)
            If nRetCode = True Then
                If CleanData(anHistogram) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Fallback sized from the input so the series stays the same length as afData.
                ReDim anHistogram(afData.Length() - 1)
            End If

            LinearRegressionSlopeHistogram = anHistogram

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

#End Region

#Region " Lowest Low "

    ''' <summary>
    ''' Reads the low series rather than closes, matching the "L" field in its attribute.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("LLV", "OSIndi.CLowestLow", "Indicator", , , "L", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LowestLow(ByVal nPeriods As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            LowestLow = LowestLow(SymbolData.ArrLow, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("LLV", "OSIndi.CLowestLow", "Indicator", , , "L", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function LowestLow(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afLLV() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            ' Same bounds convention as the other wrappers: start 0, end equal to the element
            ' count.
            nEndIndex = afData.Length()

            nRetCode = moIndicators.indLowestLow(nStartIndex, nEndIndex, afData, nPeriods, afLLV)
            If nRetCode = True Then
                If CleanData(afLLV) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' A zero for every element cannot be told apart from genuine zero lows by value
                ' alone; only the flag set on the line above marks the failure.
                ReDim afLLV(afData.Length() - 1)
            End If

            LowestLow = afLLV

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

#End Region

#Region " MACD (Moving Average Convergence / Divergence) "

    ''' <summary>
    ''' MACD on closing prices; both period arguments go through in order to the array overload.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD", "OSIndi.CMACD", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergence(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MovingAverageConvergenceDivergence = MovingAverageConvergenceDivergence(SymbolData.ArrClose, nPeriods1, nPeriods2)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD", "OSIndi.CMACD", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergence(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afMACD() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' The trigger function below makes this same indMACD call, so both see identical MACD
            ' values for identical inputs.
            nRetCode = moIndicators.indMACD(nStartIndex, nEndIndex, afData, nPeriods1, nPeriods2, afMACD)
            If nRetCode = True Then
                If CleanData(afMACD) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afMACD(afData.Length() - 1)
            End If

            MovingAverageConvergenceDivergence = afMACD

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' The attribute lists "12,26,9" as defaults and leaves its class-name argument empty, unlike
    ''' MACD and MACD_HIST.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD_Trigger", , "Indicator", "12,26,9", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergenceTrigger(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MovingAverageConvergenceDivergenceTrigger = MovingAverageConvergenceDivergenceTrigger(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD_Trigger", , "Indicator", "12,26,9", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergenceTrigger(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim anMACD() As Single
        Dim anTrigger() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' Stage one: the raw MACD from the first two periods goes into anMACD.
            nRetCode = moIndicators.indMACD(nStartIndex, nEndIndex, afData, nPeriods1, nPeriods2, anMACD)
            If nRetCode = True Then
                ' Stage two runs only if stage one succeeded. An exponential moving average of
                ' nPeriods3 over the whole MACD array, from 0 to anMACD.Length, gives the trigger.
                ' Reusing nRetCode sends a failure in either stage to the same fallback branch.
                nRetCode = moIndicators.indExpMovAvg(0, anMACD.Length, anMACD, nPeriods3, anTrigger)
            End If
            If nRetCode = True Then
                If CleanData(anTrigger) <> True Then
                    _SetVBAFailure(True)
                End If
                ' Success leaves here through Return; the assignment after End If is reached only
                ' on the fallback path.
                Return anTrigger
            Else
                _SetVBAFailure(True)
                ' The fallback length comes from afData, not anMACD, so it still matches the input
                ' when the MACD stage produced nothing.
                ReDim anTrigger(afData.Length() - 1)
            End If

            MovingAverageConvergenceDivergenceTrigger = anTrigger

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

#End Region

#Region " MACrossOverCount (Moving Average Cross Over Count) "

    ''' <summary>
    ''' Calls MAXoverCount directly rather than its own array overload. All four crossover-count
    ''' functions end in the array form of MAXoverCount, and their attributes share the MA_XOCOUNT
    ''' key and the "14,100" defaults.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MA_XOCOUNT", , "Indicator", "14,100", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MACrossOverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MACrossOverCount = MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Adds nothing beyond delegation, so MACrossOverCount and MAXoverCount return the same result
    ''' for the same arguments.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MA_XOCOUNT", , "Indicator", "14,100", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MACrossOverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MACrossOverCount = MAXoverCount(afData, nPeriods, nLookBack)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Shorter alias reading closing prices from SymbolData.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MA_XOCOUNT", , "Indicator", "14,100", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MAXoverCount(ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MAXoverCount = MAXoverCount(SymbolData.ArrClose, nPeriods, nLookBack)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("MA_XOCOUNT", , "Indicator", "14,100", , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MAXoverCount(ByVal afData() As Single, ByVal nPeriods As Integer, ByVal nLookBack As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afMACrossOverCount() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' nPeriods and nLookBack are both Integer and are passed in that order after the data.
            ' Swapping them at a call site compiles without complaint but produces a different
            ' series.
            nRetCode = moIndicators.indMACrossOverCount(nStartIndex, nEndIndex, afData, nPeriods, nLookBack, afMACrossOverCount)
            If nRetCode = True Then
                If CleanData(afMACrossOverCount) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afMACrossOverCount(afData.Length() - 1)
            End If

            MAXoverCount = afMACrossOverCount

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

#End Region

#Region " MACD Histogram "

    ''' <summary>
    ''' MACD histogram on closing prices, taking three periods in the same order as the trigger
    ''' function.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD_HIST", "OSIndi.CMACDHistogram", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergenceHistogram(ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MovingAverageConvergenceDivergenceHistogram = MovingAverageConvergenceDivergenceHistogram(SymbolData.ArrClose, nPeriods1, nPeriods2, nPeriods3)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("MACD_HIST", "OSIndi.CMACDHistogram", "Indicator", , , "C", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MovingAverageConvergenceDivergenceHistogram(ByVal afData() As Single, ByVal nPeriods1 As Integer, ByVal nPeriods2 As Integer, ByVal nPeriods3 As Integer) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afMACDHistogram() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            nEndIndex = afData.Length()

            ' Where the trigger chains two routines, the histogram comes from one library call
            ' that takes all three periods.
            nRetCode = moIndicators.indMACDHistogram(nStartIndex, nEndIndex, afData, nPeriods1, nPeriods2, nPeriods3, afMACDHistogram)
            If nRetCode = True Then
                If CleanData(afMACDHistogram) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ReDim afMACDHistogram(afData.Length() - 1)
            End If

            MovingAverageConvergenceDivergenceHistogram = afMACDHistogram

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Takes no parameters: high, low and volume all come from SymbolData, matching the "H,L,V"
    ''' field list in the attribute.
    ''' </summary>
    <Editor.COTLanguageFunctions()> <Editor.CProperty("MAFI", "OSIndi.CMarketFacilitationIndex", "Indicator", , , "H,L,V", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MarketFacilitationIndex() As Single()
        Dim sStackTrace As String = String.Empty

        Try
            MarketFacilitationIndex = MarketFacilitationIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrVolume())

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> <Editor.CProperty("MAFI", "OSIndi.CMarketFacilitationIndex", "Indicator", , , "H,L,V", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function MarketFacilitationIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afVolume() As Single) As Single()
        Dim nRetCode As Boolean
        Dim nStartIndex As Integer
        Dim nEndIndex As Integer
        Dim afMAFI() As Single
        Dim sStackTrace As String = String.Empty

        Try
            nStartIndex = 0
            ' The element count comes from afHigh; nothing here compares it with the lengths of
            ' afLow and afVolume, so those are taken to cover the same elements.
            nEndIndex = afHigh.Length()

            nRetCode = moIndicators.indMarketFacilitationIndex(nStartIndex, nEndIndex, afHigh, afLow, afVolume, afMAFI)
            If nRetCode = True Then
                If CleanData(afMAFI) <> True Then
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Fallback also sized from afHigh, so a failed call returns as many zeros as there
                ' are highs.
                ReDim afMAFI(afHigh.Length() - 1)
            End If

            MarketFacilitationIndex = afMAFI

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function
#End Region

End Module
