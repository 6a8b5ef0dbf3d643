' Exposes indicator-language functions that each return one Single per bar of the current symbol:
' plugin indicator series, time-of-day and session filters, and bar calendar fields. The plugin
' wrappers pack their arguments into a Single array and pass it to PluginData. PluginData maps a
' display name to a ProgID through mcolIndicators and hands it to IndicatorData, which creates the
' plottable, copies parameters, runs GetEntryFilterData and returns the entry or exit series
' picked by a Boolean. SDKData does the same lookup and run but sets each parameter by its
' declared type from ParameterInfo records. The time filters mark qualifying bars with -1 and
' leave the rest 0, and the session variants resolve a daily trade period through
' GetTradePeriodForSession. Everything reads the shared SymbolData, and a failed plugin lookup or
' run sets the VBA failure flag and yields NumRec zeros.
Imports System.Math
Imports EldeLin
Imports EldeLin.CIndicatorBase
Imports OSIndi.CIndicatorLib
Imports EldeLin.CPlottableBase
Imports EldeLin.CNSDPBase
Imports EldeLin.CIndicatorLibBase
Imports OSLanguage.CLanguageLib
Imports Editor
Imports System.Collections.Generic
Imports OSUtility
Imports EldeLin.CSetupElliottBaseSymbolConfig

Partial Public Module _modIndicators

#Region "Indicator Definitions"

#Region "Gator Indicators"

#Region "Alligator Indicators"

    ''' <summary>
    ''' Passes the same period and shift to all three period/shift pairs of the "Alligator" plugin
    ''' and, with bLong False, returns its exit array rather than its entry array.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AlligatorTeeth", "OSGatorTrader.CAlligator", "Plugins", "8,5")> _
    Public Function AlligatorTeeth(ByVal nPeriod As Integer, ByVal nShift As Integer) As Single()
        ' strStack is declared outside Try so the exception filter can use it, and it is appended
        ' to the logged stack trace. When the filter accepts an exception, the error is logged
        ' and, with no Return reached, the function returns Nothing. When the filter rejects it,
        ' the exception propagates to the caller.
        Dim strStack As String = String.Empty
        Try
            ' The Integer arguments widen to Single in the array literal. IndicatorData copies
            ' only as many leading values as the plugin declares parameters, so these six values
            ' cover a plugin taking up to six.
            Return _modIndicators.PluginData("Alligator", False, New Single() {nPeriod, nShift, nPeriod, nShift, nPeriod, nShift})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Fills the first two pairs with -1 and only the third pair with the caller's period and
    ''' shift. It then takes the entry array (bLong True) from the same "Alligator" plugin that
    ''' AlligatorTeeth reads.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AlligatorLips", "OSGatorTrader.CAlligator", "Plugins", "5,3")> _
    Public Function AlligatorLips(ByVal nPeriod As Integer, ByVal nShift As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("Alligator", True, New Single() {-1, -1, -1, -1, nPeriod, nShift})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Forwards all six values in jaw, teeth, lips order to the "GatorEating" plugin and returns
    ''' its entry array. Its attribute has no fourth argument, unlike the Alligator functions.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GatorEating", "OSGatorTrader.CAlligatorEating", "Plugins")> _
    Public Function GatorEating(ByVal nJawPeriod As Integer, _
                                ByVal nJawShift As Integer, _
                                ByVal nTeethPeriod As Integer, _
                                ByVal nTeethShift As Integer, _
                                ByVal nLipsPeriod As Integer, _
                                ByVal nLipsShift As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("GatorEating", True, New Single() {nJawPeriod, nJawShift, _
                                                                  nTeethPeriod, nTeethShift, _
                                                                  nLipsPeriod, nLipsShift})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

#Region "Gator Oscillator"
    ''' <summary>
    ''' GatorUpper and GatorLower run the same "Gator Oscillator" plugin with identical parameters.
    ''' Only the bLong flag differs, so Upper returns the entry array and Lower returns the exit
    ''' array.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GatorUpper", "OSGatorTrader.CGator", "Plugins")> _
    Public Function GatorUpper(ByVal nJawPeriod As Integer, _
                                    ByVal nJawShift As Integer, _
                                    ByVal nTeethPeriod As Integer, _
                                    ByVal nTeethShift As Integer, _
                                    ByVal nLipsPeriod As Integer, _
                                    ByVal nLipsShift As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("Gator Oscillator", True, New Single() {nJawPeriod, nJawShift, _
                                                                  nTeethPeriod, nTeethShift, _
                                                                  nLipsPeriod, nLipsShift})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' IndicatorData creates and runs a new plottable on every call, so reading both halves runs
    ''' the oscillator twice.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GatorLower", "OSGatorTrader.CGator", "Plugins")> _
    Public Function GatorLower(ByVal nJawPeriod As Integer, _
                               ByVal nJawShift As Integer, _
                               ByVal nTeethPeriod As Integer, _
                               ByVal nTeethShift As Integer, _
                               ByVal nLipsPeriod As Integer, _
                               ByVal nLipsShift As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("Gator Oscillator", False, New Single() {nJawPeriod, nJawShift, _
                                                                  nTeethPeriod, nTeethShift, _
                                                                  nLipsPeriod, nLipsShift})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function
#End Region
#End Region

#Region "GTAweOsc"
    ''' <summary>
    ''' The two values are applied only if the plugin declares at most two parameters. If it
    ''' declares more, IndicatorData copies none, because this is not the BrisaNexTwo case, and the
    ''' plugin keeps its own values.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GTAweOsc", "OSGatorTrader.CGTAwesomeOscillator", "Plugins")> _
    Public Function GTAweOsc(ByVal nShortPeriods As Integer, _
                            ByVal nLongPeriods As Integer) As Single()

        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("GT Awesome Oscillator", True, New Single() {nShortPeriods, nLongPeriods})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

#End Region

#Region "GTAcc"
    ''' <summary>
    ''' Same rule with three values: a plugin declaring more than three parameters receives none of
    ''' them.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("GTAcc", "OSGatorTrader.CGTAcceleration", "Plugins")> _
    Public Function GTAcc(ByVal nShortPeriods As Integer, _
                            ByVal nLongPeriods As Integer, _
                            ByVal nTriggerLine As Integer) As Single()

        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("GT Acceleration Oscillator", True, New Single() {nShortPeriods, nLongPeriods, nTriggerLine})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

#End Region

#Region "OSCatchAWave Indicators"
#Region "CAW_VP"

    ''' <summary>
    ''' The boundary values reach the plugin only if the class mapped to "CAW_VP" in mcolIndicators
    ''' declares at most two parameters; the entry array is returned.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CAW_VP", "OSCatchAWave.CCAWVWAPIndicator", "Plugins")> _
    Public Function CAW_VP(ByVal nBoundary As Integer, _
                           ByVal nBoundaryPeriods As Integer) As Single()

        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("CAW_VP", True, New Single() {nBoundary, nBoundaryPeriods})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

#End Region

#Region "GAW_ZZ"

    ''' <summary>
    ''' fSensitivity is already Single and keeps its fraction (0.5 stays 0.5), while nATRPeriods
    ''' widens from Integer. Both reach the plugin as ParameterValue entries in that order.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("CAW_ZZ", "OSCatchAWave.CCAWZigZag", "Plugins")> _
    Public Function CAW_ZZ(ByVal fSensitivity As Single, _
                           ByVal nATRPeriods As Integer) As Single()

        Dim strStack As String = String.Empty
        Try
            Return _modIndicators.PluginData("CAW_ZZ", True, New Single() {fSensitivity, nATRPeriods})
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

#End Region
#End Region


    ''' <summary>
    ''' Resolves sIndicatorName to a ProgID string through mcolIndicators and delegates to
    ''' IndicatorData. Callers pass a ready Single array, which the ParamArray receives as that
    ''' array. An unknown name sets the VBA failure flag and returns NumRec zeros, so callers still
    ''' get one value per bar and no plugin is created.
    ''' </summary>
    Private Function PluginData(ByVal sIndicatorName As String, ByVal bLong As Boolean, ByVal ParamArray afParam() As Single) As Single()
        If mcolIndicators.Contains(sIndicatorName) Then
            PluginData = _modIndicators.IndicatorData(CStr(mcolIndicators.Item(sIndicatorName)), bLong, afParam)
        Else
            _SetVBAFailure(True)
            ReDim PluginData(SymbolData.NumRec - 1)
        End If
    End Function


    ''' <summary>
    ''' Creates a new plottable from the ProgID on every call and applies afParam by position. It
    ''' then runs GetEntryFilterData against SymbolData with a fresh CIndicatorLib. bLong True
    ''' returns the entry array and False returns the exit array; the other array is dropped.
    ''' </summary>
    Private Function IndicatorData(ByVal sProgID As String, ByVal bLong As Boolean, ByVal ParamArray afParam() As Single) As Single()
        Dim ind As EldeLin.CIndicatorBase
        Dim afEntry() As Single
        Dim afExit() As Single
        Dim bShadeConnectors As Boolean
        Dim j As Integer

        ind = gdelCreatePlottable(sProgID)

        ' A Nothing afParam skips parameter setup entirely. With a ParamArray this happens only
        ' when Nothing is passed explicitly, because an omitted argument list arrives as an empty
        ' array.
        If Not afParam Is Nothing Then
            'Catch change in last paramter output type
            If sProgID.IndexOf("BrisaNexTwo") >= 0 Then
            End If

            ' Parameters are copied only when at least as many values are supplied as the plugin
            ' takes. Extra values are ignored. If fewer are supplied and the ProgID is not
            ' BrisaNexTwo, no parameter is set and the plugin keeps its own values.
            If ind.NumParameters <= afParam.Length() Then
                ' Example: a plugin with 2 parameters given the six-value Alligator array receives
                ' afParam(0) and afParam(1) only.
                For j = 0 To ind.NumParameters - 1
                    ind.ParameterValue(j) = afParam(j)
                Next j
            ElseIf sProgID.IndexOf("BrisaNexTwo") >= 0 Then
                ' For BrisaNexTwo with too few values, all but the last supplied value fill the
                ' leading slots, and the last one goes to the plugin's final parameter. For
                ' example, with 5 plugin parameters and 3 values, slots 0 and 1 get afParam(0) and
                ' afParam(1), slot 4 gets afParam(2), and slots 2 and 3 are left untouched.
                For j = 0 To afParam.Length - 2
                    ind.ParameterValue(j) = afParam(j)
                Next j
                ind.ParameterValue(ind.NumParameters - 1) = afParam(afParam.Length - 1)
            End If
        End If

        ' The code relies on a True result having filled the requested array. CleanData runs only
        ' on the array that is returned.
        If ind.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, afEntry, afExit, bShadeConnectors) Then
            If bLong Then
                CleanData(afEntry)
                IndicatorData = afEntry
            Else
                CleanData(afExit)
                IndicatorData = afExit
            End If
        Else
            ' On a False result the failure flag is set and afEntry is reallocated as NumRec
            ' zeros, replacing whatever the call left in it.
            _SetVBAFailure(True)
            ReDim afEntry(SymbolData.NumRec - 1)
            IndicatorData = afEntry
        End If
    End Function

    ''' <summary>
    ''' Unlike IndicatorData, this sets each plugin parameter by its declared type from a
    ''' ParameterInfo record, matching records to parameters by index. atParam must hold at least
    ''' NumParameters entries; extra records are ignored. An unknown name and a False run both fall
    ''' through to the failure flag and a zero-filled result.
    ''' </summary>
    Public Function SDKData(ByVal sIndicatorName As String, ByVal bLong As Boolean, ByVal atParam() As ParameterInfo) As Single()
        Dim strStack As String = String.Empty
        Try
            Dim sClass As String

            If mcolIndicators.Contains(sIndicatorName) Then
                Dim ind As EldeLin.CIndicatorBase
                sClass = CStr(mcolIndicators.Item(sIndicatorName))
                ind = gdelCreatePlottable(sClass)

                For j As Integer = 0 To ind.NumParameters - 1
                    ' String and enum parameters both take the record's sValue text, through
                    ' different setters; every other type takes nValue.
                    If ind.ParameterType(j) = EldeLin.enuParamType.enuParamTypeString Then
                        ind.ParameterValueString(j) = atParam(j).sValue
                    ElseIf ind.ParameterType(j) = EldeLin.enuParamType.enuParamTypeEnum Then
                        ind.ParameterValueEnum(j) = atParam(j).sValue
                    Else
                        ind.ParameterValue(j) = atParam(j).nValue
                    End If
                Next j

                'Process and return data
                Dim afEntry() As Single
                Dim afExit() As Single
                Dim bShadeConnectors As Boolean

                If ind.GetEntryFilterData(SymbolData, New OSIndi.CIndicatorLib, afEntry, afExit, bShadeConnectors) Then
                    If bLong Then
                        CleanData(afEntry)
                        SDKData = afEntry
                    Else
                        CleanData(afExit)
                        SDKData = afExit
                    End If
                    ' Leaving here skips the failure lines below, so those lines run only when the
                    ' name is unknown or the run returned False.
                    Exit Function
                End If
            End If

            _SetVBAFailure(True)
            ReDim SDKData(SymbolData.NumRec - 1)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Builds a new array the same length as atParams and constructs each element with New from its
    ''' name and type before copying both values. The result therefore holds its own elements rather
    ''' than the caller's. An empty input gives an empty array, since ReDim to -1 yields zero
    ''' elements.
    ''' </summary>
    Private Function CopyParamInfo(ByVal atParams() As ParameterInfo) As ParameterInfo()
        Dim tParams() As ParameterInfo
        ReDim tParams(atParams.Length - 1)
        For j As Integer = 0 To atParams.Length - 1
            tParams(j) = New ParameterInfo(atParams(j).sName, atParams(j).nType)
            tParams(j).nValue = atParams(j).nValue
            tParams(j).sValue = atParams(j).sValue
        Next j

        Return tParams
    End Function

#Region "Time Filters"
    ''' <summary>
    ''' Compares only each bar's time of day, ignoring its date, and marks bars at or after the
    ''' threshold with -1; all others stay 0 from ReDim. With 9, 30 a 09:30 bar gets -1 and a 09:29
    ''' bar gets 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AfterTime", "", "Time", "9, 30")> _
    Public Function AfterTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            ' TimeSpan normalises overflowing minutes, so (9, 90) means 10:30. A negative total
            ' compares below every TimeOfDay and marks all bars.
            Dim tPeriodTime As System.TimeSpan = New System.TimeSpan(nHour, nMinutes, 0)
            Dim afResult() As Single
            ReDim afResult(SymbolData.NumRec - 1)
            Dim dtDate() As DateTime = SymbolData.ArrDate

            ' The loop runs NumRec times and expects ArrDate to hold at least that many dates.
            For j As Integer = 0 To SymbolData.NumRec - 1
                If (dtDate(j).TimeOfDay >= tPeriodTime) Then
                    afResult(j) = -1
                End If
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Strict less-than is the complement of AfterTime's &gt;=, so with the same arguments each bar
    ''' is marked by exactly one of the two. With 9, 30 a 09:29 bar gets -1 and a 09:30 bar gets 0.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BeforeTime", "", "Time", "9, 30")> _
    Public Function BeforeTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            Dim tPeriodTime As System.TimeSpan = New System.TimeSpan(nHour, nMinutes, 0)
            Dim afResult() As Single
            ReDim afResult(SymbolData.NumRec - 1)
            Dim dtDate() As DateTime = SymbolData.ArrDate

            For j As Integer = 0 To SymbolData.NumRec - 1
                If (dtDate(j).TimeOfDay < tPeriodTime) Then
                    afResult(j) = -1
                End If
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' An exception that the three-argument overload's own filter accepts is logged there and comes
    ''' back as Nothing; only exceptions that filter rejects reach this handler.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AfterSessionOpen", "", "Time", "0, 30")> _
    Public Function AfterSessionOpen(ByVal nHourAfter As Integer, ByVal nMinutesAfter As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            ' The two-argument form uses the enuInvalid session, which keeps the symbol's own trade
            ' period.
            Return AfterSessionOpen(nHourAfter, nMinutesAfter, enuTradingSessionEx.enuInvalid)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function


    <COTLanguageFunctions()> _
    <CProperty("BeforeSessionClose", "", "Time", "0, 30")> _
    Public Function BeforeSessionClose(ByVal nHourPrior As Integer, ByVal nMinutePrior As Integer) As Single()
        Dim strStack As String = String.Empty
        Try
            ' The two-argument form uses the enuInvalid session, which keeps the symbol's own trade
            ' period.
            Return BeforeSessionClose(nHourPrior, nMinutePrior, enuTradingSessionEx.enuInvalid)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Marks bars from the session's trade date plus the offset through that bar's session close,
    ''' both ends inclusive, using the trade period chosen for nSession. Example: if MakeTradeDate
    ''' gives 09:30 and MakeCloseDate gives 16:00 for a bar, offset 0, 30 marks bars from 10:00 to
    ''' 16:00.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("AfterSessionOpen", "", "Time", "0, 30")> _
    Public Function AfterSessionOpen(ByVal nHourAfter As Integer, ByVal nMinutesAfter As Integer, ByVal nSession As enuTradingSessionEx) As Single()
        Dim strStack As String = String.Empty
        Try
            ' CType requires SymbolData to be a COTDPBase; any other type raises
            ' InvalidCastException before a result is built.
            Dim oDP As COTDPBase = CType(SymbolData, COTDPBase)
            ' The trade period is resolved once per call and reused for every bar, while each
            ' bar's open and close come from its own date.
            Dim tp As INSTradePeriodPC = GetTradePeriodForSession(oDP, nSession)
            Dim tPeriodTime As System.TimeSpan = New System.TimeSpan(nHourAfter, nMinutesAfter, 0)
            Dim afResult() As Single
            ReDim afResult(oDP.NumRec - 1)
            Dim dObsTime, dSessionClose As DateTime

            Dim dtDate() As DateTime = oDP.ArrDate
            For j As Integer = 0 To oDP.NumRec - 1
                dObsTime = tp.MakeTradeDate(dtDate(j)).Add(tPeriodTime)

                dSessionClose = tp.MakeCloseDate(dtDate(j))

                ' Bars before the shifted open or after the close stay 0. If the offset pushes the
                ' open past the close, no bar of that session is marked.
                If (dtDate(j) >= dObsTime AndAlso dtDate(j) <= dSessionClose) Then
                    afResult(j) = -1
                End If
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function


    ''' <summary>
    ''' Mirrors AfterSessionOpen, with the window running from the trade date through the close
    ''' minus the offset, inclusive. For the same 09:30 to 16:00 session, 0, 30 marks 09:30 through
    ''' 15:30.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BeforeSessionClose", "", "Time", "0, 30")> _
    Public Function BeforeSessionClose(ByVal nHourPrior As Integer, ByVal nMinutePrior As Integer, ByVal nSession As enuTradingSessionEx) As Single()
        Dim strStack As String = String.Empty
        Try
            Dim oDP As COTDPBase = CType(SymbolData, COTDPBase)
            Dim tp As INSTradePeriodPC = GetTradePeriodForSession(oDP, nSession)
            Dim tPeriodTime As System.TimeSpan = New System.TimeSpan(nHourPrior, nMinutePrior, 0)
            Dim afResult() As Single
            ReDim afResult(oDP.NumRec - 1)
            Dim dObsTime, dSessionClose As DateTime

            Dim dtDate() As DateTime = oDP.ArrDate
            For j As Integer = 0 To oDP.NumRec - 1
                dObsTime = tp.MakeTradeDate(dtDate(j))

                ' Subtracting from the close, rather than adding to the open, is the only
                ' difference from AfterSessionOpen.
                dSessionClose = tp.MakeCloseDate(dtDate(j)).Subtract(tPeriodTime)

                If (dtDate(j) >= dObsTime AndAlso dtDate(j) <= dSessionClose) Then
                    afResult(j) = -1
                End If
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Any session other than enuAllSessions or enuRegularTradingHours, including enuInvalid, uses the symbol's own daily
    ''' trade period unchanged.
    ''' </summary>
    Private Function GetTradePeriodForSession(ByVal oDP As EldeLin.COTDPBase, ByVal nSession As enuTradingSessionEx) As INSTradePeriodPC
        ' Fetched before the session test because both branches read its Exchange to decide which
        ' period to return.
        Dim tp As INSTradePeriodPC = oDP.TradePeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1)

        ' enuAllSessions switches to the exchange's "_ALL" trade period. For example, exchange "X"
        ' becomes "X_ALL". If the exchange already ends in "_ALL", the symbol's own daily period
        ' is kept.
        If nSession = EldeLin.enuTradingSessionEx.enuAllSessions Then
            ' ToUpper makes the suffix test case-insensitive.
            If tp.Exchange.ToUpper.EndsWith("_ALL") Then
                tp = oDP.TradePeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1)
            Else
                ' GetReference is asked for the daily, interval-1 period of the suffixed exchange
                ' in the symbol's country, with enuTZInvalid as the time zone.
                tp = goTradePeriodMgr.GetReference(String.Empty, oDP.Country, tp.Exchange & "_ALL", EldeLin.enuPeriodicity.enuPeriodDaily, 1, EldeLin.enuNSTimeZone.enuTZInvalid, Nothing)
            End If
        ElseIf nSession = EldeLin.enuTradingSessionEx.enuRegularTradingHours Then
            ' Regular hours reverse the mapping by cutting four characters, so "X_ALL" becomes
            ' "X". The test ignores case but the cut is by length, so "x_all" becomes "x".
            If tp.Exchange.ToUpper.EndsWith("_ALL") Then
                tp = goTradePeriodMgr.GetReference(String.Empty, oDP.Country, tp.Exchange.Substring(0, tp.Exchange.Length - 4), EldeLin.enuPeriodicity.enuPeriodDaily, 1, EldeLin.enuNSTimeZone.enuTZInvalid, Nothing)
            Else
                tp = oDP.TradePeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1)
            End If
        End If

        Return tp
    End Function
#End Region

#Region "Time Functions"

    ''' <summary>
    ''' Returns each bar's calendar year as a Single. Four-digit years convert exactly, since Single
    ''' represents every integer up to 16,777,216.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarYear", "", "Time")> _
    Public Function BarYear() As Single()
        Dim strStack As String = String.Empty
        Try
            Dim dtDate() As DateTime = SymbolData.ArrDate
            Dim afResult() As Single
            ReDim afResult(SymbolData.NumRec - 1)

            For j As Integer = 0 To SymbolData.NumRec - 1
                afResult(j) = CSng(dtDate(j).Year)
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function

    ''' <summary>
    ''' Returns the month number, 1 to 12, for each bar, ignoring its day and time.
    ''' </summary>
    <COTLanguageFunctions()> _
    <CProperty("BarMonth", "", "Time")> _
    Public Function BarMonth() As Single()
        Dim strStack As String = String.Empty
        Try
            Dim dtDate() As DateTime = SymbolData.ArrDate
            Dim afResult() As Single
            ReDim afResult(SymbolData.NumRec - 1)

            For j As Integer = 0 To SymbolData.NumRec - 1
                afResult(j) = CSng(dtDate(j).Month)
            Next j
            Return afResult
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strStack)
        End Try
    End Function
#End Region
#End Region
End Module
