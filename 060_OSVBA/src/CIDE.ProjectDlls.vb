Option Explicit On
Option Strict On
Imports EldeLin
Imports EldeLin.modMain
Imports System.IO
Imports OSLanguage.modLanguage
Imports OSUtility

Imports OSUtility.modAppUtils
Imports System.Reflection
Imports Microsoft.Win32.SafeHandles.SafeFileHandle
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports OSParser
Imports OSVBA.modParser
Imports EldeLin.modOTError
Imports AlbeRo
Imports System.Collections.Concurrent

Partial Public Class CIDE
	Implements EldeLin.ICIDE

#Region "Constants & Enums"

#End Region

#Region "Members"

#End Region

#Region "Compile DLLS helper functions itself"
	Private Function CompileDLL(sProjectName As String, sProjectDisplayName As String, asPaths() As String, nCompileType As enuVBACompileProject, _
                                bLinkToGlobal As Boolean, bLinkToCustomProjects As Boolean,
                                bDebug As Boolean, bStrict As Boolean, bAllowPartialCompile As Boolean,
                                bDislayNoFilesMessage As Boolean, dKnownModified As DateTime,
                                globalFunctionsChanged As List(Of String), bForce As Boolean, ByRef bReCompiled As Boolean,
                                ByRef sErrorLog As String) As Boolean

        'Tries to build a DLL for sProjectName with nCompileType and the array of paths asPaths.
        'asPaths can contain paths to files and paths to directories from which all .ot files are used.
		'bForce: New date 'now' is used - forces a rebuild
		'bLinkToGlobal: build project with reference to Global project 
        'dKnownModified: modified date from a compile list - the DLL won't be compiled if it's already done

            Dim lModified As Long
            Dim sOldVersion As String
            Dim sNewVersion As String

        Dim sParsedReferences() As String
        Dim nUpdatedHash As Integer
        Dim nUpdatedLines As Integer
        Dim bParseError As Boolean

            ' These per-call lists are comma-separated. The appends below extend them for this
            ' compile only.
            Dim sSystemReferences As String = "Microsoft.VisualBasic.dll,System.dll,System.Data.dll,System.Drawing.dll,System.Windows.Forms.dll,System.Xml.dll,EldeLin.dll,OSLanguage.dll"
            Dim sLocalReferences As String = String.Empty 'References to .dll files in the Temp-directory - These are added when compiling to make sure External libraries are always saved in the Temp-directory and thus supporting offline Renvelor.
            Dim sImportsNamespaces As String = "Microsoft.VisualBasic,System,System.Collections,System.Data,System.Diagnostics,System.Drawing,System.Windows.Forms,System.Drawing.Color,EldeLin,OSLanguage,OSLanguage.Signal"

        Dim asReferencePaths() As String

        Dim sCompiledFile As String
        Dim sCurrentNameSpaceName As String
        Dim sCompiledNameSpace As String
        Dim sCompileErrors As String
        Dim oCompiler As CVBCompiler
        Dim oGlobalCompiler As CVBCompiler


            Dim swOverall As Stopwatch
            swOverall = Stopwatch.StartNew()

            ' A cancel stops the build before any work and returns False, leaving bReCompiled
            ' untouched.
            If mbEnableCancelation Then
                goProcess.DoEvents(False)
                If goProcess.ProcessIsCanceled Then
                    CompileDLL = False
                    Exit Function
                End If
            End If

            'globalFunctionsChanged lists the names of all global functions that has changed OR Nothing if global.dll is outdated but we don't now which functions. 
            'If global.dll with the old functions still is compiled then link directly to it otherwise check 

			Dim swSetup As Stopwatch
			swSetup = Stopwatch.StartNew()

            'Fix for CVBCompiler.NameSpaceName must include the AppName and prefix
            sCompiledFile = VBATempFileName(UserAppPath & "\VBA\Temp", PREFIX & AppName() & "_" & sProjectName, ".dll", sCurrentNameSpaceName)
            If mcolVBCompilers.ContainsKey(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sCurrentNameSpaceName)) Then
                oCompiler = mcolVBCompilers(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sCurrentNameSpaceName))
            Else
                oCompiler = New CVBCompiler(AppName() & "_" & sCurrentNameSpaceName, nCompileType)
            End If
            ' Indexer assignment adds or replaces, so re-registering a compiler found above does
            ' not throw.
            mcolVBCompilers(oCompiler.NameSpaceName) = oCompiler

            ' The compiler is already registered above. An empty project still reports success,
            ' with bReCompiled left False.
            If asPaths.Length <= 0 Then
                If bDislayNoFilesMessage Then
                    'This is handled by All scripts and individual strategies, ITS, ezSetup, ChartTemplate
                    mfrmIDE.ShowBuildMessage(TL("Build (%1): No script files to compile", sProjectDisplayName) & vbNewLine, True)
                End If
                CompileDLL = True
                Exit Function
            End If

			traceverbose("CIDE.CompileDLL: Setting up a compiler for " & nCompileType & " took: " & swSetup.ElapsedMilliseconds & " ms")

			' The Temp folder must exist before the compile writes its output there.
			If Directory.Exists(UserAppPath & "\VBA\Temp") = False Then
				Directory.CreateDirectory(UserAppPath & "\VBA\Temp")
			End If

			'Successive checks for dlls...
			'1. Simple check for modified, timestamp and hash
			'2. If referenced module is compiled and the new referenced module is checked for last date
			'   This one does use OT specific version numbers removing the need for version numbers in the module names when references cascade
			'   Version checking was skipped because of when the Language version of Global changed it spawed version number changes on
			'   Setups, Alerts, TradeScopes etc when a simple language change does not warrant this.

            Dim swCheck As Stopwatch
            swCheck = Stopwatch.StartNew()

            ' The And here does not short-circuit, so IsOutdatedDLL always runs, even when bForce
            ' is True. Its ByRef outputs (lModified, nUpdatedHash, sNewVersion) are needed by
            ' SetCompiledStats after a successful compile. If the project is up to date but the
            ' last good DLL fails to load, execution falls through to a full rebuild.
            If Not IsOutdatedDLL(nCompileType, sProjectName, bLinkToGlobal, True, asPaths, dKnownModified.Ticks, globalFunctionsChanged, sOldVersion, lModified, nUpdatedHash, sNewVersion) And bForce = False Then
                'Load the last dll
                If True = LoadLastGoodProjectDll(sProjectName, nCompileType, oCompiler) Then
                    'Return True => the dll was loaded successfully and no more work is needed for this DLL
                    CompileDLL = True
                    Exit Function
                End If
            Else
                Log("Compiling " & sProjectName & ": " & If(bForce, "Forced, ", "Outdated dll"))
            End If

            'All checks pass - do the full compiler...
            'Speed check
            swCheck.Restart()
            ' True means a compile was attempted, even if it then fails.
            bReCompiled = True

			goProcess.ProcessMajor = TL("Parsing: %1", sProjectDisplayName)
			ParseDLL(bLinkToCustomProjects, asPaths, sParsedReferences, nUpdatedLines, sErrorLog, bParseError)
			traceverbose("CIDE.CompileDLL: ParseDLL for " & nCompileType & " took: " & swCheck.ElapsedMilliseconds & " ms")

			'BAS-742 only error out if there are no successfull lines of code 
            If bParseError = False Or (bAllowPartialCompile = True AndAlso nUpdatedLines > 0) Then
				'Speed check
				swCheck.Restart()
                
                goProcess.ProcessMajor = TL("Compiling: %1", sProjectDisplayName)

                ' References are resolved from the application Dlls folder and the user Temp
                ' folder.
                asReferencePaths = {AppPath & "\Dlls", UserAppPath & "\VBA\Temp"}
                '..and to the global dll.. 

                If bLinkToGlobal Then
                    ' The Global project's compiler must already be registered. The indexer throws
                    ' KeyNotFoundException if it is absent.
                    oGlobalCompiler = mcolVBCompilers(ScriptNameFix(AppName() & "_" & PREFIX & AppName() & "_" & msGLOBAL))

                    ' Only link when Global's DLL is in the same folder as this output. Stored
                    ' references are bare file names, and LoadLastGoodProjectDll resolves them
                    ' against VBA\Temp.
                    If oGlobalCompiler.Compiled AndAlso String.Compare(Path.GetDirectoryName(sCompiledFile), Path.GetDirectoryName(oGlobalCompiler.DLLPath), True) = 0 Then
                        sSystemReferences &= "," & Path.GetFileName(oGlobalCompiler.DLLPath)
                        sLocalReferences &= Path.GetFileName(oGlobalCompiler.DLLPath) & ","
                        sImportsNamespaces &= "," & oGlobalCompiler.NameSpaceName
                    End If
                End If

                'and to the SDKWrapper if it's just been compiled
				If SDKCompiled Then
                    ' This grows the array by one slot; two paths become three, and the new path
                    ' goes in index 2.
                    ReDim Preserve asReferencePaths(asReferencePaths.Length)
                    asReferencePaths(asReferencePaths.Length - 1) = Path.GetDirectoryName(modSDKWrapper.OutPutDllPath)
                    If String.Compare(Path.GetDirectoryName(sCompiledFile), Path.GetDirectoryName(modSDKWrapper.OutPutDllPath), True) = 0 Then
                        sSystemReferences &= "," & Path.GetFileName(modSDKWrapper.OutPutDllPath)
                        sLocalReferences &= Path.GetFileName(modSDKWrapper.OutPutDllPath) & ","
                        sImportsNamespaces &= ",SDKWrapper"
                    End If
                End If

                'and to the custom projects that have been previously compiled
                If bLinkToCustomProjects Then
                    ' Custom projects are taken in the list's sorted key order, and only those
                    ' already compiled.
                    For Each oCustom As CVBCompiler In mcolVBCompilers.Values
                        If oCustom.Compiled AndAlso oCustom.CompileType = enuVBACompileProject.enuCompileUserDefined Then
                            If String.Compare(Path.GetDirectoryName(sCompiledFile), Path.GetDirectoryName(oCustom.DLLPath), True) = 0 Then
                                sSystemReferences &= "," & Path.GetFileName(oCustom.DLLPath)
                                sLocalReferences &= Path.GetFileName(oCustom.DLLPath) & ","
                                sImportsNamespaces &= "," & oCustom.NameSpaceName
                            End If
                        End If
                    Next
                End If

                'Add to the top of the Parsed file the references as comments to get the compiler to add the necessary references
                'Remove last , in sLocalReferences if needed
                If sLocalReferences <> String.Empty Then sLocalReferences = sLocalReferences.Substring(0, sLocalReferences.Length - 1) 'Remove last comma

                '(#1645) We had 18 minute launch time because of (always) compiling 
                'scripts for DSSSignalRanks. In addition to that fix, let's also 
                'add logging so that we see why we are compiling so often in the 
                'future.
                If oCompiler.Compile(True, sParsedReferences, bDebug, bStrict, _
                                        sSystemReferences, sImportsNamespaces, asReferencePaths, _
                                        sCompiledFile, sCompiledNameSpace,
                                        sCompileErrors, moHashNameLineTable) Then
                    ' lModified and the hash were measured before parsing. A script saved during
                    ' the compile therefore shows a newer date at the next check and triggers a
                    ' rebuild.
                    SetCompiledStats(sProjectName, sCompiledFile, sLocalReferences, Now(), dKnownModified.Ticks, lModified, nUpdatedHash, sNewVersion)
                    TraceVerbose(TL("Build (%1): succeeded, took %2 ms", sProjectDisplayName, swOverall.ElapsedMilliseconds))
                    mfrmIDE.ShowBuildMessage(TL("Build (%1): succeeded.", sProjectDisplayName) & vbNewLine, True)
                    If Not mcolCompiledDlls.Contains(sCompiledFile) Then
                        mcolCompiledDlls.Add(sCompiledFile)
                    End If
					sErrorLog = sErrorLog & sCompileErrors
					goProcess.ProcessMajor = ""
					traceverbose("CIDE.CompileDLL: Actual compile, link etc for " & nCompileType & " took: " & swCheck.ElapsedMilliseconds & " ms")
					CompileDLL = True
                    Exit Function
                Else
                    'Default an error message.
                    sCompileErrors = "***** " & If(nCompileType = enuVBACompileProject.enuCompileUserDefined Or nCompileType = enuVBACompileProject.enuCompileLists, "OmniScan ", String.Empty) & sProjectDisplayName & " *****:" & vbNewLine & sCompileErrors
                    mfrmIDE.ShowBuildMessage(sCompileErrors, True)

                    '(#1645) If we can't load the last good DLL then don't let IsOutdatedDLL 
                    'check next time and over and over (__ minutes launch time) waste 
                    'time compiling this when we can't load the last good, compiled DLL.
                    If LoadLastGoodProjectDll(sProjectName, nCompileType, oCompiler) = False Then
                        ResetCompiledStats(sProjectName)
                    End If
                    sErrorLog = sErrorLog & sCompileErrors

                End If
            Else
                'The compile failed. It pprobably raised other errors too but the load error is the important one.
                mfrmIDE.ShowBuildMessage(sCompileErrors, True)

                ' A parse failure takes the same fallback as a compile failure.
                If LoadLastGoodProjectDll(sProjectName, nCompileType, oCompiler) = False Then
                    ResetCompiledStats(sProjectName)
                End If
                sErrorLog = sErrorLog & sCompileErrors
            End If

			' Reached only on failure paths; it clears the progress caption.
			goProcess.ProcessMajor = ""

    End Function

#End Region

#Region " MustCompileProject "

    Public Function MustCompileProject(sProjectName As String, nCompileType As enuVBACompileProject, _
                                       bLinkToGlobal As Boolean, dKnownModified As DateTime, _
                                       globalFunctionsChanged As List(Of String)) As Boolean

        Dim asPaths() As String
        Dim sSavedDll As String
        Dim sNewVersion As String

        Dim lModified As Long
        Dim nHash As Integer

		Dim sParsedFile As String
		Dim sErrorLog As String
        Dim oCompiler As CVBCompiler

        sErrorLog = String.Empty

        Try

            Dim sVBAProject As String

            'appropriate VBA project for translation - ESL-45/44
            asPaths = GetScriptFilesForProject(nCompileType, sProjectName)
            ' The stats section and temp file name are keyed by this mapped name. CompileDLL reads
            ' the same section only when given the same mapped name.
            sVBAProject = MakeVBAProject(nCompileType, sProjectName)
            ' The SDK link flag is always True here, matching CompileDLL.
            If IsOutdatedDLL(nCompileType, sVBAProject, bLinkToGlobal, True, asPaths, dKnownModified.Ticks, globalFunctionsChanged, sSavedDll, lModified, nHash, sNewVersion) Then
                MustCompileProject = True
                Exit Function
            End If

            'Simply following the same path as CompileDll but not do any checks
            VBATempFileName(UserAppPath & "\VBA\Temp", PREFIX & AppName() & "_" & sVBAProject, ".dll", sParsedFile)
            If mcolVBCompilers.ContainsKey(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sParsedFile)) Then
                oCompiler = mcolVBCompilers(CVBCompiler.SafeNameSpaceName(AppName() & "_" & sParsedFile))
            Else
                oCompiler = New CVBCompiler(AppName() & "_" & sParsedFile, nCompileType)
                ' Add throws on a duplicate key. It is only reached when the same key was just
                ' found absent.
                mcolVBCompilers.Add(oCompiler.NameSpaceName, oCompiler)
            End If

            'Load last good compile or return that we must compile it
            'Important - Don't change LoadLastGoodProjectDll!!!() - It is called for side effects
            'as it will clean up temp files as well as save the project to mcolVBCompilers.
            If LoadLastGoodProjectDll(sVBAProject, nCompileType, oCompiler) = False Then
                MustCompileProject = True
                Exit Function
            End If
            MustCompileProject = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorLog)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorLog, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps a compile type to the project name used for stats and temp files. For example, eSetup
    ''' with "Foo" gives "SetupsFoo". Global and OmniPilot ignore sProject.
    ''' </summary>
    Private Shared Function MakeVBAProject(nCompileType As enuVBACompileProject, sProject As String) As String

        Select Case nCompileType
            Case enuVBACompileProject.enuCompileGlobal : Return msGLOBAL
            Case enuVBACompileProject.enuCompileOuterloop : Return "OmniPilot"
            Case enuVBACompileProject.enuCompileUserDefined : Return sProject
            Case enuVBACompileProject.enuCompileAllStrategies, enuVBACompileProject.enuCompileAllStrategies : Return "Strategies" & sProject
            Case enuVBACompileProject.enuCompileUserDefined, enuVBACompileProject.enuCompileLists : Return sProject
            Case enuVBACompileProject.enuCompileAllColorCharts, enuVBACompileProject.enuCompileColorCharts : Return "ColorCharts" & sProject
            Case enuVBACompileProject.enuCompileAllTradePlans, enuVBACompileProject.enuCompileTradePlans : Return "TradePlans" & sProject
            Case enuVBACompileProject.enuCompileSetups, enuVBACompileProject.enuCompileAllSetups : Return "Setups" & sProject
            Case enuVBACompileProject.enuCompileDynamicTrends : Return "DynamicTrends" & sProject
            Case enuVBACompileProject.enuCompileDSSSignalRanks : Return "DSSSignalRanks" & sProject
            Case enuVBACompileProject.enuCompileDSSMarketFilters : Return "DSSMarketFilters" & sProject
            Case enuVBACompileProject.enuCompileITS : Return sProject
            Case enuVBACompileProject.enuCompileTradeScopes : Return "TradeScopes" & sProject
            Case enuVBACompileProject.enuCompileAlerts : Return "Alerts" & sProject
            Case enuVBACompileProject.enuCompileQuickIndicators : Return "QuickIndicators" & sProject
            Case enuVBACompileProject.enuCompileInternalIndicators : Return "InternalIndicators" & sProject
            Case enuVBACompileProject.enuCompileAllITS, enuVBACompileProject.enuCompileITS : Return "ITS" & sProject
			Case enuVBACompileProject.enuCompileWizard : Return "StrategyWizard" & sProject
			 Case enuVBACompileProject.enuCompileThrottle : Return "Throttle" & sProject


            Case Else : Return sProject
        End Select

    End Function

    Private Function LoadLastGoodProjectDll(sProjectName As String,
                                           nCompileType As enuVBACompileProject,
                                           oVBCompiler As CVBCompiler) As Boolean

        'The path to the project dll
        Dim sCompiledDll As String = CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProjectName), "Dll", String.Empty)

        'References to other dlls needed for the last good compile
        Dim asReferences() As String = CIni.LoadStringFromIni(msStatsFile, MakeValidINISection(sProjectName), "References", String.Empty).Split(",".ToCharArray)

        Dim sReferencedDll As String
        Dim bReferenceInUse As Boolean

        Dim sw As Stopwatch
        sw = Stopwatch.StartNew()

		If sCompiledDll = String.Empty OrElse File.Exists(sCompiledDll) = False Then
			LoadLastGoodProjectDll = False
		Else
			'Load references needed to load dll...
			If asReferences.Length > 0 AndAlso asReferences(0) <> String.Empty Then
				For Each sReference As String In asReferences
					' mcolLoadedReferences keeps the process from loading the same reference file
					' twice.
					If mcolLoadedReferences.Contains(sReference) = False Then
						'Don't load references if the reference dll are loaded by another Project in memory
						bReferenceInUse = False
						For Each vbComp As CVBCompiler In mcolVBCompilers.Values
							' A reference counts as present if any registered compiler uses it or
							' is itself that DLL, compared by file name.
							If vbComp.DLLInUse(sReference) OrElse String.Compare(Path.GetFileName(vbComp.DLLPath), sReference, True) = 0 Then
								bReferenceInUse = True
								Exit For
							End If
						Next
						If bReferenceInUse = False Then
							sReferencedDll = UserAppPath & "\VBA\Temp\" & sReference
							' One missing reference aborts the whole load with False, and the
							' caller then rebuilds.
							If File.Exists(sReferencedDll) = False Then
								LoadLastGoodProjectDll = False
								Exit Function
							Else
								Try
									
									' If loading fails, the file is deleted and not recorded as
									' loaded, but the project DLL is still tried below. On the
									' next call the missing file makes this return False.
									Assembly.LoadFile(sReferencedDll)
									mcolLoadedReferences.Add(sReference)
								Catch ex As Exception
									LogError(ex, Err.Number, "Failed to load the assembly " & sReferencedDll & ": " & Err.Description, True)

									'Delete the dll  - otherwise the system will just try (and fail) to load it again next time...
									Try
										File.Delete(sReferencedDll)
									Catch ex2 As Exception
										LogError(ex2, Err.Number, "Failed to delete the assembly " & sReferencedDll & ": " & Err.Description, True)
									End Try
								End Try
							End If
						End If
					End If
				Next
			End If

			'Load the dll for the project and all references...
			If oVBCompiler.LoadAssembly(sCompiledDll) Then
                'Cleanup project dlls
                If mcolProjectsCleanup.Contains(sProjectName) = False Then
                    ' Other projects link to Global and custom project DLLs by file name, so their
                    ' older temp files are left for CleanupUnusedGlobalReferences.
                    Select Case nCompileType
                        Case enuVBACompileProject.enuCompileGlobal
                            '<nop>
                        Case enuVBACompileProject.enuCompileUserDefined
                            '<nop>
                        Case Else
                            ' This deletes this project's other temp DLLs, keeping only the one
                            ' just loaded.
                            DeleteFilesExcept(UserAppPath & "\VBA\Temp", VBATempFileNameRoot(PREFIX & AppName() & "_" & sProjectName), sCompiledDll)
                    End Select
                    ' mcolProjectsCleanup limits the sweep to once per project for this instance.
                    mcolProjectsCleanup.Add(sProjectName)
                End If
                Trace.WriteLine("CIDE.CompileDLL: Loading an up-to-date assembly for " & nCompileType & " took: " & sw.ElapsedMilliseconds & " ms")

				LoadLastGoodProjectDll = True

            Else
                Log("Can't load last good dll for " & sProjectName)
                LoadLastGoodProjectDll = False
            End If
        End If
    End Function

    Private Sub CleanupUnusedScripts()

        'List of Scripts that are read when used...
        CleanupTempProjectFiles(enuVBACompileProject.enuCompileAllStrategies, UserAppPath & VBA_STRATEGIES, New List(Of String)(New [String]() {"_Filter_", "_GA_Signals", "_NN_Score", "_Consensus"}), ".ots")
        CleanupTempProjectFiles(enuVBACompileProject.enuCompileAllITS, UserAppPath & "\ATM", New List(Of String)(New [String]() {""}), ".its.txt")
        CleanupTempProjectFiles(enuVBACompileProject.enuCompileAllSetups, UserAppPath & VBA_SETUPS, New List(Of String)(New [String]() {"_Column_"}), ".ez.txt")
        CleanupTempProjectFiles(enuVBACompileProject.enuCompileAllColorCharts, UserAppPath & "\ChartTemplates", New List(Of String)(New [String]() {""}), ".otd")
    End Sub

    ''If we don't know the name of the functions in global.dll that changed - it might
    ''be the name of the script or something else toally irrelevant then it is necessary
    ''to search for references from parent projects and remove these in order to enforce rebuild of global.dll
    ''It's better to maintain a list of functions but that will require an extended interface for CIni and the MustCompile
    ''to find it's way through the code. Also the code will be heavier because of the dictionay access.
    Private Sub CleanupUnusedGlobalReferences()
        Dim asFiles As List(Of String)
        'Optimization. Load a list of all functions and file 
        'Compile a list of all .dll files without an match in the list of file that references them.
        'Exception when - Script references a function with matching name to the current file in question.
        'Delete all .dll files in temp absent in the list 
        'This will solve the issue where Global.Dll references "OmniScan.dll"

        'Load all the referneces to global in all references that are in use
        asFiles = CIni.LoadSectionNamesFromIni(msStatsFile)
        'Use two hashsets to avoid repeate Kill() attempts
        Dim refs = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim prefixes = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim asReferences() As String

        For Each sFile In asFiles
            asReferences = CIni.LoadStringFromIni(msStatsFile, sFile, "References", String.Empty).Split(",".ToCharArray)
            ' Splitting an empty string yields one empty element; it is replaced by an empty
            ' array.
            If asReferences.Length = 0 OrElse asReferences(0) = String.Empty Then
                ReDim asReferences(-1)
            End If
            Dim sActiveDll = CIni.LoadStringFromIni(msStatsFile, sFile, "Dll", String.Empty)
            If sActiveDll <> String.Empty Then
                ' Each project's own active DLL is added to the kept set, so current builds are
                ' never deleted.
                ReDim Preserve asReferences(asReferences.Length)
                asReferences(asReferences.Length - 1) = Path.GetFileName(sActiveDll)
            End If
            If asReferences.Length = 0 Then
                GoTo NextFile
            End If
            For Each sReference As String In asReferences
                If refs.Contains(sReference) = False Then
                    refs.Add(sReference)
                End If
                ' The prefix is everything before the last underscore, e.g. "abc_12.dll" gives
                ' "abc". A name with no underscore, or only a leading one, adds no prefix, so its
                ' file family is never swept.
                Dim dashi = sReference.LastIndexOf("_")
                If dashi > 0 Then
                    Dim sPrefix = sReference.Substring(0, dashi)
                    If prefixes.Contains(sPrefix) = False Then
                        prefixes.Add(sPrefix)
                    End If
                End If
            Next
NextFile:
        Next
        Dim sDLLPath = UserAppPath & "\VBA\Temp\"
        For Each sFileName In prefixes
            ' The pattern also matches names that merely start with the prefix. "abc*.dll" matches
            ' "abcd_1.dll", and that file is deleted unless some section references it.
            Dim currentFiles As String() = Directory.GetFiles(sDLLPath, sFileName & "*.dll")
            For Each sDll In currentFiles
                If refs.Contains(Path.GetFileName(sDll)) = False Then
                    ' A file in use cannot be deleted; it is logged and retried on the next call.
                    Try
                        File.Delete(sDll)
                    Catch ex As Exception
                        'This will throw an error if the file can't be deleted - perhaps it is in use. We have to accept that and try again at the next
                        Log("CleanupUnusedReferences: Failed to delete " & sDll)
                    End Try
                End If
            Next
        Next
    End Sub

#End Region

#Region " IsOutdatedDLL "


    ''' <summary>
    ''' Checks run in order and return True at the first reason to rebuild. The ByRef outputs are
    ''' set before any check returns.
    ''' </summary>
    Friend Shared Function IsOutdatedDLL(nProject As enuVBACompileProject, sProjectName As String, bLinkToGlobal As Boolean, bLinkToSDK As Boolean, asPaths() As String, lLastUserModified As Long, globalFunctionsChanged As List(Of String), ByRef sSavedDll As String, ByRef lNewModified As Long, ByRef nNewHash As Integer, ByRef sNewVersion As String) As Boolean
        'Add hashcode to dll information..
        'Referenced modules will only be checked for User File Timestamp

        Dim sSection As String
        sSection = MakeValidINISection(sProjectName)

		sSavedDll = CIni.LoadStringFromIni(msStatsFile, sSection, "Dll", "")

        sNewVersion = Assembly.GetExecutingAssembly.GetName.Version.ToString

        'Get total modified date for all scripts included in asPaths.
        lNewModified = GetLastModifiedDate(asPaths).Ticks

        'Calculate hash function using the names of all .ot files
        Dim asSortedFiles(asPaths.Length - 1) As String
        asPaths.CopyTo(asSortedFiles, 0)
        For i As Integer = 0 To asSortedFiles.Length - 1
            asSortedFiles(i) = asSortedFiles(i).ToUpper
        Next
        Array.Sort(asSortedFiles)

        nNewHash = CalculateHash(asSortedFiles)

        ' Missing keys read as 0, or "" for Version.
        Dim nSavedLastUserModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, sSection, "LastUserModified", "0"))
        Dim nSavedModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, sSection, "Modified", "0"))
        Dim nSavedHash As Integer = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sSection, "Hash", "0"))
        Dim sSavedVersion As String = CIni.LoadStringFromIni(msStatsFile, sSection, "Version", "")

		'If Renvelor is upgraded we will always need to search for changes
		If sNewVersion <> sSavedVersion Then
			Return True
		End If
		'1. If file doesn't exist - This can happen if the .dll file is deleted or Renvelor has been running for a week!
		If File.Exists(sSavedDll) = False Then
			'It is OK to return true because we already have the array of files.
			Return True
		End If
		'2. If the file exists but the DateTime on it doesn't match the last (previously) known DateTime
		If File.GetLastWriteTime(sSavedDll).Ticks < lNewModified Then
			Return True
		End If
		'3. We have stored date & hash modified and calculated similar information for global-vba
		If bLinkToGlobal Then
			'Compare last modified global-vba to saved moment that project/user project compiled against global-vba last modified 
			If globalFunctionsChanged Is Nothing Then
				Dim nCurrentGlobalModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Modified", "0"))
                Dim nSavedGlobalModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, sSection, "GlobalModified", "0"))
                If nCurrentGlobalModified <> nSavedGlobalModified Then Return True

                Dim nCurrentGlobalHash As Integer = ParseInteger(CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Hash", "0"))
                Dim nSavedGlobalHash As Integer = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sSection, "GlobalHash", "0"))
                If nCurrentGlobalHash <> nSavedGlobalHash Then Return True
            Else
                ' An empty list means no global function changed, so Global is not a reason to
                ' rebuild.
                If globalFunctionsChanged.Count <> 0 Then
                    'Test if any global function has changed and that it's used in this project - else ignore it and return false.
                    Dim bFound As Boolean = False
                    Dim sFunction As String
                    For Each oFilePath As String In asPaths
                        sFunction = File.ReadAllText(oFilePath)
                        For Each item In globalFunctionsChanged
                            ' This is a case-insensitive substring match against the whole file
                            ' text. A changed name found inside a longer identifier or a comment
                            ' also counts, so "Avg" matches "MovingAvg" and forces a rebuild.
                            If sFunction.IndexOf(item, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                bFound = True
                                Exit For
                            End If
                        Next
                        If bFound Then Exit For
                    Next
                    If bFound Then Return True
                End If
            End If
		End If

		'4. We have stored date & hash modified and calculated similar information for sdkwrapper.dll
        If bLinkToSDK Then
            'Compare last modified global-vba to saved moment that project/user project compiled against global-vba last modified 
            Dim nCurrentSDKModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0"))
            Dim nSavedSDKModified As Long = ParseLong(CIni.LoadStringFromIni(msStatsFile, sSection, "SDKModified", "0"))
            If nCurrentSDKModified <> nSavedSDKModified Then Return True

            Dim nCurrentSDKHash As Integer = ParseInteger(CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0"))
            Dim nSavedSDKHash As Integer = ParseInteger(CIni.LoadStringFromIni(msStatsFile, sSection, "SDKHash", "0"))
            If nCurrentSDKHash <> nSavedSDKHash Then Return True
        End If

        'Compile directly against last User modified date in script - if the data is available!!! 
        '   lLatestUserFileModified must sometimes be estimated by setting lNewModified when giving compile requrest if Renvelor is just 
        '   started. The result is a compile becasue user files are saved to disk at startup. For user projects it's not a problem
        'This works for Scripts, ITS, Colorcharts and Setups etc As long as User documents are saved to disk before compilation
        If lNewModified <> nSavedModified OrElse (lLastUserModified <> 0 AndAlso lLastUserModified <> nSavedLastUserModified) OrElse nNewHash <> nSavedHash Then
            Return True
        Else
            Return False
        End If
    End Function

    Friend Shared Sub SetCompiledStats(sProjectName As String, sDll As String, sReferences As String, dLastCompiled As DateTime, lLastUserModified As Long, lLastModified As Long, nHashcode As Integer, sVersion As String)

        Dim sNewModified As String

        Dim sSection As String
        sSection = MakeValidINISection(sProjectName)

        'Save the complete file with the last modified date and store the hash value.
        CIni.SaveStringToIni(msStatsFile, sSection, "Compiled", dLastCompiled.Ticks.ToString)
        If lLastUserModified <> 0 Then
            CIni.SaveStringToIni(msStatsFile, sSection, "LastUserModified", lLastUserModified.ToString)
        End If
        CIni.SaveStringToIni(msStatsFile, sSection, "Modified", lLastModified.ToString)
        CIni.SaveStringToIni(msStatsFile, sSection, "Hash", nHashcode.ToString)
        CIni.SaveStringToIni(msStatsFile, sSection, "Dll", sDll)
        CIni.SaveStringToIni(msStatsFile, sSection, "References", sReferences)
        CIni.SaveStringToIni(msStatsFile, sSection, "Version", sVersion)

        'Save a copy of last-modified for global project so that we later can test if it has been changed (if compiled against last-modified date for global.dll)
        sNewModified = CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Modified", "0")
        CIni.SaveStringToIni(msStatsFile, sSection, "GlobalModified", sNewModified)
        sNewModified = CIni.LoadStringFromIni(msStatsFile, msGLOBAL, "Hash", "0")
        CIni.SaveStringToIni(msStatsFile, sSection, "GlobalHash", sNewModified)

        'Save a copy of last-modified for sdkwrapper project so that we later can test if it has been changed (if compiled against last-modified date for sdkwrapper.dll)
        sNewModified = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Modified", "0")
        CIni.SaveStringToIni(msStatsFile, sSection, "SDKModified", sNewModified)
        sNewModified = CIni.LoadStringFromIni(msStatsFile, "SDKWrapper", "Hash", "0")
        CIni.SaveStringToIni(msStatsFile, sSection, "SDKHash", sNewModified)
    End Sub

    Friend Shared Sub ResetCompiledStats(sProjectName As String)
        Call CIni.SaveSectionToIni(MakeValidINISection(sProjectName), String.Empty, msStatsFile)
    End Sub
    ''' <summary>
    ''' A missing _General_ Version reads as "", so this returns True.
    ''' </summary>
    Friend Shared Function VersionChanged() As Boolean
        Dim sVersion As String = CIni.LoadStringFromIni(msStatsFile, "_General_", "Version", "")
        Return (Assembly.GetExecutingAssembly.GetName.Version.ToString <> sVersion)
    End Function

    Friend Shared Sub UpdateVersion()
        CIni.SaveStringToIni(msStatsFile, "_General_", "Version", Assembly.GetExecutingAssembly.GetName.Version.ToString)
    End Sub

    ''' <summary>
    ''' INI section headers are delimited by brackets, so "a[1]" becomes "a&lt;1&gt;". Names that
    ''' differ only by [ versus &lt; map to the same section.
    ''' </summary>
    Private Shared Function MakeValidINISection(sSection As String) As String
        Return sSection.Replace("[", "<").Replace("]", ">")
    End Function

#End Region

#Region " GetUserProjects "


    ''' <summary>
    ''' Returns Nothing when an exception passes the filter, so callers must handle Nothing.
    ''' </summary>
    Public Shared Function GetUserProjects() As List(Of String)
        Dim sErrorLog = String.Empty
        Try
            Return GetUserProjects(UserAppPath + VBA_DIRECTORY)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sErrorLog)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorLog, False)
            Return Nothing
        End Try
    End Function

#End Region

End Class
