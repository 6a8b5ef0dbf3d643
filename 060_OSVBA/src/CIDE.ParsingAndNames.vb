' Turns script files into parsed files for compilation and answers the parser's questions about
' names, argument types and constants. Most of those answers come from the editor's tables or from
' the loaded compilers. ParseDLL drives the parse: it passes GetArgType, GetVBAArgType,
' IsNETConstant and the keyword checks as callbacks, writes each parsed file to a Temp folder and
' records its line table in moHashNameLineTable. Listeners are notified from the highest priority
' down to the lowest, after delegates update or scripts change. The name helpers encode any text
' as a script identifier and decode it again. Most methods catch exceptions through the
' native-exception filter and log them; when the filter accepts one, a function falls through and
' returns its type's default (Nothing or False).
Option Strict On
Option Explicit On
Imports System.IO
Imports EldeLin.modNotification
Imports OSEditor
Imports OSEditor.modMain
Imports AlbeRo
Imports EldeLin.modMain
Imports System.Collections.Generic
Imports EldeLin
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.modAppUtils
Imports System.Runtime.InteropServices
Imports EldeLin.modOTError
Imports System.Text.RegularExpressions

Partial Class CIDE

#Region "Compile Notification Delegates"

#End Region

#Region "Script Loading"


    ''' <summary>
    ''' Returns only the folder names, not full paths, of the subfolders of sPath that
    ''' IsReservedDirectory does not exclude, in the order Directory.GetDirectories gives them.
    ''' </summary>
    Public Shared Function GetUserProjects(ByVal sPath As String) As List(Of String)
        Dim sMethodError As String = String.Empty
        Try
            Dim asDirectoryPath() As String
            Dim sDirectoryName As String
            Dim nIndex As Integer

            Dim oList As New List(Of String)

            asDirectoryPath = Directory.GetDirectories(sPath)

            For nIndex = 0 To asDirectoryPath.Length - 1
                If Not IsReservedDirectory(sPath, asDirectoryPath(nIndex)) Then
                    sDirectoryName = Path.GetFileName(asDirectoryPath(nIndex))
                    oList.Add(sDirectoryName)
                End If
            Next

            Return oList

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

#End Region

#Region "Compile Script into DLL Files"
    ''' <summary>
    ''' Parses each script in asPaths and returns in asParsedPaths only the temp copies that parsed
    ''' cleanly; nParsedPathCount is not reset, so writes start at the count the caller passes in.
    ''' Every failure is shown, appended to sErrorLog and sets bHasAnyFailure, and later files are
    ''' still parsed.
    ''' </summary>
    Private Sub ParseDLL(ByVal bLinkToCustom As Boolean, ByVal asPaths() As String, ByRef asParsedPaths() As String, ByRef nParsedPathCount As Integer, ByRef sErrorLog As String, ByRef bHasAnyFailure As Boolean)
        ' Sized for the worst case of every file succeeding; trimmed to the real count after the
        ' loop.
        ReDim asParsedPaths(asPaths.Length - 1)
        Dim asTempName As String
        Dim aoLineHashTable As SortedList(Of Integer, Integer)
        Dim amlPath As String
        Dim asTempPath As String
        Dim asScriptFileData As String
        Dim asFileName As String
        Dim asParsingError As String = Nothing
        Dim nVBAIndex As Integer
        Dim abFailure As Boolean
        Dim asLocalError As String
        Dim asInvalidFileNames As String = Nothing

        For nVBAIndex = 0 To asPaths.Length - 1

            asScriptFileData = CFile.Load(asPaths(nVBAIndex))
            asTempName = Path.GetFileName(asPaths(nVBAIndex))

            ' Only the base name is checked, so a name rejected here is reported at the end
            ' instead of being parsed.
            If IsValidFileName(Path.GetFileNameWithoutExtension(asPaths(nVBAIndex))) Then
                ' The callbacks let the parser resolve calls, constants and keywords through this
                ' class. Or-ing keeps abFailure set once this file fails, and it is cleared below
                ' before the next file.
                abFailure = abFailure Or Not ParseScript(asScriptFileData, asPaths(nVBAIndex), amlPath, bLinkToCustom, asParsingError, aoLineHashTable, AddressOf Editor.TextEditorControl.GetOtherName, AddressOf GetArgType, AddressOf GetVBAArgType, AddressOf IsNETConstant, AddressOf Editor.TextEditorControl.IsValidDotNetKeyWord, AddressOf IsOmniLanguageKeyword)

                ' The parsed text is written even when parsing failed, under the same file name in
                ' the Temp folder.
                asTempPath = UserAppPath & "\VBA\Temp\" & asTempName
                CFile.Save(asTempPath, amlPath)

                ' The line table is keyed by file name only, so a later file with the same name
                ' replaces the earlier entry; it is stored for failed files too.
                If moHashNameLineTable.ContainsKey(asTempName) Then
                    moHashNameLineTable.Item(asTempName) = aoLineHashTable
                Else
                    moHashNameLineTable.Add(asTempName, aoLineHashTable)
                End If

                If abFailure Then
                    asLocalError = FormParsingErrors(asParsingError, asTempName)
                    mfrmIDE.ShowBuildMessage(asLocalError, True)
                    sErrorLog = sErrorLog & asLocalError
                    ' Reset so the next file's result is judged on its own.
                    abFailure = False
                    bHasAnyFailure = True
                Else
                    asParsedPaths(nParsedPathCount) = asTempPath
                    nParsedPathCount += 1
                End If
            Else
                asInvalidFileNames &= asTempName & "; "
                Log(asPaths(nVBAIndex) & " is invalid script file name, so it is not compiled")
            End If
        Next

        ' The list always ends in "; ", so a length above 2 means at least one name was collected,
        ' and those two characters are cut off before it is shown.
        If asInvalidFileNames IsNot Nothing AndAlso asInvalidFileNames.Length > 2 Then
            asInvalidFileNames = asInvalidFileNames.Substring(0, asInvalidFileNames.Length - 2)
            MessageBox.Show(TL($"These files '{asInvalidFileNames}' have invalid file names and are not compiled"), "Files Not Compiled", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        ' With no successful file the bound is -1, which leaves an empty array rather than
        ' failing.
        ReDim Preserve asParsedPaths(nParsedPathCount - 1)
    End Sub

    ''' <summary>
    ''' oType is cleared before the editor's constant lookup fills it, and the lookup's answer is
    ''' returned as is.
    ''' </summary>
    Public Function IsNETConstant(ByVal sToken As String, ByRef oType As Type) As Boolean
        Dim sMethodError As String = String.Empty
        Try
            oType = Nothing
            Return Editor.TextEditorControl.IsValidConstant(sToken, oType)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Finds the first editor signature of sFuncName with exactly nNumArgs parameters whose types
    ''' agree with every known argument type; a Nothing entry in aoArgTypes counts as unknown and
    ''' matches any type. For example, with arguments (Nothing, Integer), a signature (String,
    ''' Integer) matches but (String, Double) does not.
    ''' </summary>
    Public Function GetArgType(ByVal sScriptPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
        Dim sMethodError As String = String.Empty
        Try
            Dim aoSignatures() As Editor.CMethodSignature
            If Not Editor.TextEditorControl.GetSignatures(sFuncName, aoSignatures) Then Return False

            ' Set as soon as the name has any signature, even if no overload matches, so callers
            ' can tell "unknown name" from "wrong arguments".
            bFoundMethod = True
            Dim bMatch As Boolean
            Dim nIndex As Integer
            Dim nLoop As Integer
            For nIndex = 0 To aoSignatures.Length - 1
                If aoSignatures(nIndex).ParamTypes.Length = nNumArgs Then
                    bMatch = True
                    For nLoop = 0 To aoSignatures(nIndex).ParamTypes.Length - 1
                        ' Types are compared by reference, so a derived or convertible type does
                        ' not count as a match. aoArgTypes must hold at least nNumArgs entries.
                        bMatch = bMatch AndAlso (aoArgTypes(nLoop) Is Nothing OrElse aoArgTypes(nLoop) Is aoSignatures(nIndex).ParamTypes(nLoop))
                    Next
                    If bMatch Then
                        ' The caller's array is replaced by the signature's own array, which also
                        ' fills in the unknown entries.
                        aoArgTypes = aoSignatures(nIndex).ParamTypes
                        oReturnType = aoSignatures(nIndex).ReturnType
                        Return True
                    End If
                End If
            Next
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' A token counts as a keyword exactly when the editor holds method signatures for it.
    ''' </summary>
    Public Function IsOmniLanguageKeyword(ByVal sToken As String) As Boolean
        Dim sMethodError As String = String.Empty
        Try
            Dim aoSignatures() As Editor.CMethodSignature
            If Editor.TextEditorControl.GetSignatures(sToken, aoSignatures) Then Return True
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Resolves a call to another user script in order: a script file of that name, then the global
    ''' compiler, then, when bLinkToCustom is set, every loaded compiler. It stops at the first that
    ''' reports the method found.
    ''' </summary>
    Public Function GetVBAArgType(ByVal sScriptPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoArgTypes() As Type, ByRef oReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
        Dim sMethodError As String = String.Empty
        Try
            Dim asScriptPath As String

            bFoundMethod = False
            ' Scripts in the global folder look for the callee in the indicator script folder;
            ' other scripts look in their own folder.
            If IsGlobalDirectory(Path.GetDirectoryName(sScriptPath)) Then
                asScriptPath = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicator, "") & "\" & sFuncName & VBA_EXTENSION
            Else
                asScriptPath = Path.GetDirectoryName(sScriptPath) & "\" & sFuncName & VBA_EXTENSION
            End If

            ' A callee found as a file is typed without reading it: every argument is Single and
            ' the return is a Single array. For 3 arguments, aoArgTypes becomes {Single, Single,
            ' Single}.
            If File.Exists(asScriptPath) Then
                ReDim aoArgTypes(nNumArgs - 1)
                For nIndex As Integer = 0 To nNumArgs - 1
                    aoArgTypes(nIndex) = GetType(Single)
                Next
                oReturnType = GetType(Single())
                bFoundMethod = True
                Return True
            End If

            ' The global compiler is keyed by the same ScriptNameFix encoding used for namespace
            ' names, and methods are looked up with MODULEPREFIX in front of the function name.
            Dim bFound As Boolean = mcolVBCompilers.Item(ScriptNameFix(AppName() & "_tmpVBA" & AppName() & "_Global")).MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)

            ' Once a compiler reports the name, its answer is final even when the argument types
            ' did not match, and no further compilers are asked.
            If bFoundMethod Then Return bFound
            If bLinkToCustom Then
                For Each oVBLanguageParser As CVBCompiler In mcolVBCompilers.Values
                    bFound = oVBLanguageParser.MethodInfoFromAssembly(MODULEPREFIX & sFuncName, sFuncName, nNumArgs, aoArgTypes, oReturnType, bFoundMethod)
                    If bFoundMethod Then Return bFound
                Next
            End If

            ' Nothing found anywhere: the caller gets an empty type list and no return type.
            ReDim aoArgTypes(-1)
            oReturnType = Nothing
            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function


    ''' <summary>
    ''' Prefixes every line of a multi-line parser error with the file name. The last split element
    ''' is skipped because the error text is expected to end with a newline. For example, "A" &amp;
    ''' vbNewLine &amp; "B" &amp; vbNewLine splits into three parts and gives two lines, each
    ''' starting "FileName: x.vba; ". Text with no newline is returned unchanged.
    ''' </summary>
    Private Function FormParsingErrors(ByVal sPerror As String, ByVal sFileName As String) As String
        Dim asLineArr() As String
        Dim nIndex As Integer
        Dim sParsingError As String = Nothing

        asLineArr = Split(sPerror, vbNewLine)

        If asLineArr.Length <= 1 Then
            sParsingError = sPerror
        Else
            For nIndex = 0 To asLineArr.Length - 2
                sParsingError &= "FileName: " & sFileName
                sParsingError &= "; " & asLineArr(nIndex).Trim & vbNewLine
            Next
        End If

        Return sParsingError
    End Function


#End Region

#Region "Delegate Notification"


    ''' <summary>
    ''' Every compile notification rebuilds its delegates first, and only then are listeners told,
    ''' so a listener never sees delegates that are only partly updated.
    ''' </summary>
    Public Sub UpdateDelegates(ByVal nCompileType As enuVBACompileProject)
        Dim oTemplate As IOTVBAScriptNotify
        Dim nNotifyPriority As enumNotifyPriority
        Dim sMethodError As String = String.Empty

        Try
            goProcess.ProcessMajor = "Updating Delegates"
            For Each oCompileNotification As ICompileNotification In mcolCompileNotification.Values
                oCompileNotification.UpdateDelegate(nCompileType)
            Next
            goProcess.ProcessMajor = ""

            ' Counts down with Step -1, so enuHighest1 must have the larger numeric value. Each
            ' listener is called once, in its priority's pass, and listeners with a priority
            ' outside this range are never called.
            For nNotifyPriority = enumNotifyPriority.enuHighest1 To enumNotifyPriority.enuLowest Step CType(-1, enumNotifyPriority)
                For Each oTemplate In mcolNotify.Values
                    If oTemplate.VBAScriptNotifyPriority = nNotifyPriority Then oTemplate.DelegatesUpdated(nCompileType)
                Next
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Sub

    ''' <summary>
    ''' Tells listeners about every script, with parallel arrays of script types and program IDs.
    ''' When no scripts exist, nobody is notified.
    ''' </summary>
    Private Sub NotifyAllChanges()
        Dim oTemplate As IOTVBAScriptNotify

        Dim nNotifyPriority As enumNotifyPriority
        Dim asGlobalScripts() As String = GetScriptFiles(enumVBAScriptType.enuAny)
        If asGlobalScripts.Length > 0 Then
            Dim ananScriptTypes(asGlobalScripts.Length - 1) As enumVBAScriptType
            Dim asProjectNames(asGlobalScripts.Length - 1) As String
            For nIndex As Integer = 0 To asGlobalScripts.Length - 1
                ananScriptTypes(nIndex) = DetermineScriptType(asGlobalScripts(nIndex))
                asProjectNames(nIndex) = GetVBAProgID(asGlobalScripts(nIndex), ananScriptTypes(nIndex))
            Next

            ' Two full passes: every listener receives VBAScriptChanged before any listener
            ' receives the final call.
            For nNotifyPriority = enumNotifyPriority.enuHighest1 To enumNotifyPriority.enuLowest Step CType(-1, enumNotifyPriority)
                For Each oTemplate In mcolNotify.Values
                    If oTemplate.VBAScriptNotifyPriority = nNotifyPriority Then oTemplate.VBAScriptChanged(ananScriptTypes, asProjectNames)
                Next
            Next

            For nNotifyPriority = enumNotifyPriority.enuHighest1 To enumNotifyPriority.enuLowest Step CType(-1, enumNotifyPriority)
                For Each oTemplate In mcolNotify.Values
                    If oTemplate.VBAScriptNotifyPriority = nNotifyPriority Then oTemplate.VBAScriptChangedFinalCall()
                Next
            Next
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Keyed by namespace name, so adding a compiler with an existing name replaces the old one.
    ''' </summary>
    Friend Overloads Sub AddVBCompiler(ByVal oVBCompiler As CVBCompiler)
        mcolVBCompilers.Item(oVBCompiler.NameSpaceName) = oVBCompiler
    End Sub


    ''' <summary>
    ''' Runs the file-replacement utility on the stop, indicator and MyProject script folders. Each
    ''' folder uses its own version key in the same settings file, so each folder's replacement is
    ''' tracked on its own.
    ''' </summary>
    Friend Overloads Shared Sub UpdateDalrizaScripts()
        Dim asDirectory As String
        Dim oUpdate As New CUtility

        asDirectory = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuStop, "") & "\"
        oUpdate.ReplaceFiles(asDirectory, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath & "\\OmniScanRT.otd", "INI", "StopsVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage Stops Scripts:"), TL("Replaced Scripts"), False)

        asDirectory = UserAppPath & VBA_DIRECTORY & GetScriptDirectory(enumVBAScriptType.enuIndicator, "") & "\"
        oUpdate.ReplaceFiles(asDirectory, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath & "\\OmniScanRT.otd", "INI", "IndicatorsVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage Indicators Scripts:"), TL("Replaced Scripts"), False)

        asDirectory = UserAppPath & "\VBA\MyProject\"
        oUpdate.ReplaceFiles(asDirectory, "ReplacedScriptFiles", VBA_EXTENSION, UserAppPath & "\\OmniScanRT.otd", "INI", "DemoVersion", TL("Dalriza has made some important improvements to the installed OmniLanguage MyProject Scripts:"), TL("Replaced Scripts"), False)

    End Sub

#Region "Script name from and validation"
    ''' <summary>
    ''' Encodes the text as an identifier, then passes it through the reserved-name check.
    ''' </summary>
    Public Shared Function MakeValidVBAFileName(ByVal sString As String) As String
        Dim sMethodError As String = String.Empty

        Try
            Return (CheckReservedFileName(MakeValidUniqueVBAIdentifier(sString)))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' The result always starts with "_", which RestoreFromUniqueVBAIdentifier uses as its marker.
    ''' Letters and digits are kept, "_" is doubled, and any other character becomes "_" plus its
    ''' decimal code plus "_". For example, "a_b c" becomes "_a__b_32_c", and an empty string
    ''' becomes "_".
    ''' </summary>
    Public Shared Function MakeValidUniqueVBAIdentifier(ByVal sString As String) As String
        Dim sMethodError As String = String.Empty

        Try
            Dim achString() As Char
            Dim nIndex As Integer

            achString = sString.ToCharArray
            MakeValidUniqueVBAIdentifier = "_"
            For nIndex = 0 To sString.Length - 1
                If Char.IsLetterOrDigit(achString(nIndex)) Then
                    MakeValidUniqueVBAIdentifier &= achString(nIndex)
                ElseIf achString(nIndex) = "_"c Then
                    MakeValidUniqueVBAIdentifier &= "__"
                Else
                    MakeValidUniqueVBAIdentifier &= "_" & AscW(achString(nIndex)).ToString & "_"
                End If
            Next
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Reverses MakeValidUniqueVBAIdentifier with a three-state scan that starts after the leading
    ''' "_". A text that does not start with "_", or breaks the pattern, is returned unchanged.
    ''' Tracing "_a__b_32_c": "a" is kept, "__" gives "_", "b" is kept, "_32_" gives ChrW(32), which
    ''' is a space, and "c" is kept, so the result is "a_b c".
    ''' </summary>
    Public Shared Function RestoreFromUniqueVBAIdentifier(ByVal sString As String) As String
        Dim sMethodError As String = String.Empty

        Try
            Dim achString() As Char
            Dim nIndex As Integer
            Dim ceState As enuVBAIdentifierState = enuVBAIdentifierState.enuNone
            Dim sCharCode As String = Nothing
            Dim sReturn As String

            If sString.Length = 0 Then Return ""
            If sString.Chars(0) <> "_"c Then Return sString

            achString = sString.ToCharArray
            sReturn = ""
            For nIndex = 1 To sString.Length - 1
                Select Case ceState
                    Case enuVBAIdentifierState.enuNone
                        If Char.IsLetterOrDigit(achString(nIndex)) Then
                            sReturn &= achString(nIndex)
                        ElseIf achString(nIndex) = "_"c Then
                            ceState = enuVBAIdentifierState.enuUnderscore
                        Else
                            Return sString
                        End If
                    Case enuVBAIdentifierState.enuUnderscore
                        If achString(nIndex) = "_"c Then
                            sReturn &= "_"
                            ceState = enuVBAIdentifierState.enuNone
                        ElseIf Char.IsDigit(achString(nIndex)) Then
                            sCharCode &= achString(nIndex)
                            ceState = enuVBAIdentifierState.enuCharCode
                        Else
                            Return sString
                        End If
                    Case enuVBAIdentifierState.enuCharCode
                        If achString(nIndex) = "_"c Then
                            ' The collected digits are turned back into the character with that
                            ' code, and the buffer is cleared for the next code.
                            sReturn &= ChrW(Integer.Parse(sCharCode))
                            sCharCode = ""
                            ceState = enuVBAIdentifierState.enuNone
                        ElseIf Char.IsDigit(achString(nIndex)) Then
                            sCharCode &= achString(nIndex)
                        End If
                    Case Else
                        Return sString
                End Select
            Next

            Return sReturn
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

#End Region

#Region "Name Rules check"

    ''' <summary>
    ''' The trimmed name must start with an ASCII letter; after that, \w allows letters, digits and
    ''' underscores, including Unicode letters.
    ''' </summary>
    Public Shared Function IsValidNETName(ByVal sName As String) As Boolean
        Dim sMethodError As String = String.Empty

        Try
            Dim regexObj As Regex
            Dim sPattern As String

            sPattern = "^[a-zA-Z]\w*$"

            regexObj = New Regex(sPattern, RegexOptions.IgnoreCase)
            Return regexObj.IsMatch(sName.Trim)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Keywords are rejected before any change to the name. Every "I" and "i" is then removed
    ''' before the pattern check, so "Index" is tested as "ndex" and passes, while "II" becomes
    ''' empty and fails.
    ''' </summary>
    Public Shared Function IsValidFileName(ByVal sName As String) As Boolean
        Dim sMethodError As String = String.Empty

        Try
            Dim regexObj As Regex
            Dim sPattern As String

            'if the name is a reserved keyword, return false
            If IsDalrizaKeyword(sName) Then Return False

            sName = sName.Replace("I", "")
            sName = sName.Replace("i", "")
            sPattern = "^[_a-z][a-z0-9_]*$"
            regexObj = New Regex(sPattern, RegexOptions.IgnoreCase)
            Return regexObj.IsMatch(sName.Trim)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Defers entirely to the editor's keyword list.
    ''' </summary>
    Public Shared Function IsDalrizaKeyword(ByVal sName As String) As Boolean
        Dim sMethodError As String = String.Empty

        Try
            'if it is a keyword, return true
            If Editor.TextEditorControl.IsValidKeyWord(sName) Then Return True

            Return False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Same as the two-argument form with underscore doubling switched on.
    ''' </summary>
    Public Shared Function ScriptNameFix(ByVal sString As String) As String
        Dim sMethodError As String = String.Empty

        Try
            Return ScriptNameFix(sString, True)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

    ''' <summary>
    ''' Doubles existing underscores when asked, turns each character other than a letter, digit or
    ''' "_" into "_", and puts "_" in front of a leading digit. For example, "1a_b.c" becomes
    ''' "_1a__b_c". Doubling first keeps an original "_" apart from one produced by replacement.
    ''' </summary>
    Public Shared Function ScriptNameFix(ByVal sString As String, ByVal bUnderscoreReplace As Boolean) As String
        Dim sMethodError As String = String.Empty

        Try
            If sString Is Nothing OrElse sString.Length = 0 Then Return sString
            If bUnderscoreReplace Then sString = sString.Replace("_", "__")
            sString = Regex.Replace(sString, "[^A-Z_0-9]{1}", "_", RegexOptions.IgnoreCase)
            Return Regex.Replace(sString, "^([0-9])", "_$&", RegexOptions.IgnoreCase)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMethodError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMethodError, False)
        End Try
    End Function

#End Region

End Class
