' Manages script files on disk and their build outputs. It clears compiled .dll and .pdb files and
' script files from a folder, keeping any DLL that a compiler reports as in use. It also makes
' unique temporary script names, and maps a script type to a procedure declaration, return type
' and record range before handing a script to CParser.Parse. Saving, locating and deleting a
' script all build the same path: UserAppPath & VBA_DIRECTORY & script directory & "\" & file
' name, adding VBA_EXTENSION when missing. Deletes also remove the parsed counterpart, and the
' instance DeleteScript then notifies subscribers by priority.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports OSIndicators
Imports EldeLin
Imports OSEditor
Imports AlbeRo
Imports OSUtility
Imports OSLanguage
Imports System.IO

Partial Public Class CIDE
    Implements IDisposable, EldeLin.ICIDE

    '*********************************************************************
    'CLEANUP FOLDER - Delete all _modXXX.vb and _modXXX.txt files.
    '*********************************************************************
    'Added on 7/13/11
    Public Shared Sub DeleteAllVBAFiles(ByVal sPath As String, ByVal sFilter As String, ByVal bDeletteStatsFile As Boolean, ByVal colVBCompilers As SortedList(Of String, CVBCompiler))
        ' FilterNativeException fills sMsg while the exception filter runs, so the logged text
        ' carries native info. Exceptions the filter rejects propagate to the caller.
        Dim sMsg As String = String.Empty
        Try

            ' The stats file is removed only on request, and UpdateVersion runs only when a stats
            ' file actually existed and was deleted.
            If bDeletteStatsFile Then
                'Delete the stats file if we can and update the cache version.
                If File.Exists(msStatsFile) Then
                    File.Delete(msStatsFile)
                    UpdateVersion()
                End If
            End If

            ' Compiled .dll and .pdb files are checked against every compiler so that a DLL still
            ' in use survives. Script files get Nothing, so they are deleted without any in-use
            ' check.
            DeleteAllFilesWithExtension(sPath, sFilter, ".dll", colVBCompilers)
            DeleteAllFilesWithExtension(sPath, sFilter, ".pdb", colVBCompilers)
            DeleteAllFilesWithExtension(sPath, sFilter, VBA_EXTENSION, Nothing)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every file in sPath matching sFilter &amp; sExtension (e.g. sFilter "_mod*" with
    ''' ".dll" gives "_mod*.dll"). A file is skipped when any compiler reports it in use. Only
    ''' UnauthorizedAccessException is swallowed, so other IO errors end the loop and reach the
    ''' caller's handler.
    ''' </summary>
    <DebuggerStepThrough()> Private Shared Sub DeleteAllFilesWithExtension(ByVal sPath As String, ByVal sFilter As String, ByVal sExtension As String, ByVal colVBCompilers As SortedList(Of String, CVBCompiler))

        Dim di As New System.IO.DirectoryInfo(sPath)
        Dim aryFi As System.IO.FileInfo() = di.GetFiles(sFilter & sExtension)

        For n As Integer = 0 To aryFi.Length - 1

            ' A three-letter extension pattern in GetFiles can also match longer extensions such
            ' as ".dllx". The exact case-insensitive compare keeps only files whose extension
            ' equals sExtension.
            If StrComp(Path.GetExtension(aryFi(n).FullName), sExtension, CompareMethod.Text) <> 0 Then
                Continue For 'Failsafe only (coz of bug in GetFiles('*.dll')
            End If
            Dim bCanDelete As Boolean = True

            If colVBCompilers IsNot Nothing Then
                ' Every compiler is asked even after one has claimed the file. A single True is
                ' enough to keep it.
                For Each vbCompiler As CVBCompiler In colVBCompilers.Values
                    If vbCompiler.DLLInUse(aryFi(n).FullName) Then bCanDelete = False
                Next
            End If

            ' A file locked by another process raises an IOException, which is not caught here and
            ' stops the remaining deletions.
            Try
                If bCanDelete Then
                    aryFi(n).Delete()
                End If
            Catch ex As UnauthorizedAccessException
                'Skip unauthorized
            End Try
        Next
    End Sub

    '*********************************************************************
    'Get new VBA file name.
    '*********************************************************************
    Public Shared Function VBATempFileName(ByVal sPath As String, ByVal sFileName As String, ByVal sExtension As String, ByRef sProjectName As String) As String
        ' On a caught exception, the function logs and returns Nothing.
        Dim sMsg As String = String.Empty
        Try


            ' The Static counter is shared by all calls and never resets, so names keep rising
            ' across calls as well as past existing files.
            Static iVBAFileName As Integer = 1
            Dim sName As String

            ' The ByRef sProjectName hands back the name with all spaces removed, which is also
            ' the root of the generated file name.
            sProjectName = Replace(sFileName, " ", "")

            ' A trailing backslash is added so that the path and name concatenate correctly.
            If sPath.EndsWith("\") = False Then
                sPath &= "\"
            End If

            ' Tries names until one does not exist. For example, with sPath "C:\T", "My Script",
            ' ".vb" and the counter at 1: if "C:\T\MyScript_1.vb" exists, it tries "_2"; when "_2"
            ' is free it returns that name and the counter is left at 3.
            Do
                sName = sProjectName & "_" & iVBAFileName.ToString & sExtension
                iVBAFileName += 1
            Loop While IO.File.Exists(sPath & sName)
            Return sPath & sName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Yields the same space-stripped root that VBATempFileName builds its names from.
    ''' </summary>
    Private Shared Function VBATempFileNameRoot(ByVal sFileName As String) As String
        Return Replace(sFileName, " ", "")
    End Function

    '******************************************
    'Parse a VBA Script
    '******************************************
    Friend Shared Function ParseScript(ByVal sScript As String, _
                                   ByVal sPath As String, _
                                   ByRef sCode As String, _
                                   ByVal bLinkToCustom As Boolean, _
                                   ByRef sError As String, _
                                   ByRef colLineNumbers As SortedList(Of Integer, Integer), _
                                   ByVal delGetRealName As AlbeRo.CParser.DelegateTranslateFunctionName, _
                                   ByVal delArgType As AlbeRo.CParser.DelegateGetArgType, _
                                   ByVal delVBAArgType As AlbeRo.CParser.DelegateGetArgType, _
                                   ByVal delIsNETConstant As AlbeRo.CParser.DelegateIsNETConstant, _
                                   ByVal delIsNETKeyword As AlbeRo.CParser.DelegateIsKeyWord, _
                                   ByVal delIsOmniLanguageKeyword As AlbeRo.CParser.DelegateIsKeyWord) As Boolean

        ' Turns a script into code through CParser.Parse, using the procedure shape from
        ' GetProcInfo. Returns False with sError set on any failure, and sCode holds the result on
        ' success.
        Dim oParser As New AlbeRo.CParser
        Dim cStatus As New AlbeRo.CParseStatus
        Dim sName As String
        Dim sProcDeclaration As String = ""
        Dim sParamID As String = ""
        Dim oReturnType As Type
        Dim sPlotFlag As String = ""
        Dim bDozLines As Boolean
        Dim nScriptType As enumVBAScriptType
        sError = ""

        ' The list is replaced before any early return, so a native script or a failure still
        ' leaves the caller an empty list, not a stale one.
        colLineNumbers = New SortedList(Of Integer, Integer)

        ' With Multiline, a '#NATIVE marker on any line, after optional whitespace and in any
        ' case, makes the script pass through unchanged without parsing.
        If Regex.IsMatch(sScript, "^\s*'#NATIVE", RegexOptions.IgnoreCase Or RegexOptions.Multiline) Then
            sCode = sScript
            Return True
        End If

        sCode = "" 'Clear out the string

        ' The file name without extension becomes the procedure name and, after MODULEPREFIX, the
        ' module name.
        sName = IO.Path.GetFileNameWithoutExtension(sPath)

        nScriptType = DetermineScriptType(sPath)

        ' bDozLines is False for technical-formula and named-formula types and True for every
        ' other type. It is forwarded to the parser unchanged.
        bDozLines = Not (nScriptType = enumVBAScriptType.enuTechFormula _
                         Or nScriptType = enumVBAScriptType.enuNamedFormulas _
                         Or nScriptType = enumVBAScriptType.enuNamedFormulaMarketState _
                         Or nScriptType = enumVBAScriptType.enuNamedFormulaTradeFiltering _
                         Or nScriptType = enumVBAScriptType.enuNamedFormulaTradeRanking _
                         Or nScriptType = enumVBAScriptType.enuTechFormula)

        ' GetProcInfo fills the declaration, parameter ID, return type and plot flag, or sets
        ' sError and fails for unsupported types.
        If GetProcInfo(nScriptType, sPath, sName, sProcDeclaration, sParamID, oReturnType, sError, sPlotFlag) = False Then Return False

        Dim sMainStart As String
        Dim sMainEnd As String

        ' These strings are passed to the parser as the start and end expressions of the main
        ' record range. Stops run from Signal.EntryRecord - 1 to Signal.ExitRecord, filters and
        ' similar types run StartRec..EndRec, float functions run StartRec..NumRec-1, and all
        ' other types run from 0 to NumRec-1.
        If nScriptType = enumVBAScriptType.enuStop Then
            sMainStart = "Signal.EntryRecord - 1"
            sMainEnd = "Signal.ExitRecord + 1 - 1"
        ElseIf nScriptType = enumVBAScriptType.enuFilter _
            OrElse nScriptType = enumVBAScriptType.enuThrottle _
            OrElse nScriptType = enumVBAScriptType.enuTechFormula _
            OrElse nScriptType = enumVBAScriptType.enuInternalIndicator _
            OrElse nScriptType = enumVBAScriptType.enuQuickIndicator _
            OrElse nScriptType = enumVBAScriptType.enuBoolFunc Then
            sMainStart = "StartRec"
            sMainEnd = "EndRec"
        ElseIf nScriptType = enumVBAScriptType.enuFloatFunc Then
            sMainStart = "StartRec"
            sMainEnd = "NumRec-1"
        Else
            sMainStart = "0"
            sMainEnd = "NumRec-1"
        End If

        Try
            ' A non-empty plot flag becomes the True argument after sPlotFlag. cStatus collects
            ' parse errors and colLineNumbers is filled by the parser.
            sCode = CParser.Parse(MODULEPREFIX & sName, _
                                  sPath, _
                                  sScript, _
                                  sMainStart, _
                                  sMainEnd, _
                                  bLinkToCustom, _
                                  sProcDeclaration, _
                                  sName, _
                                  sParamID, _
                                  sPlotFlag, _
                                  bDozLines, _
                                  oReturnType, _
                                  sPlotFlag.Length > 0, _
                                  cStatus, colLineNumbers, _
                                  delGetRealName, _
                                  delArgType, _
                                  delVBAArgType, _
                                  delIsNETConstant, _
                                  delIsNETKeyword, _
                                  delIsOmniLanguageKeyword)
        Catch ex As Exception
            ' The whole script is logged next to the exception so the failing input can be
            ' reproduced. The message is appended to sError rather than replacing it.
            Log("CParser.Parse (" & sName & "): " & ex.Message)
            Log("=== Script parsed:" & vbNewLine & sScript & vbNewLine & "=== end script")
            LogError(New System.ApplicationException("Parsing errors: " & sName, ex), Err.Number, Err.Description, True, True)
            sError &= TL("Internal compiler error: " & ex.Message) & vbNewLine
            Return False
        End Try

        ' The parser can finish without throwing yet report failure through cStatus. Its message
        ' then replaces sError.
        If cStatus.bOK = False Then
            sError = cStatus.sErrorMsg
            Return False
        End If

        Return True
    End Function

    Public Shared Function GetProcInfo(ByVal nScriptType As enumVBAScriptType, _
                                           ByVal sPath As String, _
                                           ByVal sFileName As String, _
                                           ByRef sProcDeclaration As String, _
                                           ByRef sParamID As String, _
                                           ByRef oReturnType As Type, _
                                           ByRef sError As String, _
                                           ByRef sPlotFlag As String) As Boolean
        ' Chooses the helper that supplies the procedure shape for each script type, with several
        ' types sharing the Bool, Float or Indicator helpers. It returns False on unsupported
        ' types or a caught exception.
        Dim sMsg As String = String.Empty
        Try

            Select Case nScriptType

                Case enumVBAScriptType.enuIndicator
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuStop
                    CVBAStop.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuSystem
                    CVBASystem.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                    'BOOLEAN 
                Case enumVBAScriptType.enuBoolFunc, _
                    enumVBAScriptType.enuTradeScopeBool, _
                    enumVBAScriptType.enuAlertFunc, _
                    enumVBAScriptType.enuITSFilter, _
                    enumVBAScriptType.enuITSMarketState
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                    'SINGLE
                Case enumVBAScriptType.enuFloatFunc, enumVBAScriptType.enuTradeScopeFloat, enumVBAScriptType.enuITSRank
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuSWMarketState
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuSetupFunc
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuFilter
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuThrottle
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuQuickIndicator
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuInternalIndicator
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuDynamicTrendFunc
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuOptionTarget
                    CVBAFuncFloat.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuColorChartsFunc
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                    'Technical indicator formulas
                Case enumVBAScriptType.enuTechFormula
                    ' The technical-formula helper takes no plot flag, so sPlotFlag keeps whatever
                    ' value the caller passed in (empty from ParseScript).
                    CVBATechnicalFormula.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType)
                    'Added 4/9/09
                Case enumVBAScriptType.enuTradePlans
                    CVBAFuncBool.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuDSSSignalRankFunc
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)

                Case enumVBAScriptType.enuDSSMarketFilterFunc
                    CVBAIndicator.GetProcInfo(sFileName, sProcDeclaration, sParamID, oReturnType, sPlotFlag)


                Case enumVBAScriptType.enuNamedFormulas, _
                    enumVBAScriptType.enuNamedFormulaMarketState, _
                    enumVBAScriptType.enuNamedFormulaTradeFiltering

                    ' The placeholder is replaced by the file name, e.g. "Trend" gives "Public
                    ' Function Trend() As Boolean()". sPlotFlag is left untouched.
                    sProcDeclaration = "Public Function _NamedFormula() As Boolean()".Replace("_NamedFormula", sFileName)
                    sParamID = ""
                    oReturnType = GetType(Boolean())

                Case enumVBAScriptType.enuNamedFormulaTradeRanking

                    ' Trade-ranking formulas differ from the other named formulas only in
                    ' returning a Single array.
                    sProcDeclaration = "Public Function _NamedFormula() As Single()".Replace("_NamedFormula", sFileName)
                    sParamID = ""
                    oReturnType = GetType(Single())

                Case enumVBAScriptType.enuInvalid
                    sError = "Line 1, " & TL("Script type needs to be defined (e.g. #Indicator, #System, etc).") & vbNewLine
                    Return False

                Case enumVBAScriptType.enuOmniPilot
                    sError = "Line 1, " & TL("ParseScript: Script Type not implemented! (OmniPilot)") & vbNewLine
                    Return False

                Case Else
                    sError = "Line 1, " & TL("ParseScript: Script Type not implemented!") & vbNewLine
                    Return False

            End Select
            ' Reached only by the types handled above, and the caught-exception path falls through
            ' to a default False.
            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    Public Shared Function SaveScript(ByVal nType As enumVBAScriptType, _
                               ByVal sProject As String, _
                               ByVal sFileName As String, _
                               ByVal sScript As String, _
                               ByVal bOverwrite As Boolean) As String
        Dim sMsg As String = String.Empty
        Try
            ' Forwards with bForceOverwrite False, so an existing file with identical content is
            ' not rewritten.
            Return SaveScript(nType, sProject, sFileName, sScript, bOverwrite, False)


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    'Modified to track any difference.
    Public Shared Function SaveScript(ByVal nType As enumVBAScriptType, _
                               ByVal sProject As String, _
                               ByVal sFileName As String, _
                               ByVal sScript As String, _
                               ByVal bOverwrite As Boolean, _
                               ByVal bForceOverwrite As Boolean) As String
        ' Writes a script under the type/project directory and returns its full path whether or
        ' not a write happened, or Nothing on a caught exception.
        Dim sMsg As String = String.Empty
        Try

            ' IndexOf is case-sensitive and matches anywhere in the name, so "Foo" becomes "Foo" &
            ' VBA_EXTENSION, while a name that already contains either extension is left as is.
            If (sFileName.IndexOf(VBA_EXTENSION) = -1) AndAlso (sFileName.IndexOf(VBNET_EXTENSION) = -1) Then
                sFileName &= VBA_EXTENSION
            End If

            Dim sPath As String = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\"

            ' The directory is created on demand so that the first save for a new type or project
            ' succeeds.
            If Directory.Exists(sPath) = False Then
                Directory.CreateDirectory(sPath)
            End If

            sPath &= sFileName

            ' With bOverwrite, an existing file is rewritten only when forced or when its full
            ' text differs from sScript, and a missing file is always written. Without bOverwrite,
            ' only a missing file is written.
            If bOverwrite Then

                If File.Exists(sPath) Then

                    If bForceOverwrite OrElse File.ReadAllText(sPath) <> sScript Then
                        CFile.Save(sPath, sScript)
                    End If
                Else
                    CFile.Save(sPath, sScript)
                End If
            Else 'Do not overwrite.

                If Not File.Exists(sPath) Then
                    CFile.Save(sPath, sScript)
                End If
            End If

            Return sPath

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds the same path SaveScript writes to, without touching the disk.
    ''' </summary>
    Public Shared Function GetScriptFile(ByVal nType As enumVBAScriptType, ByVal sProject As String, ByVal sFileName As String) As String
        Dim sMsg As String = String.Empty
        Try
            'Ensure that if we forgot to specify an extension, we add it automatically
            If (sFileName.IndexOf(VBA_EXTENSION) = -1) AndAlso (sFileName.IndexOf(VBNET_EXTENSION) = -1) Then
                sFileName &= VBA_EXTENSION
            End If

            'Holds the file path to save the VBA file script
            Return UserAppPath & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\" & sFileName

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    Public Shared Function DeleteScript(ByVal sFileName As String, _
                                        ByVal nType As enumVBAScriptType, _
                                        ByVal sProject As String) As Boolean
        ' Returns True only if the script existed and both it and its parsed file were deleted. A
        ' missing script falls through to the default False.
        Dim sMsg As String = String.Empty
        Try

            ' Nothing or whitespace-only names are rejected before any path is built.
            If sFileName Is Nothing OrElse sFileName.Trim.Length = 0 Then
                Return False
            End If

            ' Unlike the IndexOf test in SaveScript, this appends VBA_EXTENSION only when there is
            ' no extension at all, so "a.txt" keeps ".txt".
            If Path.GetExtension(sFileName).Length = 0 Then
                sFileName &= VBA_EXTENSION
            End If

            Dim sPath As String = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(nType, sProject) & "\" & sFileName
            ' The parsed path is derived before deletion. The parsed file is removed only after
            ' the main file delete succeeds.
            Dim sParsedFilePath As String = GetRightParsedFilePath(sPath)

            If File.Exists(sPath) Then
                Try
                    File.Delete(sPath)
                    If File.Exists(sParsedFilePath) Then
                        File.Delete(sParsedFilePath)
                    End If

                    Return True

                Catch ex As Exception
                    Return False
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    Public Function DeleteScript(ByVal sFileName As String, _
                                       ByVal nType As enumVBAScriptType, _
                                       ByVal sProject As String, _
                                       ByVal bNotifySubscribers As Boolean) _
                                       As Boolean
        ' Performs the file delete, then optionally informs subscribers. No one is notified when
        ' the delete fails.
        Dim sMsg As String = String.Empty
        Try

            If DeleteScript(sFileName, nType, sProject) = False Then
                Return False
            End If

            If bNotifySubscribers Then
                Dim sProgID As String = GetVBAProgID(sFileName, nType)

                ' A script type without a prog ID has no subscribers to tell, so the delete
                ' stands as done.
                If sProgID = String.Empty Then Return True

                ' Passes run from enuHighest1 down to 0, each scanning all of mcolNotify. Every
                ' subscriber whose priority falls in that range is told once, higher priorities
                ' first, and subscribers outside the range are never told.
                Dim nPriority As enumNotifyPriority = enumNotifyPriority.enuHighest1

                Do
                    For Each iNotify As IOTVBAScriptNotify In mcolNotify.Values
                        If iNotify.VBAScriptNotifyPriority = nPriority Then
                            iNotify.VBAScriptDeleted(nType, sProgID)
                        End If
                    Next
                    nPriority -= 1
                Loop While nPriority >= 0
            End If

            Return True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

    Public Shared Sub DeleteProjectScripts(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal colExceptFiles As HashSet(Of String))
        ' Deletes the project's script files whose names start with the project name wrapped in
        ' "_" or "__", except those listed in colExceptFiles.
        Dim sMsg As String = String.Empty

        Try

            ' Three spellings are tried: the raw name, spaces turned to underscores, and
            ' ScriptNameFix. For example, project "My Proj" matches a file named
            ' "__MY_PROJ__Entry" through the underscore form.
            Dim sProjectFull As String = sProject.Replace(" ", "_")
            Dim sProjectLight As String = ScriptNameFix(sProject)
            Dim aryFiles As String() = GetScriptFilesForProject(nCompileType, sProject)

            For n As Integer = 0 To aryFiles.Length - 1
                ' Only the last path segment, the file name, is matched. The comparison is made
                ' case-insensitive by upper-casing both sides.
                Dim sParts As String() = Split(aryFiles(n), "\")
                If sParts(sParts.Length - 1).ToUpper.StartsWith("__" & sProject.ToUpper & "__") OrElse _
                    sParts(sParts.Length - 1).ToUpper.StartsWith("_" & sProject.ToUpper & "_") OrElse _
                    sParts(sParts.Length - 1).ToUpper.StartsWith("__" & sProjectFull.ToUpper & "__") OrElse _
                    sParts(sParts.Length - 1).ToUpper.StartsWith("_" & sProjectFull.ToUpper & "_") OrElse _
                    sParts(sParts.Length - 1).ToUpper.StartsWith("__" & sProjectLight.ToUpper & "__") OrElse _
                    sParts(sParts.Length - 1).ToUpper.StartsWith("_" & sProjectLight.ToUpper & "_") Then

                    ' Exceptions are matched against the full path exactly as
                    ' GetScriptFilesForProject returned it.
                    If colExceptFiles IsNot Nothing AndAlso colExceptFiles.Contains(aryFiles(n)) Then 'could be Nothing.
                        'Skip.
                    Else
                        DeleteScriptWithFullPath(aryFiles(n))
                    End If
                End If
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Sub

    Public Shared Sub DeleteProject(ByVal nCompileType As enuVBACompileProject, ByVal sProject As String)
        ' Removes the project's root directory recursively. An empty root path or a missing
        ' directory does nothing.
        Dim sMsg As String = String.Empty
        Try
            Try
                Dim sPath As String = GetProjectRootDirectory(nCompileType, sProject)
                If sPath <> String.Empty Then
                    If Directory.Exists(sPath) Then
                        Directory.Delete(sPath, True)
                    End If
                End If
            Catch ex As Exception
                ' A failed recursive delete is reported to the user with the project name and
                ' reason instead of propagating.
                Report(TL("Failed to delete %1: %2", sProject, ex.Message))
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Sub

    Public Shared Function DeleteScriptWithFullPath(ByVal sPath As String) As Boolean
        ' Works like the static DeleteScript but takes a full path, so no extension or directory
        ' is added. It returns True only when the file existed and was deleted along with any
        ' parsed counterpart.
        Dim sMsg As String = String.Empty
        Try

            If sPath Is Nothing OrElse sPath.Trim.Length = 0 Then
                Return False
            End If

            ' The parsed counterpart's path comes from the source path, so both files go together.
            Dim sParsedFilePath As String = GetRightParsedFilePath(sPath)

            If File.Exists(sPath) Then
                Try
                    File.Delete(sPath)
                    If File.Exists(sParsedFilePath) Then
                        File.Delete(sParsedFilePath)
                    End If

                    Return True

                Catch ex As Exception
                    Return False
                End Try
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try
    End Function

End Class
