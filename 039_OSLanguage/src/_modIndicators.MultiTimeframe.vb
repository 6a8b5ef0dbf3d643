' Exposes trading-system signals and multi-timeframe indicator values as per-bar Single arrays for
' the scripting language. PatternVolume goes through SystemAsIndicatorData and then SystemData,
' which build a system, run it over SymbolData and turn its signals into +1, -1 or 0 per bar. The
' MT, MTX, MTBAR, MTR and MTRBAR entry points all go through MTIUtil, which compiles or reuses an
' internal indicator, sets its timeframe, computes it and caches fixed-timeframe results. When
' MTIUtil returns Nothing, the entry points set the failure flag and return an array filled with
' FLT_FLOOR.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSGraphs
Imports Editor
Imports OSUtility

Partial Public Module _modIndicators

    ''' <summary>
    ''' Guards MTIUtil against re-entry. It is set for the length of one MTIUtil call, and a nested
    ''' call made while it is set returns Nothing at once.
    ''' </summary>
    Private _indicatorsLoaded As Boolean

#Region "Server-Side Indicator Support - Indicators specific to the server"

#Region " Pattern Support "

    ''' <summary>
    ''' Packs the eleven integer and factor arguments, in declaration order, into one Single array,
    ''' so each position must match the parameter index the PAT7-VOL system expects.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("PATVOL", "OSPatternSystemsSeven.CSystemPATVOL7", "Patterns", "", "Volume Pattern", "", CProperty.enuLongsShorts.Longs)> _
    Public Function PatternVolume(ByVal nType As Integer, ByVal nMACDPeriod1 As Integer, ByVal nMACDPeriod2 As Integer, _
                                ByVal nMACDPeriod3 As Integer, ByVal nClimaxBars As Integer, ByVal nTrendBars As Integer, _
                                ByVal nConfirmBars As Integer, ByVal nVolMAPeriod As Integer, ByVal fMinVolumeSpikeFactor As Single, _
                                ByVal fMaxVolumeSpikeFactor As Single, ByVal nStrength As Integer) _
                    As Single()
        ' Filled by FilterNativeException with native exception details, which are appended to the
        ' logged stack trace.
        Dim sTarg As String = String.Empty

        Try
            Return SystemAsIndicatorData( _
                "PAT7-VOL", New Single() {nType, nMACDPeriod1, nMACDPeriod2, nMACDPeriod3, nClimaxBars, nTrendBars, nConfirmBars, _
                    nVolMAPeriod, fMinVolumeSpikeFactor, fMaxVolumeSpikeFactor, nStrength})

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Resolves a system short name to the program ID used to create the system. An unknown name
    ''' sets the failure flag and returns an all-zero array, one entry per bar, so the caller sees
    ''' no signals.
    ''' </summary>
    Private Function SystemAsIndicatorData(ByVal sSystemName As String, ByVal afParam() As Single) As Single()
        If CLanguageLib.mcolSystemsByShortName.Contains(sSystemName) Then
            Return SystemData(CStr(CLanguageLib.mcolSystemsByShortName(sSystemName)), afParam)
        Else
            'This system is not available!
            _modMain._SetVBAFailure(True)
            Return New Single(SymbolData.NumRec - 1) {}
        End If
    End Function

    ''' <summary>
    ''' Creates the system, applies the parameters and runs it over every bar of SymbolData. Each
    ''' signal is then written into a per-bar array: long becomes 1, short becomes -1 and bars with
    ''' no signal keep 0. For example, a long at record 5 and a short at record 9 give aResult(5)=1
    ''' and aResult(9)=-1. If one record has several signals, the last one wins.
    ''' </summary>
    Private Function SystemData(ByVal sProgID As String, ByVal afParam() As Single) As Single()
        Dim nParam As Integer
        Dim SystemBuilder As CSystemBase
        Dim nIndex As Integer
        Dim signals As CSignals = New CSignals
        Dim aResult() As Single

        SystemBuilder = CType(gdelCreatePlottable(sProgID), CSystemBase)

        'Set the parameters
        If Not afParam Is Nothing Then
            ' Parameters are applied only when enough values are supplied; extra values are
            ' ignored. If too few are supplied, none are applied and the system keeps its own
            ' defaults.
            If SystemBuilder.NumParameters <= afParam.Length Then
                For nParam = 0 To SystemBuilder.NumParameters - 1
                    SystemBuilder.ParameterValue(nParam) = afParam(nParam)
                Next
            End If
        End If

        aResult = New Single(SymbolData.NumRec - 1) {}

        ' The signals are generated over the full record range, 0 to NumRec-1, so the record
        ' numbers returned fall inside aResult.
        Call SystemBuilder.CreateSignals(0, SymbolData.NumRec - 1, SymbolData, signals, New OSIndi.CIndicatorLib())
        For nIndex = 0 To signals.NumberOfSignals - 1
            Select Case signals.ArrSignals(nIndex)
                Case enuSignals.enuSignalsLong
                    aResult(signals.ArrRecordNumbers(nIndex)) = 1
                Case enuSignals.enuSignalsShort
                    aResult(signals.ArrRecordNumbers(nIndex)) = -1
            End Select
        Next

        'Now return the array of data we have built.
        Return aResult
    End Function

#End Region

    ''' <summary>
    ''' Maps the timeframe enumeration to the short timeframe code that MTIUtil takes, for example
    ''' enuDaily to "D". Any other value throws, and the inner handler turns that into a logged
    ''' failure with a FLT_FLOOR-filled result.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MTX", "OSIndi.CMTIndicatorFixed", "Indicator", "", "Multi Timeframe Indicator", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MultiTimeframeFixedX(ByVal sIndicatorFormula As String, ByVal nTimeframe As enuTimeframe, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        Dim sTarg As String = String.Empty
        Dim sTF As String

        Try
            Dim afResults() As Single
            Try
                Select Case nTimeframe
                    Case enuTimeframe.enu1Min
                        sTF = "1M"
                    Case enuTimeframe.enu5Min
                        sTF = "5M"
                    Case enuTimeframe.enu15Min
                        sTF = "15M"
                    Case enuTimeframe.enu30Min
                        sTF = "30M"
                    Case enuTimeframe.enu60Min
                        sTF = "60M"
                    Case enuTimeframe.enuDaily
                        sTF = "D"
                    Case enuTimeframe.enuWeekly
                        sTF = "W"
                    Case enuTimeframe.enuMonthy
                        sTF = "M"
                    Case enuTimeframe.enuQuarterly
                        sTF = "Q"
                    Case enuTimeframe.enuYearly
                        sTF = "Y"
                    Case Else
                        Throw New Exception("MTX: Timeframe parameter " & nTimeframe.ToString & " is not supported.")
                End Select

                ' Passes a relative timeframe of 0 because a fixed code is supplied. The final
                ' False asks for indicator values rather than bar numbers.
                afResults = MTIUtil(sIndicatorFormula, sTF, 0, nTimeframeMethod, False)

                ' Nothing means MTIUtil could not produce data, for example a numeric formula, a
                ' failed compile or re-entry. The caller still gets a full-length array, filled
                ' with FLT_FLOOR.
                If afResults Is Nothing Then
                    _modMain._SetVBAFailure(True)
                    afResults = New Single(SymbolData.NumRec - 1) {}
                    For nIndex As Integer = 0 To afResults.Length - 1
                        afResults(nIndex) = FLT_FLOOR
                    Next
                    Return afResults
                Else
                    Return afResults
                End If
            Catch e As Exception
                ' This handler catches every managed exception from the block above. The outer
                ' native filter therefore sees only exceptions thrown inside this handler itself.
                LogException(e, False)
                _modMain._SetVBAFailure(True)
                afResults = New Single(SymbolData.NumRec - 1) {}
                For nIndex As Integer = 0 To afResults.Length - 1
                    afResults(nIndex) = FLT_FLOOR
                Next
                Return afResults
            End Try

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as MTX, but the caller supplies the timeframe code directly as a string, with no check
    ''' here.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MT", "OSIndi.CMTIndicatorFixed", "Indicator", "", "Multi Timeframe Indicator", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MultiTimeframeFixed(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        Dim sTarg As String = String.Empty

        Try
            Dim afResults() As Single
            Try
                afResults = MTIUtil(sIndicatorFormula, sTimeframe, 0, nTimeframeMethod, False)

                If afResults Is Nothing Then
                    _modMain._SetVBAFailure(True)
                    afResults = New Single(SymbolData.NumRec - 1) {}
                    For nIndex As Integer = 0 To afResults.Length - 1
                        afResults(nIndex) = FLT_FLOOR
                    Next
                    Return afResults
                Else
                    Return afResults
                End If
            Catch e As Exception
                LogException(e, False)
                _modMain._SetVBAFailure(True)
                afResults = New Single(SymbolData.NumRec - 1) {}
                For nIndex As Integer = 0 To afResults.Length - 1
                    afResults(nIndex) = FLT_FLOOR
                Next
                Return afResults
            End Try

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Asks MTIUtil for bar numbers in the other timeframe instead of indicator values. Because
    ''' bGetBarNum is True, these results are never cached.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MTBAR", "OSIndi.CMTIndicatorFixed", "Indicator", "", "Multi Timeframe Indicator - Returns bar # in the alternate timeframe", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MultiTimeframeFixedBar(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        Dim sTarg As String = String.Empty

        Try
            Dim afResults() As Single
            Try
                afResults = MTIUtil(sIndicatorFormula, sTimeframe, 0, nTimeframeMethod, True)

                If afResults Is Nothing Then
                    _modMain._SetVBAFailure(True)
                    afResults = New Single(SymbolData.NumRec - 1) {}
                    For nIndex As Integer = 0 To afResults.Length - 1
                        afResults(nIndex) = FLT_FLOOR
                    Next
                    Return afResults
                Else
                    Return afResults
                End If
            Catch e As Exception
                LogException(e, False)
                _modMain._SetVBAFailure(True)
                afResults = New Single(SymbolData.NumRec - 1) {}
                For nIndex As Integer = 0 To afResults.Length - 1
                    afResults(nIndex) = FLT_FLOOR
                Next
                Return afResults
            End Try

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Passes an empty timeframe string, so MTIUtil uses nRelativeTimeframe through SetTimeframe.
    ''' Results for relative timeframes are never cached.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MTR", "OSIndi.CMTIndicatorRelative", "Indicator", "", "Multi Timeframe Indicator", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MultiTimeframeRelative(ByVal sIndicatorFormula As String, ByVal nRelativeTimeframe As Integer, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        Dim sTarg As String = String.Empty

        Try
            Dim afResults() As Single
            Try
                afResults = MTIUtil(sIndicatorFormula, String.Empty, nRelativeTimeframe, nTimeframeMethod, False)

                If afResults Is Nothing Then
                    _modMain._SetVBAFailure(True)
                    afResults = New Single(SymbolData.NumRec - 1) {}
                    For nIndex As Integer = 0 To afResults.Length - 1
                        afResults(nIndex) = FLT_FLOOR
                    Next
                    Return afResults
                Else
                    Return afResults
                End If
            Catch e As Exception
                LogException(e, False)
                _modMain._SetVBAFailure(True)
                afResults = New Single(SymbolData.NumRec - 1) {}
                For nIndex As Integer = 0 To afResults.Length - 1
                    afResults(nIndex) = FLT_FLOOR
                Next
                Return afResults
            End Try

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Relative-timeframe version of MTBAR: it returns bar numbers and bypasses both the fixed
    ''' timeframe and the cache.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("MTRBAR", "OSIndi.CMTIndicatorRelative", "Indicator", "", "Multi Timeframe Indicator - Returns bar # in the alternate timeframe", "", CProperty.enuLongsShorts.Longs)> _
    Public Function MultiTimeframeRelativeBar(ByVal sIndicatorFormula As String, ByVal nRelativeTimeframe As Integer, ByVal nTimeframeMethod As enuTimeframeMethod) As Single()
        Dim sTarg As String = String.Empty

        Try
            Dim afResults() As Single
            Try
                afResults = MTIUtil(sIndicatorFormula, String.Empty, nRelativeTimeframe, nTimeframeMethod, True)

                If afResults Is Nothing Then
                    _modMain._SetVBAFailure(True)
                    afResults = New Single(SymbolData.NumRec - 1) {}
                    For nIndex As Integer = 0 To afResults.Length - 1
                        afResults(nIndex) = FLT_FLOOR
                    Next
                    Return afResults
                Else
                    Return afResults
                End If
            Catch e As Exception
                LogException(e, False)
                _modMain._SetVBAFailure(True)
                afResults = New Single(SymbolData.NumRec - 1) {}
                For nIndex As Integer = 0 To afResults.Length - 1
                    afResults(nIndex) = FLT_FLOOR
                Next
                Return afResults
            End Try

        Catch excep As Exception When FilterNativeException(Marshal.GetExceptionPointers, sTarg)
            LogError(excep, Err.Number, Err.Description, excep.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTarg, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds or reuses a compiled internal indicator for the formula and runs it in the requested
    ''' timeframe against SymbolData. The result is a per-bar Single array. Nothing means no result
    ''' could be produced.
    ''' </summary>
    Private Function MTIUtil(ByVal sIndicatorFormula As String, ByVal sTimeframe As String, ByVal nTimeFrame As Integer, ByVal nTimeframeMethod As enuTimeframeMethod, ByVal bGetBarNum As Boolean) As Single()
        Dim sTarg As String = String.Empty
        Dim sIndicName As String
        Dim sError As String
        Dim afLng() As Single
        Dim afSht() As Single
        Dim afData() As Single
        Dim nRecordBy As Integer
        Dim dpTargetNative As CNSDPBase
        Dim dpTargetOs As COTDPBase
        Dim nRecordNum As Integer
        Dim nResult() As Single
        Dim oPlottable As CPlottableBase
        Dim oInd As CIndicatorBase
        Dim nRecord As Integer

        ' The early return comes before the Try, so the Finally does not clear the flag still held
        ' by the outer call.
        If _indicatorsLoaded Then Return Nothing

        _indicatorsLoaded = True
        Try
            ' A plain number is not treated as a formula, so no indicator is built for it.
            If IsNumeric(sIndicatorFormula) Then Return Nothing

            dpTargetNative = SymbolData

            Dim cacheKey As String = String.Empty

            ' The cache key is formula, timeframe code and method number. For example,
            ' "SMA(C,10)", "D" and method 1 give "SMA(C,10)-D-1". Only fixed-timeframe value
            ' requests get a key.
            If Not bGetBarNum And sTimeframe <> String.Empty Then ' we don't cache anything if we put actual bar number
                cacheKey = sIndicatorFormula + "-" + sTimeframe + "-" + CInt(nTimeframeMethod).ToString()

                Dim data() As Single
                data = moDataArraysCache.GetData(dpTargetNative, cacheKey)

                If Not data Is Nothing Then
                    Return data
                End If
            End If

            ' GetInternalIndicatorName returns the internal name for the formula. If no compiled
            ' indicator exists yet, it is compiled under that name. An existing one is touched
            ' instead.
            If Not goCIDE.GetInternalIndicatorName(sIndicatorFormula, "____MTIND____", sIndicName) Then
                If Not goCIDE.BuildInternalIndicator(sIndicName, sIndicatorFormula, True, sError) Then

                    Log("MT with " & sIndicatorFormula & " compiled failed: " & sError)
                    Return Nothing
                End If
            Else
                goCIDE.TouchInternalIndicator(sIndicName)
            End If

            ' The plottable is created from the compiled internal indicator through the
            ' "VBAInternalIndicator." program ID prefix.
            oPlottable = goIVotingEngineLib.CreateVBAPlottableObject(sIndicName, "VBAInternalIndicator." & sIndicName, False)

            If oPlottable Is Nothing Then
                Log("MT with " & sIndicatorFormula & " create indicator failed for " & sIndicName)
                Return Nothing
            End If

            oInd = CType(oPlottable, CIndicatorBase)

            ' Indicators that cannot run in another timeframe produce Nothing, which the callers
            ' report as a failure.
            If Not oInd.SupportsTimeframe Then
                Return Nothing
            End If

            ' A non-empty code selects a fixed timeframe; otherwise the integer is used as a
            ' relative timeframe.
            If sTimeframe <> String.Empty Then
                oInd.SetFixedTimeframe(sTimeframe)
            Else
                oInd.SetTimeframe(nTimeFrame)
            End If

            ' enuPrevBarNative and enuDynamic map one to one. Every other method value becomes
            ' enuUsePreviousBar.
            oInd.SetTimeframeMethod(If(nTimeframeMethod = enuTimeframeMethod.enuPrevBarNative, enuHigherTimeframesMethod.enuUsePreviousBarNative, _
                                    If(nTimeframeMethod = enuTimeframeMethod.enuDynamic, enuHigherTimeframesMethod.enuUseCurrentBar, _
                                       enuHigherTimeframesMethod.enuUsePreviousBar)))

            ' The indicator must accept the current symbol data before any values are computed.
            If Not oInd.AdjustDP(dpTargetNative) Then Return Nothing

            ' The cast assumes the created indicator is a CIndicatorWrapper. GetBarNum switches
            ' its output from values to bar numbers.
            CType(oInd, CIndicatorWrapper).GetBarNum = bGetBarNum

            ' Fills the long and short output arrays; a False result aborts the whole call.
            If Not oInd.GetEntryFilterData(dpTargetNative, New OSIndi.CIndicatorLib(), afLng, afSht, False) Then
                Return Nothing
            End If

            ' nRecord still holds its default 0 here, so this branch selects the long output.
            If nRecord >= 0 Then
                OSIndi.CIndicatorLib.CleanData(afLng)
                afData = afLng
            ElseIf nRecord < 0 Then
                OSIndi.CIndicatorLib.CleanData(afSht)
                afData = afSht
            End If

            dpTargetOs = SymbolData

            ' This path runs only when periodicity or compression differ. It remaps each native
            ' record onto the target records; otherwise the data is used as is.
            If dpTargetOs.Periodicity <> dpTargetNative.Periodicity OrElse dpTargetOs.Compression <> dpTargetNative.Compression Then
                nResult = New Single(dpTargetOs.NumRec - 1) {}
                For nRecordNum = 0 To dpTargetNative.NumRec - 1
                    ' ConvertRecord returns the first target record for this native record and
                    ' sets nRecordBy to the source index to read. A negative return means there is
                    ' no matching target record.
                    nRecord = CStrategyBlockUtils.ConvertRecord(CType(dpTargetNative, COTDPBase), dpTargetOs, nRecordNum, False, nRecordBy)

                    If nRecord < 0 Then
                        ' With no match, the previous slot's value is carried forward. Slot 0
                        ' keeps its initial 0.
                        If nRecordNum > 0 Then
                            nResult(nRecordNum) = nResult(nRecordNum - 1)
                        End If
                    Else
                        ' The value is written from the matched record to the end of the array,
                        ' and later native records overwrite the tail. For example, if record 3
                        ' maps to 7 and record 4 maps to 9, slots 7 and 8 keep record 3's value.
                        For nRecord = nRecord To dpTargetOs.NumRec - 1
                            nResult(nRecord) = afData(If(nRecordBy >= 0, nRecordBy, nRecordNum))
                        Next
                    End If
                Next
            Else
                nResult = afData
            End If

            ' The final array is cleaned again before it is cached, so cached and fresh results
            ' match.
            OSIndi.CIndicatorLib.CleanData(nResult)

            If cacheKey <> String.Empty Then
                moDataArraysCache.AddData(dpTargetNative, cacheKey, nResult)
            End If

            Return nResult
        Finally
            ' Always clears the re-entry guard, including on early returns and exceptions.
            _indicatorsLoaded = False
        End Try
    End Function

#End Region

#Region " Parameters Structure "

    ''' <summary>
    ''' Describes one script parameter by name and type. The constructor sets only those two fields,
    ''' so sValue and nValue keep their defaults, Nothing and 0, until they are assigned.
    ''' </summary>
    Public Structure ParameterInfo

        Public nType As enuParamType
        Public sName As String
        Public sValue As String     'The parameter value when it is not provided
        Public nValue As Single     'The parameter value when it is not provided

        Public Sub New(ByVal sName As String, ByVal nType As enuParamType)
            Me.sName = sName
            Me.nType = nType
        End Sub

    End Structure

#End Region

End Module
