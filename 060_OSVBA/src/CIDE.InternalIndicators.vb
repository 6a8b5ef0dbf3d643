' Manages the files behind the VBA scripting side of CIDE: it deletes leftover project script
' files, project folders and compiled DLLs, checks that a name can be used for a script, and
' builds formula-based indicators. Quick and internal indicators wrap a formula in a fixed script
' template, save it, and optionally compile it; on compile errors they report the errors and
' delete the script again. Internal indicators are also tracked in two collections,
' mcolInternalIndicators (script text to name) and mcolInternalIndicatorNames.
' LoadInternalIndicators fills these on the first GetInternalIndicatorName call, and
' BuildInternalIndicator updates them and rolls them back on failure. Each public member logs
' exceptions through LogError when FilterNativeException accepts them, instead of rethrowing.
Option Strict Off
Option Explicit On
Imports EldeLin
Imports OSLanguage
Imports OSEditor
Imports OSUtility

Partial Public Class CIDE
    Implements EldeLin.ICIDE

    Private Enum enuVBAIdentifierState As Integer
        enuNone = 0
        enuCharDigit = 1
        enuUnderscore = 2
        enuCharCode = 3
    End Enum
    ''' <summary>
    ''' One compile error entry: the failing script's name, its line and the error text. The
    ''' constructor sets only the name and an empty description, so nLine keeps its default of 0
    ''' until it is assigned.
    ''' </summary>
    Public Structure VBAErrorMsg
        Dim sName As String
        Dim nLine As Integer
        Dim sDescription As String

        Public Sub New(ByVal sScriptName As String)
            sName = sScriptName
            sDescription = ""
        End Sub
    End Structure 'VBAErrorMsg
    ''' <summary>
    ''' Deletes the project's script files that do not sit under a folder named after a kept
    ''' project. It then removes the project root's top-level subfolders that are neither kept nor
    ''' hold any file.
    ''' </summary>
    Public Shared Sub CleanupScriptFilesExcept(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal colKeepProjects As Generic.HashSet(Of String))
        Dim sScriptFilePath As String
        Dim colScripts() As String
        Dim nScriptIndex As Integer

        Dim bToDelete As Boolean

        Dim sProjectDir As String
        Dim asProjectDirs() As String
        Dim sPath As String

        Dim sProjectToKeep As String

        Dim sNativeError As String = String.Empty

        Try
            'Delete scripts files
            colScripts = GetScriptFilesForProject(nCompileType, sProject)
            For nScriptIndex = 0 To colScripts.Length - 1
                sScriptFilePath = colScripts(nScriptIndex)

                bToDelete = True
                For Each sProjectToKeep In colKeepProjects
                    ' The backslashes on both sides make this match a whole path segment, so a
                    ' kept project "Alpha" protects "...\Alpha\x.vb" but not "...\AlphaBeta\x.vb".
                    ' This String.Contains check is case-sensitive, unlike the set lookup further
                    ' down, which uses the set's own comparer.
                    If sScriptFilePath.Contains("\" & sProjectToKeep & "\") Then
                        bToDelete = False
                        Exit For
                    End If
                Next

                If bToDelete Then System.IO.File.Delete(sScriptFilePath)
            Next nScriptIndex

            'Delete project directory
            sProjectDir = GetProjectRootDirectory(nCompileType, sProject)
            ' With no root folder there is nothing more to prune, but the script deletion above
            ' has already run.
            If Not System.IO.Directory.Exists(sProjectDir) Then Exit Sub

            asProjectDirs = System.IO.Directory.GetDirectories(sProjectDir, "*.*", System.IO.SearchOption.TopDirectoryOnly)
            For Each sPath In asProjectDirs
                If colKeepProjects.Contains(System.IO.Path.GetFileName(sPath)) Then Continue For
                ' A folder that holds any file at any depth is left in place even when its project
                ' is not kept, so the recursive delete below only ever removes empty folder trees.
                If System.IO.Directory.GetFiles(sPath, "*.*", System.IO.SearchOption.AllDirectories).Length > 0 Then Continue For

                System.IO.Directory.Delete(sPath, True)

            Next sPath

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Turns the files in sSourceFolder that carry the given extension into a set of project names,
    ''' then passes that set to the other overload as the projects to keep.
    ''' </summary>
    Public Shared Sub CleanupTempProjectFiles(ByVal nCompileType As enuVBACompileProject, ByVal sSourceFolder As String, ByVal colScriptsFilesId As Generic.List(Of String), ByVal sFileExtenstion As String)
        Dim sNativeError As String = String.Empty

        Try
            ' An empty or missing source folder ends the cleanup here, so no temp project files
            ' are deleted at all.
            If sSourceFolder = String.Empty Then Exit Sub
            If Not System.IO.Directory.Exists(sSourceFolder) Then Exit Sub

            Dim colSourceFiles() As String
            colSourceFiles = System.IO.Directory.GetFiles(sSourceFolder, "*" & sFileExtenstion)
            ' When no source files are found, nothing is deleted either; an empty keep set is
            ' never passed on.
            If colSourceFiles.Length = 0 Then Exit Sub

            Dim sTrueFileName As String

            ' The set ignores case, so "Alpha.vb" and "ALPHA.vb" produce a single project name.
            Dim colProjects As New Generic.HashSet(Of String)(System.StringComparer.OrdinalIgnoreCase)
            sFileExtenstion = sFileExtenstion.ToUpper
            For Each sSourceFile In colSourceFiles
                ' The file system's wildcard matching can return names that do not end with the
                ' extension exactly. Those names fall back to GetFileNameWithoutExtension.
                If sSourceFile.ToUpper.EndsWith(sFileExtenstion) Then
                    sTrueFileName = System.IO.Path.GetFileName(sSourceFile)
                    ' Cuts the extension off by its length. For example, "Alpha.vbs" with ".VBS"
                    ' (length 4) gives "Alpha".
                    colProjects.Add(sTrueFileName.Remove(sTrueFileName.Length - sFileExtenstion.Length))
                Else
                    colProjects.Add(System.IO.Path.GetFileNameWithoutExtension(sSourceFile))
                End If
            Next sSourceFile

            CleanupTempProjectFiles(nCompileType, colScriptsFilesId, colProjects)
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Sub
    ''' <summary>
    ''' For each subfolder of the projects temp root whose name is not in colToKeep, deletes the
    ''' folder, then that project's compiled DLLs, then its script text files for each id in
    ''' colScriptsFilesId. A failed single deletion is logged and the loop goes on. Any other
    ''' failure is reported once through Report and ends the whole pass.
    ''' </summary>
    Public Shared Sub CleanupTempProjectFiles(ByVal nCompileType As enuVBACompileProject, ByVal colScriptsFilesId As Generic.List(Of String), ByVal colToKeep As Generic.HashSet(Of String))
        Dim sNativeError As String = String.Empty

        Try
            Try

                Dim sProjectsTempDir As String = GetProjectRootDirectory(nCompileType, String.Empty)
                ' An empty root path or a missing root means there is nothing to clean.
                If sProjectsTempDir = String.Empty Then Exit Sub
                If Not System.IO.Directory.Exists(sProjectsTempDir) Then Exit Sub

                Dim colFiles() As String
                colFiles = System.IO.Directory.GetDirectories(sProjectsTempDir)
                If colFiles.Length = 0 Then Exit Sub

                Dim sName As String
                Dim sPath As String
                Dim sTempCompileDir As String = UserAppPath & VBA_DIRECTORY & VBA_TEMPDIRECTORY
                Dim sScriptCompiledFiles As String
                Dim sProjectId As String

                'Delete project directory
                For Each sFolder In colFiles
                    sName = System.IO.Path.GetFileName(sFolder)
                    ' The lookup uses colToKeep's comparer, which is case-insensitive when the set
                    ' comes from the folder-based overload.
                    If Not colToKeep.Contains(sName) Then
                        Try
                            System.IO.Directory.Delete(sFolder, True)
                        Catch ex As System.Exception
                            Log("Failed to delete project directory " & sFolder)
                        End Try


                        'DLLs
                        VBATempFileName(sTempCompileDir, PREFIX & AppName() & "_" & MakeVBAProject(nCompileType, sName), ".dll", sPath)
                        sScriptCompiledFiles = sPath & "_*.dll"
                        For Each sPath In System.IO.Directory.GetFiles(sTempCompileDir, sScriptCompiledFiles)
                            Try
                                System.IO.File.Delete(sPath)
                            Catch ex As System.Exception
                                Log("Failed to delete project temp DLL " & sPath)
                            End Try
                        Next sPath

                        'Scripts
                        For Each sProjectId In colScriptsFilesId
                            ' sPath first holds the search pattern, for example "*Alpha_7*.txt",
                            ' and is then reused as the loop variable. GetFiles evaluates the
                            ' pattern once, before the loop starts.
                            sPath = "*" & ScriptNameFix(sName) & "_" & sProjectId & "*.txt"
                            For Each sPath In System.IO.Directory.GetFiles(sTempCompileDir, sPath)
                                Try
                                    System.IO.File.Delete(sPath)
                                Catch ex As System.Exception
                                    Log("Failed to delete project temp script file " & sPath)
                                End Try
                            Next sPath
                        Next sProjectId
                    End If 'Not file to keep
                Next sFolder
            Catch ex As System.Exception
                ' Reached for errors outside the per-file Try blocks, such as a failed listing of
                ' the temp folder. The rest of the cleanup is skipped.
                Report(TL("Failed to delete %1: %2", nCompileType.ToString, ex.Message))
            End Try
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Swaps the folder part between VBA_DIRECTORY and the file name for VBA_TEMPDIRECTORY.
    ''' nIndexFound is the 0-based start of VBA_DIRECTORY followed by "\" (InStr is 1-based and
    ''' ignores case here). The middle runs from the end of VBA_DIRECTORY up to the last backslash,
    ''' so in "&lt;root&gt;" &amp; VBA_DIRECTORY &amp; "\Ind\Sub\f.vb" it is "\Ind\Sub". Replace
    ''' changes every place that text occurs in the path.
    ''' </summary>
    Private Shared Function GetRightParsedFilePath(ByVal sFullPath As String) As String
        Dim nIndexLast As Integer = sFullPath.LastIndexOf("\"c)
        Dim nIndexFound As Integer = InStr(sFullPath, VBA_DIRECTORY & "\", CompareMethod.Text) - 1
        Dim sMiddleDir As String = sFullPath.Substring(nIndexFound + VBA_DIRECTORY.Length, nIndexLast - nIndexFound - VBA_DIRECTORY.Length)
        Return sFullPath.Replace(sMiddleDir, VBA_TEMPDIRECTORY)
    End Function
    'Deletes all files given in aoErrMsg().
    ' returns True if any file was deleted
    Public Shared Function DeleteFailedScripts(ByVal aoErrMsg() As VBAErrorMsg, ByVal nType As enumVBAScriptType, ByVal sProject As String) As Boolean
        Dim n As Integer
        Dim bFileDeleted As Boolean

        Dim sNativeError As String = String.Empty

        Try
            If aoErrMsg Is Nothing Then
                Return False
            Else
                For n = 0 To aoErrMsg.Length - 1
                    bFileDeleted = bFileDeleted Or DeleteScript(aoErrMsg(n).sName, nType, sProject)
                Next n
                Return bFileDeleted
            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the files in sPath (top level only) whose name is sRoot followed by a numeric
    ''' suffix, keeping the file named by sExceptRoot. With sRoot "Ind" and the files Ind.vb,
    ''' Ind1.vb, Ind2.vb and IndX.vb, excepting "Ind2.vb", only Ind1.vb is deleted.
    ''' </summary>
    Private Sub DeleteFilesExcept(ByVal sPath As String, ByVal sRoot As String, ByVal sExceptRoot As String)
        Dim sFiles() As String
        Dim n As Integer
        Dim sTrueName As String

        sFiles = System.IO.Directory.GetFiles(sPath, sRoot & "*.*", System.IO.SearchOption.TopDirectoryOnly)

        ' Both sides are compared without extensions and ignoring case, so an except name given
        ' with or without an extension matches the same file.
        sExceptRoot = System.IO.Path.GetFileNameWithoutExtension(sExceptRoot)

        For n = 0 To sFiles.Length - 1
            sTrueName = System.IO.Path.GetFileNameWithoutExtension(sFiles(n))
            If String.Compare(sTrueName, sExceptRoot, True) <> 0 Then
                ' A name no longer than sRoot, such as "Ind" itself, has no suffix and is kept.
                If sRoot.Length >= sTrueName.Length Then Continue For
                If IsNumeric(sTrueName.Substring(sRoot.Length)) = False Then Continue For

                Try
                    System.IO.File.Delete((sFiles(n)))
                Catch ex As System.Exception
                    Log("Failed to delete {0}: {1}.", sFiles(n), ex.ToString)
                End Try
            End If
        Next n
    End Sub
    ''' <summary>
    ''' Runs the name checks in a fixed order. The first check that fails shows its own message box
    ''' and returns False. Every check compares against the original text, so any character that
    ''' FileNameFixup or ScriptNameFix would change causes a rejection rather than a silent
    ''' correction.
    ''' </summary>
    Public Shared Function SafeVBAName(ByVal sName As String) As Boolean
        Dim typMathFunction As System.Type
        Dim sFixed As String

        Dim sNativeError As String = String.Empty

        Try
            sFixed = FileNameFixup(sName)
            ' This catches characters that are invalid in file names, before the stricter
            ' identifier check.
            If sFixed <> sName Then
                MsgBox(TL("'%1' is an invalid filename! Filenames cannot include the characters \/:?*""<>|", sName), MsgBoxStyle.Exclamation, TL("Invalid filename"))
                Return False
            End If

            sFixed = ScriptNameFix(sFixed)

            If sFixed <> sName Then
                MsgBox(TL("'%1' is an invalid VB.Net name!\nVB.Net names can only contain letters, and numbers, and must start with a letter.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid VB.Net name"))
                Return False
            End If

            ' The next four checks reject .NET keywords, names that IsNETConstant accepts, and
            ' names that IsOmniLanguageKeyword or IsDalrizaKeyword accept. The last two share the
            ' same message.
            If Editor.TextEditorControl.IsValidDotNetKeyWord(sFixed) Then
                MsgBox(TL("'%1' is a reserved .Net keyword.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            If goIDE.IsNETConstant(sFixed, typMathFunction) Then
                MsgBox(TL("'%1' is a reserved .Net keyword.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            If goIDE.IsOmniLanguageKeyword(sFixed) Then
                MsgBox(TL("'%1' is a reserved keyword in OmniLanguage.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            If IsDalrizaKeyword(sFixed) Then
                MsgBox(TL("'%1' is a reserved keyword in OmniLanguage.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid file name"))
                Return False
            End If

            ' At this point sName equals sFixed, so this looks only at the first character. For
            ' example, "3Bars" is rejected here.
            If InStr("0123456789", sName.Substring(0, 1), CompareMethod.Text) > 0 Then
                MsgBox(TL("'%1' is an invalid function name! Function names cannot start with a number.", sName), _
                        MsgBoxStyle.Exclamation, TL("Invalid function name"))
                Return False
            End If

            Return True
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Wraps the formula in the indicator template, saves it as a quick indicator script, and
    ''' compiles the quick indicator project when bCompile is set. With bCompile False it returns
    ''' True without checking the formula. On compile errors it shows them, deletes the saved
    ''' script, and returns False.
    ''' </summary>
    Public Function BuildQuickIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean) As Boolean Implements EldeLin.ICIDE.BuildQuickIndicator
        Dim sNativeError As String = String.Empty

        Try
            Dim sCode As String
            Dim sErrrorLog As String
            Dim sErrorMessage As String

            ' This template is the same text that GetInternalIndicatorCode builds. For the formula
            ' " Close*2 " the last two lines become "fValue = Close*2" and "Return fValue".
            sCode = "#Indicator" & vbCrLf & vbCrLf & _
                    "Dim fValue As Single" & vbCrLf & vbCrLf & _
                    "fValue = " & sIndicatorFormula.Trim & vbCrLf & _
                    "Return fValue"

            SaveScript(enumVBAScriptType.enuQuickIndicator, String.Empty, sIndicatorName & VBA_EXTENSION, sCode, True)

            If Not bCompile Then Return True

            ' Compile returns its error output through sErrrorLog. Nothing or whitespace only
            ' counts as success.
            GetInstance().Compile(enuVBACompileProject.enuCompileQuickIndicators, String.Empty, False, False, False, True, Nothing, sErrrorLog)

            If Not sErrrorLog Is Nothing AndAlso sErrrorLog.Trim.Length > 0 Then
                Try
                    sErrorMessage = ConvertErrorMsgIntoString(GetFailedFileVBAErrorMsg(sErrrorLog), False, True, "Quick Indicator")
                Catch ex As System.Exception
                    Log("ErrorLog:" & vbCrLf & sErrrorLog)
                    LogException(ex, False)
                    ' If parsing the error log throws, the raw log is written to the log and the
                    ' user sees a generic message naming the script.
                    sErrorMessage = sIndicatorName & ".txt" & vbCrLf & "Unknown error."
                End Try

                MsgBox(TL("The following files have compiling errors: " & vbCrLf & sErrorMessage), MsgBoxStyle.Exclamation, TL("Compile errors"))

                goIDE.DeleteScript(sIndicatorName, enumVBAScriptType.enuQuickIndicator, String.Empty, True)
                Return False
            End If

            Return True

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Works like BuildQuickIndicator, but also registers the script text and name in the two
    ''' internal-indicator collections before compiling. Errors are returned in sErrors instead of a
    ''' message box, and sErrors is written only on failure. On failure both entries and the saved
    ''' script are removed again.
    ''' </summary>
    Public Function BuildInternalIndicator(ByVal sIndicatorName As String, ByVal sIndicatorFormula As String, ByVal bCompile As Boolean, ByRef sErrors As String) As Boolean Implements EldeLin.ICIDE.BuildInternalIndicator
        Dim sNativeError As String = String.Empty

        Try
            Dim sCode As String
            Dim sErrrorLog As String

            sCode = GetInternalIndicatorCode(sIndicatorFormula)

            SaveScript(enumVBAScriptType.enuInternalIndicator, String.Empty, sIndicatorName & VBA_EXTENSION, sCode, True)

            If Not bCompile Then Return True

            ' The existing key is removed first because Dictionary.Add throws on a duplicate key.
            ' This way the same script text always maps to the name built last.
            If mcolInternalIndicators.ContainsKey(sCode) Then mcolInternalIndicators.Remove(sCode)
            mcolInternalIndicators.Add(sCode, sIndicatorName)

            If Not mcolInternalIndicatorNames.Contains(sIndicatorName) Then mcolInternalIndicatorNames.Add(sIndicatorName)

            GetInstance().Compile(enuVBACompileProject.enuCompileInternalIndicators, String.Empty, False, False, False, True, Nothing, sErrrorLog)

            If Not sErrrorLog Is Nothing AndAlso sErrrorLog.Trim.Length > 0 Then
                Try
                    Dim ooOSErr As VBAErrorMsg() = GetFailedFileVBAErrorMsg(sErrrorLog)
                    sErrors = ConvertErrorMsgIntoString(ooOSErr, False, True, "Quick Indicator")
                Catch ex As System.Exception
                    Log("ErrorLog:" & vbCrLf & sErrrorLog)
                    LogException(ex, False)
                    sErrors = sIndicatorName & ".txt" & vbCrLf & "Unknown error."
                End Try
                ' This drops the mapping for this script text entirely, even if before this call
                ' it pointed to another indicator name.
                mcolInternalIndicators.Remove(sCode)
                mcolInternalIndicatorNames.Remove(sIndicatorName)
                goIDE.DeleteScript(sIndicatorName, enumVBAScriptType.enuInternalIndicator, String.Empty, True)
                Return False
            End If

            Return True

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Function
    ''' <summary>
    ''' Returns True and the cached name when a script with the same formula already exists.
    ''' Otherwise it returns False with the first unused name formed as base plus number. For
    ''' example, base "Ind" with Ind1 and Ind2 taken gives "Ind3". The name is not reserved; it only
    ''' becomes taken once BuildInternalIndicator registers it.
    ''' </summary>
    Private Function GetInternalIndicatorName(ByVal sIndicatorFormula As String, ByVal sIndicatorNameBase As String, ByRef sIndicatorName As String) As Boolean Implements EldeLin.ICIDE.GetInternalIndicatorName
        If Not mbInternalIndicatorsLoaded Then
            ' The flag is set before loading, so a load that throws is not retried on later calls.
            mbInternalIndicatorsLoaded = True
            LoadInternalIndicators()
        End If

        Dim sCode As String

        sCode = GetInternalIndicatorCode(sIndicatorFormula)

        ' The lookup key is the whole generated script. Formulas that differ only in leading or
        ' trailing spaces share an entry, but any other difference in spacing does not.
        If Not mcolInternalIndicators.TryGetValue(sCode, sIndicatorName) Then
            Dim nNumber As Integer = 1
            sIndicatorName = sIndicatorNameBase & nNumber
            Do While mcolInternalIndicatorNames.Contains(sIndicatorName)
                nNumber += 1
                sIndicatorName = sIndicatorNameBase & nNumber
            Loop
            Return False 'Does not exists
        End If

        Return True 'Already exists
    End Function
    ''' <summary>
    ''' Sets the script's last write time to now. This keeps LoadInternalIndicators from deleting it
    ''' as older than 10 days. A missing file is ignored.
    ''' </summary>
    Public Sub TouchInternalIndicator(ByVal sIndicatorName As String) Implements EldeLin.ICIDE.TouchInternalIndicator
        Dim sNativeError As String = String.Empty

        Try
            Dim sFilename As String
            sFilename = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuInternalIndicator, String.Empty) & "\" & sIndicatorName & VBA_EXTENSION

            If Not System.IO.File.Exists(sFilename) Then Exit Sub
            System.IO.File.SetLastWriteTime(sFilename, Date.Now)

        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds both collections from the internal indicator script files on disk. Files last
    ''' written more than 10 days ago are deleted instead of loaded, and files with blank content
    ''' are skipped. When two files have the same text, the first one listed wins and the later
    ''' file's name is not recorded.
    ''' </summary>
    Private Sub LoadInternalIndicators()
        Dim saFiles As String()
        Dim sCode As String
        Dim sName As String
        Dim sFile As String

        saFiles = GetScriptFiles(enumVBAScriptType.enuInternalIndicator)

        mcolInternalIndicators.Clear()
        mcolInternalIndicatorNames.Clear()
        For Each sFile In saFiles
            ' For example, a file written 11 days ago is deleted, and one written 9.5 days ago is
            ' loaded. A file whose deletion fails is still left out of the collections.
            If Now.Subtract(System.IO.File.GetLastWriteTime(sFile)).TotalDays > 10 Then
                Try
                    System.IO.File.Delete(sFile)
                Catch ex As System.Exception
                    Log("Failed to delete internal indicator " & sFile & " :" & ex.Message)
                End Try
            Else
                sCode = System.IO.File.ReadAllText(sFile)
                If sCode.Trim <> String.Empty Then
                    If Not mcolInternalIndicators.ContainsKey(sCode) Then
                        sName = System.IO.Path.GetFileNameWithoutExtension(sFile)
                        mcolInternalIndicators.Add(sCode, sName)
                        mcolInternalIndicatorNames.Add(sName)
                    End If
                End If
            End If
        Next sFile
    End Sub
    ''' <summary>
    ''' Builds the indicator script for a formula. The result is also used as the key in
    ''' mcolInternalIndicators, so it must stay identical to the text that LoadInternalIndicators
    ''' reads back from saved files.
    ''' </summary>
    Private Function GetInternalIndicatorCode(ByVal sIndicatorFormula As String) As String
        Return "#Indicator" & vbCrLf & vbCrLf & _
               "Dim fValue As Single" & vbCrLf & vbCrLf & _
               "fValue = " & sIndicatorFormula.Trim & vbCrLf & _
               "Return fValue"
    End Function
    ''' <summary>
    ''' Parses a whole number in the current culture. Surrounding spaces, a leading sign and group
    ''' separators are allowed, but decimals, exponents and parentheses are not. Under a culture
    ''' that uses "," for grouping, " -1,234 " gives -1234. Bad text throws FormatException, and
    ''' values outside Long's range throw OverflowException.
    ''' </summary>
    Private Shared Function ParseLong(ByVal sValue As String) As Long
        Return Long.Parse(sValue, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowTrailingWhite Or System.Globalization.NumberStyles.AllowThousands)
    End Function
    ''' <summary>
    ''' Follows the same rules as ParseLong but for Integer, so "3,000,000,000" throws
    ''' OverflowException.
    ''' </summary>
    Private Shared Function ParseInteger(ByVal sValue As String) As Integer
        Return Integer.Parse(sValue, System.Globalization.NumberStyles.AllowLeadingWhite Or System.Globalization.NumberStyles.AllowLeadingSign Or System.Globalization.NumberStyles.AllowTrailingWhite Or System.Globalization.NumberStyles.AllowThousands)
    End Function
End Class
