' Exposes technical indicators to the scripting language as functions that return one Single per
' bar, all computed by a shared CIndicatorLibBase that _Initialize must store before any indicator
' is called. Most indicators come as a pair: an overload without price arrays reads them from
' SymbolData and forwards to an overload taking explicit arrays, which asks the library for bars 0
' to the first array's length. A library failure or a False from CleanData raises the failure flag
' through _SetVBAFailure. On library failure the caller still receives a zero-filled array as long
' as the input. ParamsInfo keeps per-library parameter metadata in one shared sorted list.
Imports EldeLin
Imports OSUtility
Imports OSIndi
Imports System.Security
Imports System.Runtime.InteropServices
Imports System.Collections.Generic
Imports OSGraphs
Imports System.Reflection
Imports System.ComponentModel
Imports OSEditor


<Global.System.CLSCompliant(False)> _
Partial Public Module _modIndicators

    ''' <summary>
    ''' Equals the most negative finite Single, that is the negative of Single.MaxValue.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -3.4028235E+38

    'Indicator library to access derivative indicator functions
    Private moIndicators As CIndicatorLibBase
    Private mdLastCompileErrorMsg As DateTime

    ''' <summary>
    ''' Module fields are shared state: these instances are created once with the module and every
    ''' caller in the process sees the same objects.
    ''' </summary>
    Private moSeasonality As New CSeasonalityIndicator
    Private moNetLongs As New CCOTNetLongs
    Private moCOTIndex As New CCOTIndex

    'Used to stored the params info for each indicator library
    Private moParamsList As New SortedList


    Private moDataArraysCache As New OSUtility.CDataArrayCache


    ''' <summary>
    ''' Keyed per indicator library. The getter returns the stored array, or Nothing when the key is
    ''' absent. The setter only ever adds, so the first array stored under a key is the one every
    ''' later read sees. Because moParamsList is a non-generic SortedList, values come back as
    ''' Object, hence the CType. A Nothing key makes ContainsKey throw.
    ''' </summary>
    Public Property ParamsInfo(ByVal sKey As String) As ParameterInfo()
        Get
            ' Receives native exception details from FilterNativeException in the When clause. It
            ' is declared outside the Try because a variable declared inside the Try block is not
            ' in scope in the Catch.
            Dim sNativeInfo As String = String.Empty
            Try
                If moParamsList.ContainsKey(sKey) = True Then
                    Return CType(moParamsList(sKey), ParameterInfo())
                Else
                    Return Nothing
                End If

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers
                ' still describes the faulting context. Only exceptions the filter accepts are
                ' logged here; any others propagate to the caller. After logging, the getter falls
                ' through and returns Nothing.
                Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As ParameterInfo())
            'Don't modify existing items
            If moParamsList.ContainsKey(sKey) = False Then
                ' Stores the result of CopyParamInfo rather than Value itself. A second Set with
                ' an existing key is silently ignored, with no error.
                moParamsList.Add(sKey, CopyParamInfo(Value))
            End If

        End Set
    End Property

    ''' <summary>
    ''' Must run before any indicator function, since each of them dereferences moIndicators.
    ''' Calling it again replaces the library for every later call from any caller.
    ''' </summary>
    <Global.System.CLSCompliant(False)> _
    Public Sub _Initialize(ByVal oIndicators As EldeLin.CIndicatorLibBase)

        Dim sNativeInfo As String = String.Empty
        Try
            moIndicators = oIndicators

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns whatever _Initialize last stored, or Nothing if it has not run yet.
    ''' </summary>
    <Global.System.CLSCompliant(False)> _
    Public ReadOnly Property _IndicatorLibBase() As CIndicatorLibBase
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Return moIndicators
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike the paired indicators, this passes the whole SymbolData object and takes its range
    ''' from SymbolData.NumRec rather than from an array length. Bar 0 is the first bar.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("SCAN_COUNT", "OSIndi.CScanCount", "Indicator", "", _
    "", "C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function ScanCount(ByVal sScanName As String, ByVal nPeriodsBack As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nLastBar As Integer = SymbolData.NumRec
            Dim afScanCount() As Single

            ' afScanCount is passed unassigned and read afterwards, so the library is expected to
            ' fill it through that argument. A False from CleanData only flags failure; the array
            ' is still returned as CleanData left it.
            If moIndicators.indScanCount(SymbolData, 0, SymbolData.NumRec, sScanName, nPeriodsBack, afScanCount) = True Then
                If OSIndi.CIndicatorLib.CleanData(afScanCount) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' ReDim without Preserve yields default zeros. For example, 500 records gives
                ' ReDim (499), which is indices 0 through 499, so callers indexing by bar still
                ' get a full-length array.
                ReDim afScanCount(SymbolData.NumRec - 1)
            End If

            Return afScanCount

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' A filtered exception is logged and the function returns Nothing, not a zero array,
            ' because the function's return value is never assigned before the Catch.
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function


#Region " Volume-Based Indicators "

    ''' <summary>
    ''' Reads high, low, close and volume from SymbolData, in the order of the attribute's field
    ''' list "H,L,C,V", and forwards them to the array overload. Any exception there is handled
    ''' inside that overload, which then returns Nothing.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AD", "OSIndi.CAccumDist", "Indicator", "", "", _
     "H,L,C,V", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AccumulationDistribution() As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AccumulationDistribution = AccumulationDistribution(SymbolData.ArrHigh, _
                                                                SymbolData.ArrLow, _
                                                                SymbolData.ArrClose, _
                                                                SymbolData.ArrVolume)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Both overloads carry identical attributes, so they share the "AD" key and field list.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AD", "OSIndi.CAccumDist", "Indicator", "", "", _
     "H,L,C,V", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AccumulationDistribution(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            ' The range end is the high array's length, so low, close and volume must be at least
            ' that long. The zero fallback below uses the same length.
            Dim nLastBar As Integer = afHigh.Length
            Dim afAD() As Single

            ' indAccumDist fills afAD through its last argument. A False return means there is no
            ' usable output and the fallback path is taken.
            If moIndicators.indAccumDist(nFirstBar, nLastBar, afHigh, afLow, afClose, afVolume, afAD) = True Then
                If OSIndi.CIndicatorLib.CleanData(afAD) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On failure the result is all zeros with afHigh.Length elements. For example, 100
                ' bars gives ReDim (99), which is indices 0 to 99.
                ReDim afAD(afHigh.Length - 1)
            End If

            Return afAD

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            ' Only this overload also raises the failure flag on a filtered exception. It then
            ' returns Nothing.
            Call _SetVBAFailure(True)
        End Try

    End Function

#End Region


#Region " Trend-Based Indicators "

    ''' <summary>
    ''' nPeriods and fLimitMove pass through unchanged to the array overload, together with open,
    ''' high, low and close from SymbolData.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ASWING", "OSIndi.CAccumulationSwingIndex", "Indicator", "", "", _
     "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AccumulationSwingIndex(ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AccumulationSwingIndex = AccumulationSwingIndex(SymbolData.ArrOpen, _
                                                            SymbolData.ArrHigh, _
                                                            SymbolData.ArrLow, _
                                                            SymbolData.ArrClose, _
                                                            nPeriods, _
                                                            fLimitMove)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ASWING", "OSIndi.CAccumulationSwingIndex", "Indicator", "", "", _
     "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AccumulationSwingIndex(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer, ByVal fLimitMove As Single) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            ' The bar count comes from afOpen, so the open array sets the range for the high, low
            ' and close arrays as well.
            Dim nLastBar As Integer = afOpen.Length
            Dim afASWING() As Single

            ' The library fills afASWING through its last argument. Success still depends on
            ' CleanData accepting the values.
            If moIndicators.indAccumulationSwingIndex(nFirstBar, nLastBar, afOpen, afHigh, afLow, afClose, nPeriods, fLimitMove, afASWING) = True Then
                If OSIndi.CIndicatorLib.CleanData(afASWING) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A zero array the length of afOpen keeps the per-bar shape even when the library
                ' fails.
                ReDim afASWING(afOpen.Length - 1)
            End If

            Return afASWING

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Forwards SymbolData's high, low and close with nPeriods. A filtered exception leaves the
    ''' result as Nothing.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX", "OSIndi.CADX", "Indicator", "", "", _
     "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AverageDirectionalMovementIndex(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AverageDirectionalMovementIndex = AverageDirectionalMovementIndex(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX", "OSIndi.CADX", "Indicator", "", "", _
     "H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AverageDirectionalMovementIndex(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim afADX() As Single
            Dim afTemp1() As Single, afTemp2() As Single, afTemp3() As Single
            Dim nFirstBar As Integer = 0
            ' The range is sized by afHigh; afLow and afClose must be at least as long.
            Dim nLastBar As Integer = afHigh.Length

            ' indADX produces four output arrays in one call. This overload keeps the first and
            ' discards the other three. AverageDirectionalMovementRating makes the same call and
            ' keeps the second.
            If moIndicators.indADX(nFirstBar, nLastBar, afHigh, afLow, afClose, nPeriods, afADX, afTemp1, afTemp2, afTemp3) = True Then
                If OSIndi.CIndicatorLib.CleanData(afADX) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A zero array of afHigh.Length elements is returned when the library reports
                ' failure.
                ReDim afADX(afHigh.Length - 1)
            End If

            Return afADX

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Shares the CADX class name with the ADX function but has its own "ADX_R" key and the None
    ''' long/short setting.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX_R", "OSIndi.CADX", "Indicator", "", "", _
     "H,L,C", Editor.CProperty.enuLongsShorts.None)> _
     Public Function AverageDirectionalMovementRating(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AverageDirectionalMovementRating = AverageDirectionalMovementRating(SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("ADX_R", "OSIndi.CADX", "Indicator", "", "", _
     "H,L,C", Editor.CProperty.enuLongsShorts.None)> _
     Public Function AverageDirectionalMovementRating(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim afADX() As Single
            Dim afADXR() As Single
            Dim afTemp1() As Single, afTemp2() As Single
            Dim nFirstBar As Integer = 0
            Dim nLastBar As Integer = afHigh.Length

            ' This is the same indADX call as AverageDirectionalMovementIndex, but the second
            ' output slot is returned. Each rating request therefore recomputes the ADX as well.
            If moIndicators.indADX(nFirstBar, nLastBar, afHigh, afLow, afClose, nPeriods, afADX, afADXR, afTemp1, afTemp2) = True Then
                If OSIndi.CIndicatorLib.CleanData(afADXR) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' Fallback is sized by afHigh, matching the range passed to the library.
                ReDim afADXR(afHigh.Length - 1)
            End If

            Return afADXR

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Uses only the close array from SymbolData; nPeriods is forwarded unchanged.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AR_DOWN", "OSIndi.CAroon", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Shorts)> _
     Public Function AroonDown(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AroonDown = AroonDown(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AR_DOWN", "OSIndi.CAroon", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Shorts)> _
     Public Function AroonDown(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            Dim nLastBar As Integer = afData.Length
            Dim afAroonDown() As Single
            Dim afTemp1() As Single, afTemp2() As Single

            ' indAroonOscillator fills three outputs in its fifth, sixth and seventh arguments.
            ' AroonUp keeps the fifth, this function keeps the sixth and AroonOscillator keeps the
            ' seventh. Reordering the arguments would swap which line each function returns.
            If moIndicators.indAroonOscillator(nFirstBar, nLastBar, afData, nPeriods, afTemp1, afAroonDown, afTemp2) = True Then
                If OSIndi.CIndicatorLib.CleanData(afAroonDown) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' A zero array of afData.Length elements is returned when the library call fails.
                ReDim afAroonDown(afData.Length - 1)
            End If

            Return afAroonDown

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Same source data as AroonDown, but the result comes from a different output slot of the
    ''' shared library call.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AR_UP", "OSIndi.CAroon", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Longs)> _
     Public Function AroonUp(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AroonUp = AroonUp(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AR_UP", "OSIndi.CAroon", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Longs)> _
     Public Function AroonUp(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            Dim nLastBar As Integer = afData.Length
            Dim afAroonUp() As Single
            Dim afTemp1() As Single, afTemp2() As Single

            ' The up line is taken from the first output slot; the down and oscillator arrays
            ' computed alongside it are dropped.
            If moIndicators.indAroonOscillator(nFirstBar, nLastBar, afData, nPeriods, afAroonUp, afTemp1, afTemp2) = True Then
                If OSIndi.CIndicatorLib.CleanData(afAroonUp) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' Uses the same fallback sizing as AroonDown, so both lines always match the input
                ' length.
                ReDim afAroonUp(afData.Length - 1)
            End If

            Return afAroonUp

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Forwards SymbolData's close array; each call runs the full Aroon computation again.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AROSC", "OSIndi.CAroonOscillator", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AroonOscillator(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            AroonOscillator = AroonOscillator(SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("AROSC", "OSIndi.CAroonOscillator", "Indicator", "", "", _
     "C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function AroonOscillator(ByVal afData() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            Dim nLastBar As Integer = afData.Length
            Dim afAroonOsc() As Single
            Dim afTemp1() As Single, afTemp2() As Single

            ' Keeps the third output slot. The up and down lines are computed in the same call and
            ' then discarded.
            If moIndicators.indAroonOscillator(nFirstBar, nLastBar, afData, nPeriods, afTemp1, afTemp2, afAroonOsc) = True Then
                If OSIndi.CIndicatorLib.CleanData(afAroonOsc) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' The zero-filled fallback is afData.Length long.
                ReDim afAroonOsc(afData.Length - 1)
            End If

            Return afAroonOsc

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Forwards SymbolData's open, high, low and close with nPeriods, matching the attribute's
    ''' "O,H,L,C" order.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BOP", "OSIndi.CBalanceOfPower", "Indicator", "", "", _
     "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function BalanceOfPower(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            BalanceOfPower = BalanceOfPower(SymbolData.ArrOpen, SymbolData.ArrHigh, SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BOP", "OSIndi.CBalanceOfPower", "Indicator", "", "", _
     "O,H,L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function BalanceOfPower(ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            ' The range comes from afOpen, so the open array bounds the high, low and close
            ' arrays.
            Dim nLastBar As Integer = afOpen.Length
            Dim afBOP() As Single

            ' nPeriods is passed through to the library. The output arrives in afBOP, the last
            ' argument.
            If moIndicators.indBalanceOfPower(nFirstBar, nLastBar, afOpen, afHigh, afLow, afClose, nPeriods, afBOP) = True Then
                If OSIndi.CIndicatorLib.CleanData(afBOP) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' When the library fails, the caller still receives zeros with afOpen.Length
                ' elements.
                ReDim afBOP(afOpen.Length - 1)
            End If

            Return afBOP

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    ''' <summary>
    ''' Reads low and close from SymbolData, matching the "L,C" field list, and forwards them with
    ''' nPeriods.
    ''' </summary>
    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BEAR", "OSIndi.CBearPower", "Indicator", "", "", _
     "L,C", Editor.CProperty.enuLongsShorts.Both)> _
    Public Function BearPower(ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            BearPower = BearPower(SymbolData.ArrLow, SymbolData.ArrClose, nPeriods)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    <Editor.COTLanguageFunctions()> _
    <Editor.CProperty("BEAR", "OSIndi.CBearPower", "Indicator", "", "", _
     "L,C", Editor.CProperty.enuLongsShorts.Both)> _
     Public Function BearPower(ByVal afLow() As Single, ByVal afClose() As Single, ByVal nPeriods As Integer) As Single()

        Dim sNativeInfo As String = String.Empty
        Try
            Dim nFirstBar As Integer = 0
            ' The range is sized by afLow; afClose must be at least as long.
            Dim nLastBar As Integer = afLow.Length
            Dim afBEAR() As Single

            ' afBEAR is filled by the library. Its contents are still subject to CleanData before
            ' being returned.
            If moIndicators.indBearPower(nFirstBar, nLastBar, afLow, afClose, nPeriods, afBEAR) = True Then
                If OSIndi.CIndicatorLib.CleanData(afBEAR) = False Then
                    Call _SetVBAFailure(True)
                End If
            Else
                Call _SetVBAFailure(True)
                ' On library failure the result becomes zeros with afLow.Length elements. For
                ' example, 30 bars gives ReDim (29).
                ReDim afBEAR(afLow.Length - 1)
            End If

            Return afBEAR

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call EldeLin.modOTError.LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

#End Region

End Module
