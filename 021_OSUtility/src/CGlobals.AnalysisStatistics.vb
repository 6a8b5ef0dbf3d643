' Holds shared run settings, load/save slots, fixed product strings and timing counters for the
' analysis, signal and pattern passes. The four interface-typed properties at the top store
' nothing on this object: they read and write fields of modUtilityMain, so every CGlobals instance
' sees the same values. The remaining properties wrap m-prefixed backing fields. Each getter runs
' its read inside a Try whose exception filter calls FilterNativeException with the current
' exception pointers and sCookedStack; if the filter accepts, the error is logged and the getter
' returns its type's default value. ResetAnalyzeStats zeroes part of the counters and records when
' it did so.
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.ApplicationServices
Imports EldeLin
Imports EldeLin.modOTError

Partial Public Class CGlobals

    ''' <summary>
    ''' Both accessors go to modUtilityMain, so assigning through any CGlobals instance replaces the
    ''' one object every other instance and caller returns.
    ''' </summary>
    Public Property goOmniDataBatchDownload As IOmniDataBatchDownload
        Get
            ' Starts empty so the logged text has a defined value even when the filter leaves it
            ' unchanged.
            Dim sCookedStack As String = String.Empty
            Try
                ' Assigning to the property name sets the getter's result. If this read throws and
                ' the filter accepts, no value is assigned and the getter returns Nothing.
                goOmniDataBatchDownload = modUtilityMain.goOmniDataBatchDownload
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                ' VB fills Err from the caught exception on entry to the Catch, so Err.Number and
                ' Err.Description describe ex. The log text is the managed stack trace, a blank
                ' line, a header, then whatever text the filter call left in sCookedStack.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As IOmniDataBatchDownload)
            ' The setter has no Try, so a failure here reaches the caller unlogged.
            modUtilityMain.goOmniDataBatchDownload = value
        End Set
    End Property

    ''' <summary>
    ''' Same shared pattern as goOmniDataBatchDownload: the value lives in modUtilityMain and is
    ''' common to all instances.
    ''' </summary>
    Public Property goOptionsTelvoDexager As IOptionsTelvoDexager
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goOptionsTelvoDexager = modUtilityMain.goOptionsTelvoDexager
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As IOptionsTelvoDexager)
            modUtilityMain.goOptionsTelvoDexager = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes modUtilityMain.goCysaTro. A caught failure makes the getter return Nothing.
    ''' </summary>
    Public Property goCysaTro As ICysaTro
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goCysaTro = modUtilityMain.goCysaTro
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As ICysaTro)
            modUtilityMain.goCysaTro = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes modUtilityMain.goLanraFen, shared by all instances like the three
    ''' properties above.
    ''' </summary>
    Public Property goLanraFen As ILanraFen
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goLanraFen = modUtilityMain.goLanraFen
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As ILanraFen)
            modUtilityMain.goLanraFen = value
        End Set
    End Property

    ''' <summary>
    ''' From here on, the simple properties keep their value in a backing field used only through
    ''' this object. Two CGlobals instances can therefore disagree, unlike the modUtilityMain-backed
    ''' properties above.
    ''' </summary>
    Public Property TraceData() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                ' If the filter rejects an exception thrown here, it is not caught and propagates
                ' to the caller. The filter runs before the stack unwinds, so it can see the
                ' native context.
                TraceData = mbTraceData
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbTraceData = vData
        End Set
    End Property

    ''' <summary>
    ''' Plain flag. A caught failure in the getter yields False.
    ''' </summary>
    Public Property BypassDataFilter() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                BypassDataFilter = mbBypassDataFilter
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbBypassDataFilter = vData
        End Set
    End Property

    ''' <summary>
    ''' Plain flag, stored and returned unchanged.
    ''' </summary>
    Public Property DebugStats() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                DebugStats = mbDebugStats
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbDebugStats = vData
        End Set
    End Property

    ''' <summary>
    ''' Plain flag, stored and returned unchanged.
    ''' </summary>
    Public Property QAMode() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                QAMode = mbQAMode
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbQAMode = vData
        End Set
    End Property

    ''' <summary>
    ''' Count that pairs with TotalTimeSignals. ResetAnalyzeStats sets both to zero together, so
    ''' they describe the same period since the last reset.
    ''' </summary>
    Public Property NumRunsSignals() As Integer
        Get
            Dim sCookedStack As String = String.Empty
            Try
                NumRunsSignals = mnNumRunsSignals
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Integer)
            mnNumRunsSignals = vData
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time for the runs counted in NumRunsSignals. Callers add to it through the
    ''' setter, because the getter only reads.
    ''' </summary>
    Public Property TotalTimeSignals() As Double
        Get
            Dim sCookedStack As String = String.Empty
            Try
                TotalTimeSignals = mdTotalTimeSignals
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Double)
            mdTotalTimeSignals = vData
        End Set
    End Property

    ''' <summary>
    ''' Count that pairs with TotalTimePatterns. ResetAnalyzeStats clears both.
    ''' </summary>
    Public Property NumRunsPatterns() As Integer
        Get
            Dim sCookedStack As String = String.Empty
            Try
                NumRunsPatterns = mnNumRunsPatterns
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Integer)
            mnNumRunsPatterns = vData
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time for the runs counted in NumRunsPatterns, cleared together with that count.
    ''' </summary>
    Public Property TotalTimePatterns() As Double
        Get
            Dim sCookedStack As String = String.Empty
            Try
                TotalTimePatterns = mdTotalTimePatterns
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Double)
            mdTotalTimePatterns = vData
        End Set
    End Property

    ''' <summary>
    ''' Unlike the signal, pattern and analysis pairs, this count and TotalTimeUpdateFL are not
    ''' cleared by ResetAnalyzeStats. They keep growing until something sets them directly.
    ''' </summary>
    Public Property NumUpdatesFL() As Integer
        Get
            Dim sCookedStack As String = String.Empty
            Try
                NumUpdatesFL = mnNumUpdatesFL
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Integer)
            mnNumUpdatesFL = vData
        End Set
    End Property

    ''' <summary>
    ''' Total for the NumUpdatesFL updates. It is also outside the set of values ResetAnalyzeStats
    ''' zeroes.
    ''' </summary>
    Public Property TotalTimeUpdateFL() As Double
        Get
            Dim sCookedStack As String = String.Empty
            Try
                TotalTimeUpdateFL = mdTotalTimeUpdateFL
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Double)
            mdTotalTimeUpdateFL = vData
        End Set
    End Property

    ''' <summary>
    ''' Count that pairs with TotalTimeUpdatePS. Like the FL pair, ResetAnalyzeStats leaves it
    ''' untouched.
    ''' </summary>
    Public Property NumUpdatesPS() As Integer
        Get
            Dim sCookedStack As String = String.Empty
            Try
                NumUpdatesPS = mnNumUpdatesPS
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Integer)
            mnNumUpdatesPS = vData
        End Set
    End Property

    ''' <summary>
    ''' Total time for the NumUpdatesPS updates, never zeroed by ResetAnalyzeStats.
    ''' </summary>
    Public Property TotalTimeUpdatePS() As Double
        Get
            Dim sCookedStack As String = String.Empty
            Try
                TotalTimeUpdatePS = mdTotalTimeUpdatePS
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Double)
            mdTotalTimeUpdatePS = vData
        End Set
    End Property

    ''' <summary>
    ''' Count that pairs with TotalTimeAnalysis. Both are cleared by ResetAnalyzeStats.
    ''' </summary>
    Public Property NumAnalysis() As Integer
        Get
            Dim sCookedStack As String = String.Empty
            Try
                NumAnalysis = mnNumAnalysis
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Integer)
            mnNumAnalysis = vData
        End Set
    End Property

    ''' <summary>
    ''' Accumulated time for the NumAnalysis runs, cleared together with that count.
    ''' </summary>
    Public Property TotalTimeAnalysis() As Double
        Get
            Dim sCookedStack As String = String.Empty
            Try
                TotalTimeAnalysis = mdTotalTimeAnalysis
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Double)
            mdTotalTimeAnalysis = vData
        End Set
    End Property

    ''' <summary>
    ''' Holds a time of day, not an elapsed span, because ResetAnalyzeStats stores Now.TimeOfDay
    ''' here. The throttle check compares against it as a clock time.
    ''' </summary>
    Public Property StatisticsResetTime() As TimeSpan
        Get
            Dim sCookedStack As String = String.Empty
            Try
                StatisticsResetTime = mTStatisticsResetTime
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As TimeSpan)
            mTStatisticsResetTime = vData
        End Set
    End Property

    ''' <summary>
    ''' Clears the signal, pattern and analysis counters and totals, then stamps the reset time.
    ''' When nMinutesFrequency is zero or negative the reset always happens. When it is positive,
    ''' only its sign matters: the reset is skipped whenever one minute or less has passed since the
    ''' global object's last reset. A failure is logged only if the filter accepts it.
    ''' </summary>
    Public Sub ResetAnalyzeStats(nMinutesFrequency As Integer)
        Dim sCookedStack As String = String.Empty
        Try
            ' A caller passing 0 forces an immediate reset regardless of when the last one
            ' happened.
            If nMinutesFrequency > 0 Then
                ' The last reset time is read through modUtilityMain.goGlobals, not from this
                ' instance's field, so the two agree only when this object is that global. For
                ' example, with a stored time of 10:00:00, a call at 10:00:50 gives 0.83 minutes
                ' and skips the reset, while a call at 10:01:30 gives 1.5 and resets. Because only
                ' the time of day is compared, a stored 23:59:30 and a call at 00:00:20 give about
                ' -1439 minutes, so a negative difference is moved forward by one day.
                Dim dElapsedMinutes As Double = Now.TimeOfDay.Subtract(modUtilityMain.goGlobals.StatisticsResetTime).TotalMinutes
                If dElapsedMinutes < 0 Then dElapsedMinutes += TimeSpan.FromDays(1).TotalMinutes
                ' The test is <=, so exactly 1.0 minute after the last reset still skips. Exit Sub
                ' leaves before the stamp on the next lines, so skipped calls do not push the
                ' reset time forward.
                If dElapsedMinutes <= 1 Then Exit Sub
            End If
            ' Only the Signals, Patterns and Analysis pairs are zeroed here. NumUpdatesFL,
            ' TotalTimeUpdateFL, NumUpdatesPS and TotalTimeUpdatePS keep their values.
            mdTotalTimeSignals = 0
            mnNumRunsSignals = 0
            mdTotalTimePatterns = 0
            mnNumRunsPatterns = 0
            mdTotalTimeAnalysis = 0
            mnNumAnalysis = 0
            ' Written last, into this instance's field. Storing only the time of day is why the
            ' elapsed check above has to correct for crossing midnight.
            mTStatisticsResetTime = Now.TimeOfDay
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' The getter can return something other than what was last set. The stored flag is ANDed with
    ''' goProfile.IsEODProfile when a profile exists. For example, setting True with a profile whose
    ''' IsEODProfile is False reads back False; setting True with goProfile Nothing reads back True.
    ''' </summary>
    Public Property BatchDownload() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                ' AndAlso skips reading IsEODProfile when the stored flag is False. A False flag
                ' therefore reads back False without touching the profile.
                If goProfile IsNot Nothing Then Return mbBatchDownload AndAlso goProfile.IsEODProfile Else Return mbBatchDownload
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            ' The raw flag is stored unchanged; the profile check happens only when reading.
            mbBatchDownload = vData
        End Set
    End Property

    ''' <summary>
    ''' Plain flag, stored and returned unchanged.
    ''' </summary>
    Public Property DownloadFLSymbolsOnly() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                DownloadFLSymbolsOnly = mbDownloadFLSymbolsOnly
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbDownloadFLSymbolsOnly = vData
        End Set
    End Property

    ''' <summary>
    ''' Separate from DownloadFLSymbolsOnly. Setting one does not change the other.
    ''' </summary>
    Public Property OmniDataBatchDownloadFLSymbolsOnly() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                OmniDataBatchDownloadFLSymbolsOnly = mbOmniDataBatchDownloadFLSymbolsOnly
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbOmniDataBatchDownloadFLSymbolsOnly = vData
        End Set
    End Property

    ''' <summary>
    ''' Plain flag. A caught failure in the getter yields False.
    ''' </summary>
    Public Property GeometryServer() As Boolean
        Get
            Dim sCookedStack As String = String.Empty
            Try
                GeometryServer = mbGeometryServer
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(ByVal vData As Boolean)
            mbGeometryServer = vData
        End Set
    End Property

    ''' <summary>
    ''' This and the next two properties each keep their own INSLoadSave reference. Nothing here
    ''' makes them the same object or requires any of them to be set, so a getter can return
    ''' Nothing.
    ''' </summary>
    Public Property goLoadSave() As INSLoadSave
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goLoadSave = moLoadSave
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As INSLoadSave)
            moLoadSave = value
        End Set
    End Property

    ''' <summary>
    ''' Independent INSLoadSave slot, stored in its own backing field.
    ''' </summary>
    Public Property goLSNSData() As INSLoadSave
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goLSNSData = moLSNSData
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As INSLoadSave)
            moLSNSData = value
        End Set
    End Property

    ''' <summary>
    ''' Independent INSLoadSave slot. Setting it does not affect goLoadSave or goLSNSData.
    ''' </summary>
    Public Property goLSCSVData() As INSLoadSave
        Get
            Dim sCookedStack As String = String.Empty
            Try
                goLSCSVData = moLSCSVData
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
        Set(value As INSLoadSave)
            moLSCSVData = value
        End Set
    End Property

    ''' <summary>
    ''' This property and the ones after it return fixed literals. The surrounding Try follows the
    ''' same error-handling pattern as the other getters. DISPLAY_VER returns an empty string.
    ''' </summary>
    Public ReadOnly Property DISPLAY_VER As String
        Get
            Dim sCookedStack As String = String.Empty
            Try
                Return ""
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed major value "1", returned as a string rather than a number.
    ''' </summary>
    Public ReadOnly Property PRODUCT_MAJOR As String
        Get
            Dim sCookedStack As String = String.Empty
            Try
                Return "1"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns a drive letter with a colon and no trailing separator. Code building a path from it
    ''' must add the backslash itself.
    ''' </summary>
    Public ReadOnly Property PRODUCT_DRIVE As String
        Get
            Dim sCookedStack As String = String.Empty
            Try
                Return "Z:"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Fixed string "1". Compare as text unless converted.
    ''' </summary>
    Public ReadOnly Property PRODUCT_VERSION_RELEASE As String
        Get
            Dim sCookedStack As String = String.Empty
            Try
                Return "1"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string, like DISPLAY_VER. If a Catch here ran, falling out of the getter
    ''' would return Nothing instead.
    ''' </summary>
    Public ReadOnly Property PRODUCT_DISPLAY_VER As String
        Get
            Dim sCookedStack As String = String.Empty
            Try
                Return ""
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sCookedStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCookedStack, False)
            End Try
        End Get
    End Property

End Class
