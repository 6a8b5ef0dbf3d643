' Exposes chart-language indicator functions whose computation runs in separately built indicator
' classes; each public function's attribute names such a class. Most functions pack their numeric
' arguments into a Single array and hand it, with a display name, to PluginData. The HRS functions
' instead build the indicator object themselves through two private helpers, which also set a
' reference-symbol string. The GuppyCBL and HRS_PBL overloads that take close, high and low arrays
' compute directly through moIndicators.indGuppyCBL. Every public function uses the same pattern:
' an exception that FilterNativeException accepts is passed to LogError, and the function then
' returns Nothing.
Option Strict Off
Option Explicit On


Imports VB = Microsoft.VisualBasic
Imports EldeLin.CPlottableBase
Imports EldeLin.CIndicatorBase
Imports EldeLin.CIndicatorLibBase
Imports OSIndi.CIndicatorLib
Imports EldeLin.CATMBase
Imports EldeLin.modColorData
Imports EldeLin.modDateTime
Imports EldeLin.modIndicatorLegend
Imports EldeLin.modMain
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports EldeLin.modStringFunctions
Imports EldeLin.modSymbolData
Imports EldeLin.modTimeBarFunctions
Imports EldeLin.CSymbolData
Imports OSFile
Imports EldeLin.modConversionUtil
Imports EldeLin.modMath

Partial Public Module _modIndicators

    'wt
    <Editor.COTLanguageFunctions(), Editor.CProperty("WT_LH", "OSWaveTrader.CDevLastHigh", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function WT_LH(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()

        ' The filter receives this string along with the native exception pointers, and the catch
        ' block appends whatever it then holds after the managed stack trace in the logged text.
        Dim StrackTrace As String = String.Empty
        ' The filter expression runs before the catch. If FilterNativeException returns False, the
        ' exception is not caught here and propagates to the caller unlogged.
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            WT_LH = PluginData("WaveTrader Last High", True, New Single() {fSensitivity, nATRPeriods, nCount})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            ' WT_LH is never assigned on this path, so after logging the caller gets Nothing
            ' rather than an array.
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function

    '--
    <Editor.COTLanguageFunctions(), Editor.CProperty("WT_LL", "OSWaveTrader.CDevLastLow", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function WT_LL(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer, ByVal nCount As Integer) As Single()

        ' Has the same shape as WT_LH, with the same three arguments in the same array order; only
        ' the plugin name differs.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            WT_LL = PluginData("WaveTrader Last Low", True, New Single() {fSensitivity, nATRPeriods, nCount})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    '------------------------
    <Editor.COTLanguageFunctions(), Editor.CProperty("WT_ZZ", "OSWaveTrader.CWTZigZag", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function WT_ZZ(ByVal fSensitivity As Single, ByVal nATRPeriods As Integer) As Single()

        ' Only two values go into the parameter array, so the plugin gets no count argument,
        ' unlike the last-high and last-low functions.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            WT_ZZ = PluginData("WaveTrader ZigZag", True, New Single() {fSensitivity, nATRPeriods})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    'vol sys...

    '--
    <Editor.COTLanguageFunctions(), Editor.CProperty("VFO", "OSVolumeSystemsTwo.CVolumeFlowOscillator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VFO(ByVal nPeriods As Integer, ByVal nSmoothing As Integer) As Single()
        ' Integer arguments widen to Single inside the array, so a period count of 14 arrives as
        ' 14.0; the order periods, smoothing is the order the plugin reads.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            VFO = PluginData("Volume Flow Oscillator", True, New Single() {nPeriods, nSmoothing})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    '--
    <Editor.COTLanguageFunctions(), Editor.CProperty("VHI", "OSVolumeSystemsTwo.CVolumeHeatIndicator", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VHI(ByVal nPeriods As Integer, ByVal nSmoothing As Integer, ByVal fBandwidth As Single) As Single()
        ' The array gets a fourth element, a literal 0, that the caller never supplies. Three
        ' arguments therefore become a four-element array such as {20, 3, 1.5, 0}.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            VHI = PluginData("Volume Heat Indicator", True, New Single() {nPeriods, nSmoothing, fBandwidth, 0})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    '--
    <Editor.COTLanguageFunctions(), Editor.CProperty("VWMA", "OSVolumeSystemsTwo.CVolWeightedMA", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWMA(ByVal nPeriods As Integer) As Single()
        ' Sends a one-element array holding only the period count.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            VWMA = PluginData("Volume Weighted Moving Average", True, New Single() {nPeriods})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    '--
    <Editor.COTLanguageFunctions(), Editor.CProperty("VWMACD", "OSVolumeSystemsTwo.CVolWeightedMACD", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function VWMACD(ByVal nShortPeriods As Integer, ByVal nLongPeriods As Integer) As Single()

        ' The short periods go first and the long periods second. Passing them in the other order
        ' would swap their meanings for the plugin.
        Dim StrackTrace As String = String.Empty
        Try
            'NOTE: NO IF sCOT_RULE=2 BECAUSE LONGSHORTS NOT POSSIBLE WITH COMM PLUGS
            VWMACD = PluginData("Volume Weighted MACD", True, New Single() {nShortPeriods, nLongPeriods})
            Exit Function
        Catch myException As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), StrackTrace)
            LogError(myException, Err.Number, Err.Description, myException.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StrackTrace, False)
        End Try
    End Function


    '====================================================
    '====================================================
    '-- G_CBL...
    <Editor.COTLanguageFunctions(), Editor.CProperty("G_CBL", "OSGuppyTwo.CGuppyCBL", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function GuppyCBL(ByVal nCount As Integer) As Single()
        ' This overload has no Exit Function, but nothing follows End Try, so success and failure
        ' both end the function the same way as in the other wrappers.
        Dim StackTrace As String = String.Empty
        Try
            GuppyCBL = PluginData("Guppy CBL", True, New Single() {nCount})                '<doc:returns type="Single()">Returns the result of the indicator.</doc:returns>
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            ' A caught exception leaves GuppyCBL unassigned, so this overload also returns Nothing
            ' after logging.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' The compiler picks this overload when arrays are passed. The "C,H,L" field in the attribute
    ''' follows the order of the close, high and low parameters below.
    ''' </summary>
    <Editor.COTLanguageFunctions(), Editor.CProperty("G_CBL", "OSGuppyTwo.CGuppyCBL", "Plugins", "", "", "C,H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function GuppyCBL(ByVal afClose() As Single, ByVal afHigh() As Single, _
                                     ByVal afLow() As Single, ByVal nCount As Integer) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' The close array alone sets the bar count, both for indGuppyCBL and for the zero
            ' result on failure. If afClose is Nothing, this line throws NullReferenceException,
            ' which goes to the filter below.
            Dim nArraySize As Integer = afClose.Length
            Dim fGuppyCBLOut() As Single
            ' These receive the above and below series that indGuppyCBL also produces; this
            ' function discards them.
            Dim anAboveValuesDummy() As Integer
            Dim anBelowValuesDummy() As Integer

            'CALCULATE
            If moIndicators.indGuppyCBL(nCount, afClose, afHigh, afLow, nArraySize, fGuppyCBLOut, anAboveValuesDummy, anBelowValuesDummy) Then
                'CHECK DATA AND ASSIGN TO INDICATOR
                If CleanData(fGuppyCBLOut) = False Then
                    ' A False from CleanData only raises the failure flag; the array is still
                    ' returned as cleaned.
                    _SetVBAFailure(True)
                End If
            Else
                ' When the calculation itself reports failure, the flag is raised and the output
                ' is replaced.
                _SetVBAFailure(True)
                ' The replacement is all zeros and matches the input length, so 250 close values
                ' give indexes 0 through 249, each 0.
                ReDim fGuppyCBLOut(afClose.Length - 1)
            End If
            GuppyCBL = fGuppyCBLOut

            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- HRS_MKT...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_MKT", "OSHarnessRelativeStrength.CHRSMkt", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_MKT(ByVal nCount As Integer) As Single()
        ' Passes the count as the plugin's single parameter.
        Dim StackTrace As String = String.Empty
        Try
            HRS_MKT = PluginData("HRS Market", True, New Single() {nCount})                '<doc:returns type="Single()">Returns the result of the indicator.</doc:returns>
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try

    End Function

    '-- HRS_PBL...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_PBL", "OSHarnessRelativeStrength.CPreviousBarLevel", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_PBL(ByVal nCount As Integer) As Single()
        ' This count-only overload goes through PluginData, not through indGuppyCBL.
        Dim StackTrace As String = String.Empty
        Try
            HRS_PBL = PluginData("HRS Previous Bar Level", True, New Single() {nCount})                '<doc:returns type="Single()">Returns the result of the indicator.</doc:returns>
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' This array overload calls moIndicators.indGuppyCBL exactly as the GuppyCBL array overload
    ''' does. The same inputs therefore give the same series, whatever class the attribute names.
    ''' </summary>
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_PBL", "OSHarnessRelativeStrength.CPreviousBarLevel", "Plugins", "", "", "C,H,L", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_PBL(ByVal afClose() As Single, ByVal afHigh() As Single, _
                                     ByVal afLow() As Single, ByVal nCount As Integer) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' The bar count again comes from afClose, and the zero result on failure uses the same
            ' length.
            Dim nArraySize As Integer = afClose.Length
            Dim fGuppyCBLOut() As Single
            Dim anAboveValuesDummy() As Integer
            Dim anBelowValuesDummy() As Integer

            'CALCULATE
            If moIndicators.indGuppyCBL(nCount, afClose, afHigh, afLow, nArraySize, fGuppyCBLOut, anAboveValuesDummy, anBelowValuesDummy) Then
                'CHECK DATA AND ASSIGN TO INDICATOR
                If CleanData(fGuppyCBLOut) = False Then
                    ' As in GuppyCBL, a CleanData failure raises the flag but keeps the data.
                    _SetVBAFailure(True)
                End If
            Else
                _SetVBAFailure(True)
                ' Zero-filled series with one element per close value.
                ReDim fGuppyCBLOut(afClose.Length - 1)
            End If
            HRS_PBL = fGuppyCBLOut

            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- HRS_Diff...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_Diff", "OSHarnessRelativeStrength.CHRSDiff", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_Diff(ByVal nPeriods As Integer, ByVal nSMAPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' PluginDataHRSDiff has no Try of its own. Any exception it raises is therefore filtered
        ' and logged here.
        Dim StackTrace As String = String.Empty
        Try
            ' The display name selects the indicator class inside the helper. The symbol string is
            ' passed through unchanged.
            HRS_Diff = PluginDataHRSDiff("HRS Difference", nPeriods, nSMAPeriods, sRefSymbol)

            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '---------------------------
    Private Function PluginDataHRSDiff(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal nSMAPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Looks up the class registered under the display name, creates it, sets two numeric
        ' parameters and the reference symbol, and runs it on SymbolData. It keeps only the first
        ' output array.
        Dim bRetCode As Boolean
        ' Three slots hold periods, SMA periods and a numeric 0 for index 2. Index 2 is
        ' overwritten with the symbol string once the loop has finished.
        Dim acolParam(2) As Single
        Dim indHRSDiff As CIndicatorBase
        Dim sClassName As String
        Dim afArray() As Single
        Dim afDummy() As Single
        Dim bDummy As Boolean
        Dim i As Integer

        'SET PARMS
        acolParam(0) = nPeriods
        acolParam(1) = nSMAPeriods
        acolParam(2) = 0

        'CREATE PLUGIN INDICATOR CLASS
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            ' mcolIndicators maps a display name to a class name. A name that is absent takes the
            ' outer Else branch instead of raising an error.
            sClassName = CLanguageLib.mcolIndicators.Item(sIndicatorName)
            ' A new instance is created on every call, so no parameter values or results carry
            ' over from an earlier call.
            indHRSDiff = gdelCreatePlottable(sClassName)

            'ASSIGN PARMS
            For i = 0 To indHRSDiff.NumParameters - 1
                indHRSDiff.ParameterValue(i) = acolParam(i)
            Next i
            ' This runs after the loop, so parameter 2 first gets the numeric 0 and then the
            ' reference symbol.
            indHRSDiff.ParameterValueString(2) = sRefSymbol

            'RUN CODE
            bRetCode = indHRSDiff.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, afArray, afDummy, bDummy)
            If bRetCode Then
                ' The CleanData result is discarded here, so unlike the GuppyCBL overloads a
                ' failed clean does not raise the failure flag.
                Call CleanData(afArray)
                PluginDataHRSDiff = afArray
            Else
                _SetVBAFailure(True)
                ' The zero series is sized from SymbolData.NumRec because no input array exists.
                ' For 500 records it has 500 elements.
                ReDim afArray(SymbolData.NumRec - 1)
                PluginDataHRSDiff = afArray
            End If
        Else
            ' An unregistered display name gives the same flagged zero series as a failed run.
            _SetVBAFailure(True)
            ReDim afArray(SymbolData.NumRec - 1)
            PluginDataHRSDiff = afArray
        End If
    End Function

    '-- HRS_Acc_Plus...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_Acc_Plus", "OSHarnessRelativeStrength.CHRSAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function HRS_Acc_Plus(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' Longs selects the plugin's first output array.
            HRS_Acc_Plus = PluginDataHRSAcc("HRS Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Longs)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- HRS_Acc_Minus...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_Acc_Minus", "OSHarnessRelativeStrength.CHRSAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function HRS_Acc_Minus(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' Shorts selects the plugin's second output array.
            HRS_Acc_Minus = PluginDataHRSAcc("HRS Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Shorts)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- HRS_Acc_Comp...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_Acc_Comp", "OSHarnessRelativeStrength.CHRSAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_Acc_Comp(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Makes the same call as HRS_Acc, passing Both, so the two functions return identical
        ' per-bar sums.
        Dim StackTrace As String = String.Empty
        Try
            HRS_Acc_Comp = PluginDataHRSAcc("HRS Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Both)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- HRS_Acc...
    <Editor.COTLanguageFunctions(), Editor.CProperty("HRS_Acc", "OSHarnessRelativeStrength.CHRSAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function HRS_Acc(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' Both asks the helper to add the two plugin outputs bar by bar.
            HRS_Acc = PluginDataHRSAcc("HRS Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Both)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function


    '---------------------------
    Private Function PluginDataHRSAcc(ByVal sIndicatorName As String, ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String, ByVal nWhich As Editor.CProperty.enuLongsShorts) As Single()
        ' nWhich selects the result: Longs returns the first plugin output, Shorts the second,
        ' and Both their per-bar sum. Failure paths match PluginDataHRSDiff, with zeros
        ' sized to SymbolData.NumRec.
        Dim afHRS() As Single
        ' Set only by the run call; if it returns False, none of the Select Case branches run.
        Dim bRetCode As Boolean
        ' Laid out as in PluginDataHRSDiff: linear-regression periods, accumulation periods, then
        ' a placeholder at index 2 for the symbol.
        Dim acolParam(2) As Single
        Dim indHRSAcc As CIndicatorBase
        Dim sClassName As String
        Dim afArray() As Single
        Dim afArray2() As Single
        Dim bDummy As Boolean
        Dim i As Integer

        'SET PARMS
        acolParam(0) = nLRPeriods
        acolParam(1) = nAccPeriods
        acolParam(2) = 0

        'CREATE PLUGIN INDICATOR CLASS
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sClassName = CLanguageLib.mcolIndicators.Item(sIndicatorName)
            ' A fresh instance per call, so the Plus, Minus and Comp functions each run the full
            ' calculation again.
            indHRSAcc = gdelCreatePlottable(sClassName)

            'ASSIGN PARMS
            For i = 0 To indHRSAcc.NumParameters - 1
                ' The same three-slot limit applies: more than three reported parameters throw
                ' here, and the public caller catches the exception.
                indHRSAcc.ParameterValue(i) = acolParam(i)
            Next i
            ' The symbol replaces the 0 placeholder only after every numeric slot has been
            ' written.
            indHRSAcc.ParameterValueString(2) = sRefSymbol

            'RUN CODE
            bRetCode = indHRSAcc.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, afArray, afArray2, bDummy)
            If bRetCode Then
                Select Case nWhich
                    Case Editor.CProperty.enuLongsShorts.Longs
                        Call CleanData(afArray)
                        PluginDataHRSAcc = afArray
                    Case Editor.CProperty.enuLongsShorts.Shorts
                        Call CleanData(afArray2)
                        PluginDataHRSAcc = afArray2
                    Case Editor.CProperty.enuLongsShorts.Both
                        'ADD SUB ARRAYS
                        ReDim afHRS(afArray.Length - 1)
                        For i = 0 To afArray.Length - 1
                            ' The values are added as they come from the plugin, so a bar of 1.5
                            ' and -0.5 gives 1.0 before any cleaning.
                            afHRS(i) = afArray(i) + afArray2(i)
                        Next i

                        ' Cleaning runs once, on the sum, rather than on each input array.
                        Call CleanData(afHRS)

                        PluginDataHRSAcc = afHRS
                End Select
            Else
                ' A failed run raises the flag and returns zeros. nWhich makes no difference here.
                _SetVBAFailure(True)
                ReDim afArray(SymbolData.NumRec - 1)
                PluginDataHRSAcc = afArray
            End If
        Else
            _SetVBAFailure(True)
            ' A missing registration gives the same flagged zero series sized to
            ' SymbolData.NumRec.
            ReDim afArray(SymbolData.NumRec - 1)
            PluginDataHRSAcc = afArray
        End If
    End Function

    '-- RBS_Diff...
    <Editor.COTLanguageFunctions(), Editor.CProperty("RBS_Diff", "OSATMRSBoost.CRSBoostDiff", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function RSB_Diff(ByVal nPeriods As Integer, ByVal nSMAPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' This routes through PluginDataHRSDiff with the name "RSB Difference", so the class comes
        ' from whatever mcolIndicators maps to that name.
        Dim StackTrace As String = String.Empty
        Try
            ' Any exception from the helper, including one from its parameter loop, is filtered
            ' and logged here.
            RSB_Diff = PluginDataHRSDiff("RSB Difference", nPeriods, nSMAPeriods, sRefSymbol)

            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '---------------------------
    Private Function PluginDataRSBDiff(ByVal sIndicatorName As String, ByVal nPeriods As Integer, ByVal nSMAPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Carries out the same steps as PluginDataHRSDiff in the same order: lookup, creation,
        ' numeric parameters, symbol at index 2, then a run whose first output is cleaned and
        ' returned.
        Dim bRetCode As Boolean
        Dim acolParam(2) As Single
        Dim indRSBDiff As CIndicatorBase
        Dim sClassName As String
        Dim afArray() As Single
        Dim afDummy() As Single
        Dim bDummy As Boolean
        Dim i As Integer

        'SET PARMS
        acolParam(0) = nPeriods
        acolParam(1) = nSMAPeriods
        acolParam(2) = 0

        'CREATE PLUGIN INDICATOR CLASS
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sClassName = CLanguageLib.mcolIndicators.Item(sIndicatorName)
            indRSBDiff = gdelCreatePlottable(sClassName)

            'ASSIGN PARMS
            For i = 0 To indRSBDiff.NumParameters - 1
                indRSBDiff.ParameterValue(i) = acolParam(i)
            Next i
            ' Set after the numeric loop, for the same reason as in the HRS helper: the loop would
            ' otherwise overwrite the symbol with 0.
            indRSBDiff.ParameterValueString(2) = sRefSymbol

            'RUN CODE
            bRetCode = indRSBDiff.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, afArray, afDummy, bDummy)
            If bRetCode Then
                Call CleanData(afArray)
                PluginDataRSBDiff = afArray
            Else
                _SetVBAFailure(True)
                ' Zero series with one element per record in SymbolData.
                ReDim afArray(SymbolData.NumRec - 1)
                PluginDataRSBDiff = afArray
            End If
        Else
            _SetVBAFailure(True)
            ReDim afArray(SymbolData.NumRec - 1)
            PluginDataRSBDiff = afArray
        End If
    End Function

    '-- RSB_Acc_Plus...
    <Editor.COTLanguageFunctions(), Editor.CProperty("RSB_Acc_Plus", "OSATMRSBoost.CRSBoostAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Longs)> _
    Public Function RSB_Acc_Plus(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        Dim StackTrace As String = String.Empty
        Try
            ' Longs requests the long-side result from the RS Boost accumulation helper. The
            ' Minus and Comp forms pass Shorts and Both with the same name and periods.
            RSB_Acc_Plus = PluginDataRSBAcc("RS Boost Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Longs)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function


    '-- RSB_Acc_Minus...
    <Editor.COTLanguageFunctions(), Editor.CProperty("RSB_Acc_Minus", "OSATMRSBoost.CRSBoostAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Shorts)> _
    Public Function RSB_Acc_Minus(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Shorts requests the short-side result, matching the Shorts value in this function's
        ' attribute.
        Dim StackTrace As String = String.Empty
        Try
            ' A caught exception leaves the result unassigned, so the caller receives Nothing.
            RSB_Acc_Minus = PluginDataRSBAcc("RS Boost Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Shorts)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function

    '-- RSB_Acc_Comp...
    <Editor.COTLanguageFunctions(), Editor.CProperty("RSB_Acc_Comp", "OSATMRSBoost.CRSBoostAcc", "Plugins", "", "", "", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function RSB_Acc_Comp(ByVal nLRPeriods As Integer, ByVal nAccPeriods As Integer, ByVal sRefSymbol As String) As Single()
        ' Both matches the attribute's Both value; it uses the same name and periods as the Plus
        ' and Minus forms.
        Dim StackTrace As String = String.Empty
        Try
            RSB_Acc_Comp = PluginDataRSBAcc("RS Boost Accumulation", nLRPeriods, nAccPeriods, sRefSymbol, Editor.CProperty.enuLongsShorts.Both)
            Exit Function
        Catch ex As System.Exception When FilterNativeException(Marshal.GetExceptionPointers, StackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & StackTrace, False)
        End Try
    End Function


End Module
