' Compiles the user's script projects into assemblies on request, then tells dependent parts of
' the program that code has changed. Compile is the public entry point. It can clear the temp
' build folder, prepares the IDE's build tab, then hands off to CompileDLLs. CompileDLLs maps each
' compile type to CompileDLL calls, recursing for the aggregate types and AND-combining every
' result. The names of global scripts changed since the last recorded compile come from
' GetFunctionsChangedSinceLastBuild, which compares file write times with a tick count kept in the
' stats INI. NotifySubscribers runs after the build, and GlobalCompiled and GlobalErrorString read
' the global project's entry in the mcolVBCompilers dictionary.
Imports System.IO

Imports EldeLin
Imports EldeLin.modMain
Imports EldeLin.modIdent
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.modOfficeUserSecurity
Imports EldeLin.modOSUtilities
Imports OSEditor
Imports OSEditor.CEditorMgr
Imports OSEditor.frmCodeEditor
Imports OSUtility
Imports OSUtility.modAppUtils
Imports OSUtility.modDirUtils

Partial Public Class CIDE
    Implements IDisposable

    ''' <summary>
    ''' Returns the AND of every CompileDLL result from this run. If an exception is handled by the
    ''' filtered Catch, no Return runs and the function yields the Boolean default, False. sErrorLog
    ''' and the bCompiled flag are threaded ByRef through every nested CompileDLLs and CompileDLL
    ''' call.
    ''' </summary>
    Public Function Compile(ByVal nCompileType As enuVBACompileProject, _
                            ByVal sProject As String, _
                            ByVal bDebug As Boolean, _
                            ByVal bStrict As Boolean, _
                            ByVal bAllowPartialCompile As Boolean, _
                            ByVal bForce As Boolean, _
                            ByVal dKnownModified As Date, _
                            ByRef sErrorLog As String) As Boolean Implements ICIDE.Compile

        Dim bRet As Boolean
        Dim sStackTrace As String = String.Empty

        Try
            ' swTotal covers the whole call, while sw is restarted before each phase so that each
            ' trace line reports only that phase's time.
            Dim swTotal As Stopwatch = Stopwatch.StartNew()
            Dim sw As Stopwatch = Stopwatch.StartNew()

            Dim bNotifiedChanged As Boolean
            Dim bCompiled As Boolean

            ' Cleared once here so that text from an earlier build never reaches the caller; every
            ' CompileDLL in this run then receives the same ByRef string.
            sErrorLog = ""

            ' Paired with goMouse.Done in the Finally block, so the busy cursor is restored on
            ' success, on a handled exception and on one that propagates.
            goMouse.Busy()

            ' Only a forced compile of everything wipes the temp VBA folder; single-project builds
            ' and unforced full builds leave its contents in place. The compiler dictionary is
            ' passed along with the folder.
            If nCompileType = enuVBACompileProject.enuCompileAll AndAlso bForce Then
                If Directory.Exists(UserAppPath & "\VBA\Temp") Then
                    DeleteAllVBAFiles(UserAppPath & "\VBA\Temp", "*", True, mcolVBCompilers)
                End If
            End If

            ' Every compile type switches the IDE to the build tab, including strategy compiles,
            ' which keep their old messages.
            mfrmIDE.SwitchToTab(frmIDE.enuSwitchToTab.enuBuild)

            ' Strategy compiles leave the existing build, runtime and debug messages visible;
            ' every other type clears all three panes before compiling.
            If nCompileType <> enuVBACompileProject.enuCompileStrategies Then
                mfrmIDE.ShowBuildMessage("", False)
                mfrmIDE.ShowRuntimeMessage("", False)
                mfrmIDE.ShowDebugMessage("", False)
            End If

            ' The VBA root must exist before anything is compiled, and the missing path fills the
            ' %1 placeholder of the localized message. Whether this exception is logged below or
            ' reaches the caller depends on what FilterNativeException returns.
            If Not Directory.Exists(UserAppPath & VBA_DIRECTORY) Then Throw New DirectoryNotFoundException( _
                   TL("Directory '%1' does not exist!", _
                      UserAppPath & VBA_DIRECTORY))
            TraceVerbose("CIDE.Compile: Initial Prep for " & nCompileType.ToString() _
                         & " took: " & sw.ElapsedMilliseconds & " ms")
            sw.Restart()

            ' The global project's changed-script list is always computed here, whatever
            ' nCompileType is, and passed down unchanged. The enuCompileAll branch recomputes it
            ' itself when bForce is False.
            bRet = CompileDLLs(nCompileType, sProject, bDebug, bStrict, bAllowPartialCompile, _
                               dKnownModified, GetFunctionsChangedSinceLastBuild(enuVBACompileProject.enuCompileGlobal, msGLOBAL), bForce, bCompiled, sErrorLog)
            ' This timing line goes through Trace.WriteLine, while the other timings in the file
            ' use TraceVerbose.
            Trace.WriteLine("CIDE.Compile: CompileDLLs for " & nCompileType.ToString() _
                         & " took: " & sw.ElapsedMilliseconds & " ms")

            ' Runs whatever bRet is, so subscribers are notified even after a failed build.
            bNotifiedChanged = NotifySubscribers(nCompileType)

            ' ProcessMajor is reset only when delegates or subscribers were touched or when at
            ' least one CompileDLL actually compiled. A run where nothing needed building leaves
            ' it as it was.
            If bNotifiedChanged OrElse bCompiled Then
                goProcess.ProcessMajor = String.Empty
            End If
            TraceVerbose("CIDE.Compile: Total build time for " & nCompileType.ToString _
                         & " took: " & swTotal.ElapsedMilliseconds & " ms")
            Return bRet
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, CStr(Err.Description), ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        Finally
            goMouse.Done()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only if UpdateDelegates or NotifyAllChanges ran. When
    ''' mbUpdateDelegatesAndNotifyChanges is False, nothing happens and the result is False.
    ''' </summary>
    Public Function NotifySubscribers(ByVal nCompileType As enuVBACompileProject) As Boolean
        Dim bNotifiedChanged As Boolean
        Dim sStackTrace As String = String.Empty

        Try
            Dim sw As Stopwatch = Stopwatch.StartNew()

            If mbUpdateDelegatesAndNotifyChanges Then
                Select Case nCompileType
                    ' These empty Case arms, and the one below, are how the listed single-project
                    ' types skip UpdateDelegates.
                    Case enuVBACompileProject.enuCompileColorCharts, enuVBACompileProject.enuCompileSetups, enuVBACompileProject.enuCompileDynamicTrends
                    Case enuVBACompileProject.enuCompileLists, enuVBACompileProject.enuCompileDSSMarketFilters
                    Case Else
                        ' Example: enuCompileTradePlans passes this test and reaches
                        ' UpdateDelegates, while enuCompileLists stops at the empty Case above.
                        ' The aggregate enuCompileAllLists is in neither list, so it does reach
                        ' UpdateDelegates.
                        If nCompileType <> enuVBACompileProject.enuCompileDSSSignalRanks AndAlso nCompileType <> enuVBACompileProject.enuCompileOptionTargets AndAlso _
                            nCompileType <> enuVBACompileProject.enuCompileAlerts AndAlso nCompileType <> enuVBACompileProject.enuCompileQuickIndicators AndAlso _
                            nCompileType <> enuVBACompileProject.enuCompileTradeScopes AndAlso nCompileType <> enuVBACompileProject.enuCompileITS AndAlso _
                            nCompileType <> enuVBACompileProject.enuCompileWizard AndAlso nCompileType <> enuVBACompileProject.enuCompileThrottle Then
                            sw.Restart()
                            UpdateDelegates(nCompileType)
                            bNotifiedChanged = True
                            ' Logs the numeric enum value, unlike the other timing lines, which
                            ' log the enum name.
                            TraceVerbose("CIDE.Compile: UpdateDelegates for " & CInt(nCompileType) _
                                         & " took: " & sw.ElapsedMilliseconds & " ms")
                        End If
                End Select
                ' Checked independently of the Select above. enuCompileQuickIndicators is excluded
                ' from UpdateDelegates but still gets NotifyAllChanges here, so this branch alone
                ' makes it return True.
                If nCompileType = enuVBACompileProject.enuCompileAll OrElse nCompileType = enuVBACompileProject.enuCompileAllUserDefined OrElse nCompileType = enuVBACompileProject.enuCompileAllUserDefinedGlobal OrElse _
                   nCompileType = enuVBACompileProject.enuCompileGlobal OrElse nCompileType = enuVBACompileProject.enuCompileQuickIndicators OrElse nCompileType = enuVBACompileProject.enuCompileUserDefined Then
                    sw.Restart()
                    NotifyAllChanges()
                    bNotifiedChanged = True
                    TraceVerbose("CIDE.Compile: NotifyAllChanges for " & nCompileType.ToString() & " took: " & sw.ElapsedMilliseconds & " ms")
                End If
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, CStr(Err.Description), ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
        ' False when the flag is off, when the type matched neither branch, or when a handled
        ' exception occurred before either branch set it.
        Return bNotifiedChanged
    End Function

    ''' <summary>
    ''' True only when a compiler entry exists for the global project and that entry reports itself
    ''' compiled. A missing entry, as before any global build, gives False.
    ''' </summary>
    Public Function GlobalCompiled() As Boolean
        Dim sStackTrace As String = String.Empty

        Try
            ' GlobalErrorString builds the same key in the same way; if the naming changes in one
            ' place and not the other, the two lookups stop agreeing.
            Dim strSafeProjectName As String = ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_" & msGLOBAL)
            If mcolVBCompilers.ContainsKey(strSafeProjectName) Then
                Return mcolVBCompilers.Item(strSafeProjectName).Compiled
            Else
                Return False
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, CStr(Err.Description), ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the global project compiler's error text, or an empty string when no compiler has
    ''' been registered under the global key.
    ''' </summary>
    Public Function GlobalErrorString() As String
        Dim sStackTrace As String = String.Empty

        Try
            Dim strSafeProjectName As String = ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_" & msGLOBAL)
            If mcolVBCompilers.ContainsKey(strSafeProjectName) Then
                Return mcolVBCompilers.Item(strSafeProjectName).CompileErrorString()
            Else
                Return ""
            End If
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            LogError(ex, Err.Number, CStr(Err.Description), ex.StackTrace & vbCrLf & vbCrLf & _
                     "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Function

    ''' <summary>
    ''' Exposes mbEnableCancelation. The getter wraps a plain field read in the shared error filter,
    ''' and the setter stores the value without any check.
    ''' </summary>
    Public Property EnableCancelation() As Boolean
        Get
            Dim sStackTrace As String = String.Empty

            Try
                Return mbEnableCancelation
            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
                LogError(ex, Err.Number, CStr(Err.Description), ex.StackTrace & vbCrLf & vbCrLf & _
                         "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
            End Try
        End Get

        Set(ByVal Value As Boolean)

            mbEnableCancelation = Value

        End Set
    End Property

    ''' <summary>
    ''' Works as a dispatch table. Each single-project type makes one CompileDLL call with an
    ''' internal name, a display name, the script files from GetScriptFilesForProject and per-type
    ''' flags. Each aggregate type loops over project folders or recurses into this method for other
    ''' types. enuCompileInvalid and any type not listed return False at once, without compiling
    ''' anything.
    ''' </summary>
    Private Function CompileDLLs(ByVal nCompileType As enuVBACompileProject, _
                                 ByVal sProject As String, _
                                 ByVal bDebug As Boolean, _
                                 ByVal bStrict As Boolean, _
                                 ByVal bAllowPartialCompile As Boolean, _
                                 ByVal dKnownModified As Date, _
                                 ByVal globalFunctionsChanged As List(Of String), _
                                 ByVal bForce As Boolean, _
                                 ByRef bCompiled As Boolean, _
                                 ByRef sErrorLog As String) As Boolean

        ' Starts True so that an aggregate with no folders to process reports success. For
        ' example, enuCompileAllITS with no \VBA\ITS folder returns True.
        Dim bRet As Boolean = True
        ' This ByRef flag is only ever set True, here and in CompileDLL; the caller starts it
        ' False, so the nested CompileDLLs calls of the aggregate cases below keep earlier compiles.

        Select Case nCompileType

            Case enuVBACompileProject.enuCompileGlobal

                ' Uses msGLOBAL as both the internal name and the display name. It is the only
                ' call that passes True as the tenth argument.
                bRet = CompileDLL(msGLOBAL, msGLOBAL, GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, _
                                    bStrict, bAllowPartialCompile, True, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileOuterloop

                ' Uses a fixed project name instead of sProject for both names, although sProject
                ' still selects the script files.
                bRet = CompileDLL("OmniPilot", "OmniPilot", GetScriptFilesForProject(nCompileType, sProject), nCompileType, False, False, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileUserDefined

                ' Global, outer-loop and user-defined projects pass False as the sixth argument;
                ' every other single type passes True for both the fifth and sixth arguments.
                bRet = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, False, bDebug, _
                                    bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileStrategies

                ' Most types follow this naming pattern: the internal name is the prefix joined
                ' directly to sProject, and the display name adds " - ". For sProject "Trend",
                ' that gives "StrategiesTrend" and "Strategies - Trend".
                bRet = CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                    bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileLists

                ' Lists use sProject itself as the internal name; only the display name is passed
                ' through RestoreFromUniqueVBAIdentifier.
                bRet = CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                    bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileColorCharts

                bRet = CompileDLL("ColorCharts" & sProject, "ColorCharts - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileTradePlans

                bRet = CompileDLL("TradePlans" & sProject, "TradePlans - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                    bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileSetups

                bRet = CompileDLL("Setups" & sProject, "Setups - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileDynamicTrends

                bRet = CompileDLL("DynamicTrends" & sProject, "DynamicTrends - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileDSSSignalRanks

                ' The internal name keeps the DSS prefix but the display name drops it, giving
                ' "DSSSignalRanksX" and "SignalRanks - X" for sProject "X". The market filter case
                ' below does the same.
                bRet = CompileDLL("DSSSignalRanks" & sProject, "SignalRanks - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileDSSMarketFilters

                bRet = CompileDLL("DSSMarketFilters" & sProject, "MarketFilters - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileOptionTargets

                ' Like user-defined projects, this uses sProject unchanged for both names, but it
                ' passes True for both flags.
                bRet = CompileDLL(sProject, sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                    bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileTradeScopes

                bRet = CompileDLL("TradeScopes" & sProject, "TradeScopes - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileAlerts

                bRet = CompileDLL("Alerts" & sProject, "Alerts - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileQuickIndicators

                bRet = CompileDLL("QuickIndicators" & sProject, "QuickIndicators - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileInternalIndicators

                bRet = CompileDLL("InternalIndicators" & sProject, "InternalIndicators - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileITS

                bRet = CompileDLL("ITS" & sProject, "ITS - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileWizard

                bRet = CompileDLL("StrategyWizard" & sProject, "StrategyWizard - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileThrottle

                bRet = CompileDLL("Throttle" & sProject, "Throttle - " & sProject, GetScriptFilesForProject(nCompileType, sProject), nCompileType, True, True, bDebug, _
                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileAllUserDefined

                ' Every subdirectory of the VBA root that IsReservedDirectory does not exclude is
                ' compiled as a user-defined project named after its folder. The ByVal sProject is
                ' reused as the loop variable.
                For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & VBA_DIRECTORY)
                    If Not IsReservedDirectory(strProject) Then
                        ' Keeps the full folder name. The other loops use
                        ' GetFileNameWithoutExtension, which turns a folder "a.b" into "a".
                        sProject = Path.GetFileName(strProject)
                        ' VB's And evaluates both operands, so every project is still compiled
                        ' after an earlier one fails. AndAlso here would skip the remaining
                        ' projects.
                        bRet = bRet And CompileDLL(sProject, sProject, GetScriptFilesForProject(enuVBACompileProject.enuCompileUserDefined, sProject), enuVBACompileProject.enuCompileUserDefined, True, False, bDebug, _
                                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    End If
                Next

                ' Quick and internal indicators are built after the user projects with an empty
                ' sProject, partial compile off and DateTime.MinValue. The loop above passes the
                ' caller's values for those arguments instead.
                bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileQuickIndicators, String.Empty, bDebug, bStrict, False, System.DateTime.MinValue, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileInternalIndicators, String.Empty, bDebug, bStrict, False, System.DateTime.MinValue, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileAllStrategies

                ' If the folder is missing, nothing is compiled and bRet keeps its current value.
                If System.IO.Directory.Exists(UserAppPath & "\VBA\Strategies") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\Strategies")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        ' This loop, and the lists loop below, repeat the CompileDLL arguments of
                        ' the single-project case inline. A naming change there must be copied
                        ' here.
                        bRet = bRet And CompileDLL("Strategies" & sProject, "Strategies - " & sProject, GetScriptFilesForProject(enuVBACompileProject.enuCompileStrategies, sProject), enuVBACompileProject.enuCompileStrategies, True, True, bDebug, _
                                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAllLists

                If System.IO.Directory.Exists(UserAppPath & "\VBA\Lists") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\Lists")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        bRet = bRet And CompileDLL(sProject, RestoreFromUniqueVBAIdentifier(sProject), GetScriptFilesForProject(enuVBACompileProject.enuCompileLists, sProject), enuVBACompileProject.enuCompileLists, True, True, bDebug, _
                                                   bStrict, bAllowPartialCompile, False, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAllColorCharts

                If System.IO.Directory.Exists(UserAppPath & "\VBA\ColorCharts") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\ColorCharts")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        ' Color charts, trade plans, setups and ITS recurse into the
                        ' single-project case, so their naming rules stay in one place.
                        bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileColorCharts, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAllTradePlans

                If System.IO.Directory.Exists(UserAppPath & "\VBA\TradePlans") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\TradePlans")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileTradePlans, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAllSetups

                If System.IO.Directory.Exists(UserAppPath & "\VBA\Setups") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\Setups")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileSetups, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAllITS

                If System.IO.Directory.Exists(UserAppPath & "\VBA\ITS") Then
                    For Each strProject As String In System.IO.Directory.GetDirectories(UserAppPath & "\VBA\ITS")
                        sProject = Path.GetFileNameWithoutExtension(strProject)
                        bRet = bRet And CompileDLLs(enuVBACompileProject.enuCompileITS, sProject, bDebug, bStrict, bAllowPartialCompile, dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)
                    Next
                End If

            Case enuVBACompileProject.enuCompileAll

                ' A forced build keeps the list passed in, which Compile computed at the start. An
                ' unforced build recomputes it here before any project is compiled.
                If Not bForce Then
                    globalFunctionsChanged = GetFunctionsChangedSinceLastBuild(enuVBACompileProject.enuCompileGlobal, msGLOBAL)
                End If
                ' The order is global, user-defined with indicators, strategies, color charts,
                ' trade plans, setups, lists, then ITS. Because And evaluates every operand left
                ' to right, all eight groups build even when one fails, and the parentheses do not
                ' change the result. Dynamic trends, signal ranks, market filters, option targets,
                ' trade scopes, alerts, wizard, throttle and outer-loop projects are not part of
                ' this branch.
                bRet = (CompileDLLs(enuVBACompileProject.enuCompileGlobal, "", bDebug, bStrict, bAllowPartialCompile, _
                                     dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllUserDefined, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)) And _
                       (CompileDLLs(enuVBACompileProject.enuCompileAllStrategies, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllColorCharts, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllTradePlans, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllSetups, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllLists, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) And _
                        CompileDLLs(enuVBACompileProject.enuCompileAllITS, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog))

            Case enuVBACompileProject.enuCompileAllUserDefinedGlobal

                ' Builds the global project first, then every user-defined folder with quick and
                ' internal indicators. Both run even if the global build fails.
                bRet = CompileDLLs(enuVBACompileProject.enuCompileGlobal, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog) _
                       And CompileDLLs(enuVBACompileProject.enuCompileAllUserDefined, "", bDebug, bStrict, bAllowPartialCompile, _
                                    dKnownModified, globalFunctionsChanged, bForce, bCompiled, sErrorLog)

            Case enuVBACompileProject.enuCompileInvalid

                ' Returns immediately, so bCompiled and sErrorLog are left as they were.
                Return False
            Case Else
                Return False
        End Select

        Return bRet

    End Function

    ''' <summary>
    ''' Returns the file name without extension of every script file newer than the stored compile
    ''' stamp. A file named Alpha with any extension yields "Alpha".
    ''' </summary>
    Private Function GetFunctionsChangedSinceLastBuild(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String) As List(Of String)
        'the purpose of this function is to find out which functions in a project have changed since 
        'The last build, and return a list of those function names so the code that compiles to determing
        'if that project is compiled must be force compiled
        Dim functionsChanged As New List(Of String)
        'get the last compiled date of the project from the ini
        Dim aFiles() As String = GetScriptFilesForProject(nCompileType, sProject)
        ' The stamp is read as a tick count from the "Compiled" key of the project's section in
        ' msStatsFile. A missing key gives "0", and a non-numeric value makes Long.Parse throw,
        ' which this method does not catch.
        Dim lastcompiled As Long = Long.Parse(CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProject), "Compiled", "0"))

        For Each strFileName As String In aFiles
            'get the last modified date of each filename for the select project in the enum compiletype
            'if the last modified date is later than the last compile date, then that function has changed.
            If Not lastcompiled = 0 Then
                ' A stamp of zero skips this test, so every file is listed. Otherwise the
                ' comparison uses ticks, and a file whose write time equals the stamp counts as
                ' unchanged: write ticks of 100 against a stamp of 100 are skipped, while 101 is
                ' listed.
                If File.GetLastWriteTime(strFileName).Ticks <= lastcompiled Then
                    Continue For
                End If
            End If

            ' Duplicate names are not filtered, so two files that differ only in extension both
            ' add the same name.
            functionsChanged.Add(Path.GetFileNameWithoutExtension(strFileName))

        Next

        'we have an array of all the function names that changed for a project
        'Return the that array
        Return functionsChanged

    End Function

End Class
