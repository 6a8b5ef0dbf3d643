Option Explicit On
Option Strict On

Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports EldeLin

Partial Public Class CCommandLineArguments
    ''' <summary>The command line to be parsed</summary>
    Private msCommand As String
    ''' <summary>Names of arguments (not including switch character or data)</summary>
    Private masArguments() As String
    ''' <summary>Whether or not the argument at the same index takes string data.</summary>
    Private mabData() As Boolean
    ''' <summary>Matches of the regular expression built by Parse</summary>
    Private mcolMatches As MatchCollection

    ''' <summary>
    ''' Starts with no valid arguments; AddArgument adds them.
    ''' </summary>
    Public Sub New()
        masArguments = New String() {}
        mabData = New Boolean() {}
    End Sub

    Public Sub New(ByVal sCommand As String)
        Me.New()
        msCommand = sCommand
    End Sub

    ''' <summary>
    ''' Adds an argument to the list of valid arguments
    ''' </summary>
    ''' <param name="sArgument">The name of the argument.</param>
    ''' <param name="bData">Whether or not the command excepts string data to be specified (e.g. /path "myfile.txt"), otherwise it takes no string data (e.g. /readonly)</param>
    Public Sub AddArgument([sArgument] As String, bData As Boolean)

        Dim lOldUB As Integer
        Dim sNative As String = String.Empty

        Try
            ' Both arrays must already be allocated, and Length is the next free index. Example:
            ' with two arguments, Length is 2, both arrays become 0 To 2, and the new entry lands
            ' at index 2. The arrays grow together so that index i pairs a name with its data
            ' flag. Duplicate names are not rejected.
            lOldUB = masArguments.Length
            ReDim Preserve masArguments(0 To lOldUB)
            ReDim Preserve mabData(0 To lOldUB)
            masArguments(lOldUB) = sArgument
            mabData(lOldUB) = bData

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Sub

    ''' <summary>
    '''  Parses the command to be ready for inspection. 
    ''' </summary>
    ''' <param name="bStrict">Whether each match must start exactly where the previous one ended.</param>
    ''' <param name="sInvalid">If Parse returns FALSE and sInvalid is filled in, sInvalid contains the portion of the command line that could not be interpreted as a result of invalid syntax.</param>
    ''' <returns>Whether the command is a valid (according to the rules set by calls to AddArgument) command.
    '''                         If this function returns TRUE, then sInvalid will be set to an blank string.</returns>
    Public Function Parse(bStrict As Boolean, ByRef sInvalid As String) As Boolean

        Dim sNative As String = String.Empty

        Try
            Dim sRegex, sHasNoData As String
            Dim nArg As Integer
            sRegex = ""
            sHasNoData = ""

            ' Cleared first so that it is blank whenever Parse returns True.
            sInvalid = ""

            'Construct a regular expression that has all the command names in it, for negative 
            'lookbehind to avoid grabbing a flag that takes no data followed by a non-flag 
            'token, when it's actually a command name token not a data token. (Match grabs greedily)

            For nArg = 0 To masArguments.Length - 1
                ' Every registered name is added here, escaped, whether or not it takes data.
                ' Example: readonly and path give \s[\-/](readonly|path)\s.
                sHasNoData = sHasNoData & Regex.Escape(masArguments(nArg))

                If nArg < masArguments.Length - 1 Then
                    sHasNoData = sHasNoData & "|"
                End If
            Next
            sHasNoData = "\s[\-/](" & sHasNoData & ")\s"

            'Write a regular expression to catch all the i-th argument, and its data if applicable.
            'Generally, if a data element is at the end of the line and preceded by whitespace, the
            'regex will match it. If the data element isn't present, and the next piece of stuff isn't in
            'the form [\-/](tokenname){list_of_allowed_tokens} then that piece of stuff will become the
            'data element. Possible values for tokens that don't take data are only constrained
            'in that they may not have whitespace in them.

            For nArg = 0 To masArguments.Length - 1
                ' A data argument gets three alternatives in this order: quoted, unquoted, bare.
                ' Alternatives are tried left to right, so the data is consumed before the bare
                ' switch form can match on its own.
                If mabData(nArg) Then
                    'Match an argument with its data if it's in quotes; verbatim
                    If bStrict Then sRegex = sRegex & "\G"

                    ' Quoted data may contain spaces and may be empty, but it cannot contain
                    ' quotes or line breaks.
                    sRegex = sRegex _
                    & "[\-/]" & Regex.Escape(masArguments(nArg)) & "\s+""[^""\r\n]*""\s+" _
                    & "|" & vbTab & vbTab & "(?#Argument with data enclosed in quotes)" & vbCrLf

                    'Match an argument with its data if it's not in quotes; data limited to
                    'no whitespace, no quotes, no CRLF
                    If bStrict Then sRegex = sRegex & "\G"

                    sRegex = sRegex _
                        & "[\-/]" & Regex.Escape(masArguments(nArg)) & "\s+ ([^""\r\n\s]+)" _
                        & "\s(?<!" & sHasNoData & ")" _
                        & "\s*" & _
                        "|" & vbTab & vbTab & "(?#Argument with data, not enclosed in quotes. Data cannot contain CRLF, quote, or white space)" & vbCrLf
                End If
                    'Match an argument with no data
                    If bStrict Then sRegex = sRegex & "\G"

                ' The name must be followed by whitespace. This keeps p from matching inside
                ' /path, and keeps /readonly/myfile.txt from being read as /readonly.
                sRegex = sRegex _
                    & "[\-/]" & Regex.Escape(masArguments(nArg)) & "\s+"

                ' There is no bar after the last argument, because an empty final alternative
                ' would match at every position.
                If nArg < masArguments.Length - 1 Then sRegex = sRegex & "|"

                    ' IgnorePatternWhitespace drops the tabs, line breaks and (?#...) comments.
                    ' Regex.Escape escapes spaces and # in names, so those still match literally.
                    sRegex = sRegex & vbTab & _
                vbTab & "(?#Argument without data )" & vbCrLf

            Next

            ' The appended space gives the last token the trailing whitespace it needs. A Nothing
            ' command concatenates as a single space. Matches are stored before the checks below,
            ' so NumMatches and Match still report the partial result when Parse returns False.
            mcolMatches = Regex.Matches(msCommand & " ", sRegex, RegexOptions.IgnoreCase Or RegexOptions.IgnorePatternWhitespace)

            'Handle boundary conditions: Empty string
            If msCommand Is Nothing OrElse msCommand.Length = 0 Then
                Return True
            End If

            'Handle boundary conditions: Unconvertable bad syntax right away
            If mcolMatches.Count = 0 Then
                ' In strict mode this also covers a command that begins with unrecognised text.
                sInvalid = msCommand
                Return False
            End If

            'Handle boundary conditions: Any unmatched "leftover" tokens at end of string result in incorrect parse
            If mcolMatches(mcolMatches.Count - 1).Index + mcolMatches(mcolMatches.Count - 1).Length < msCommand.Length Then
                sInvalid = msCommand.Substring(mcolMatches(mcolMatches.Count - 1).Index + mcolMatches(mcolMatches.Count - 1).Length)
                Return False
            End If

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns TRUE if the argument "sArgument" has been found by Parse()
    ''' </summary>
    ''' <param name="sArgument">The name of the argument to check</param>
    ''' <returns>Whether the argument passed in was successfully matched</returns>
    Public Function Match(sArgument As String) As Boolean

        Dim nMatch As Integer
        Dim sNative As String = String.Empty

        Try
            If mcolMatches Is Nothing Then
                Match = False
                Return Match
            End If

            For nMatch = mcolMatches.Count - 1 To 0 Step -1
                ' Every match begins with a switch character, so only the name is checked,
                ' case-insensitively. An unregistered name finds nothing, and the function falls
                ' out of the loop returning False.
                If (Regex.IsMatch(mcolMatches(nMatch).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+", RegexOptions.IgnoreCase)) Then
                    Return True
                End If
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns TRUE if the argument "sArgument" has been found by Parse(); also returns the data with the argument name if it takes data. 
    ''' </summary>
    ''' <param name="sArgument">The name of the argument to check</param>
    ''' <param name="sData">data associated with the argument. Will be set to blank as well if the argument does not normally take data.</param>
    ''' <returns>Whether the argument passed in was successfully matched</returns>
    Public Function Match([sArgument] As String, ByRef sData As String) As Boolean

        Dim nMatch As Integer
        Dim oMatch As System.Text.RegularExpressions.Match
        Dim sNative As String = String.Empty

        Try
            'Avoid undefined variables in event that the later calls don't set it
            sData = ""

            If mcolMatches Is Nothing Then
                Match = False
                Return Match
            End If

            ' Scanning backward means a repeated switch returns the data from its last occurrence.
            For nMatch = mcolMatches.Count - 1 To 0 Step -1
                'Fetch data out with regex if it's quoted. 
                'if the data is not quoted, fetch the next token out with regex
                oMatch = Regex.Match(mcolMatches(nMatch).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+""(?<data>[^""\r\n]*)""\s+", RegexOptions.IgnoreCase)

                If oMatch.Success Then
                    sData = oMatch.Groups("data").Value
                    Return True
                End If

                oMatch = Regex.Match(mcolMatches(nMatch).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+(?<data>[^""\r\n\s]+)\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If oMatch.Success Then
                    sData = oMatch.Groups("data").Value.Trim
                    Return True
                End If

                'It's possible the argument was found but didn't have a parameter
                oMatch = Regex.Match(mcolMatches(nMatch).Value, "^[\-/]" & Regex.Escape(sArgument) & "\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)

                If oMatch.Success Then
                    sData = ""
                    Return True
                End If
            Next

            Return False

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Function

    Public ReadOnly Property NumMatches As Integer
        Get
            Dim sNative As String = String.Empty

            Try
                ' Zero until Parse has run.
                If mcolMatches Is Nothing Then
                    Return 0
                Else
                    Return mcolMatches.Count
                End If

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
            End Try

        End Get
    End Property

    Public Shared Sub Test(bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer)
        Dim sNative As String = String.Empty

        Try
            Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path myfile.txt /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 3, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {True, True, True, False}, New String() {"", "myfile.txt", "3", ""})

            ' Here path is declared without data, so strict matching stops at myfile.txt. The
            ' result is two matches, Parse returns False, and sensitivity is unmatched.
            Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path myfile.txt /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, False, True}, False, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {True, True, False, False}, New String() {"", "", "", ""})

            ' There is no whitespace after readonly, so /readonly/myfile.txt becomes the data of
            ' /path rather than a switch.
            Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /readonly/myfile.txt /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {False, True, True, False}, New String() {"", "/readonly/myfile.txt", "3", ""})

            Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /myfile.txt/readonly /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {False, True, True, False}, New String() {"", "/myfile.txt/readonly", "3", ""})

            Test(bErrorOnFailure, nNumTests, nNumFailed, "/readonly /path ""myfile.txt"" /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 3, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {True, True, True, False}, New String() {"", "myfile.txt", "3", ""})

            Test(bErrorOnFailure, nNumTests, nNumFailed, "/path ""/readonly"" /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {False, True, True, False}, New String() {"", "/readonly", "3", ""})

            Test(bErrorOnFailure, nNumTests, nNumFailed, "/path "" /readonly "" /sensitivity 3", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, True}, True, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {False, True, True, False}, New String() {"", " /readonly ", "3", ""})

            Test(bErrorOnFailure, nNumTests, nNumFailed, "/path /readonly/sensitivity /sensitivity", New String() {"readonly", "path", "sensitivity"}, New Boolean() {False, True, False}, True, 2, New String() {"readonly", "path", "sensitivity", "nomatch"}, New Boolean() {False, True, True, False}, New String() {"", "/readonly/sensitivity", "", "", ""})

            ' Names made of regex metacharacters check that escaping keeps them literal.
            Test(bErrorOnFailure, nNumTests, nNumFailed, "/? /{help} /[\^$.|?*+(){}]", New String() {"?", "{help}", "[\^$.|?*+(){}]"}, New Boolean() {False, False, False}, True, 3, New String() {"?", "{help}", "[\^$.|?*+(){}]", "nomatch"}, New Boolean() {True, True, True, False}, New String() {"", "", "", ""})
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Sub

    Public Shared Sub Test(bErrorOnFailure As Boolean, ByRef nNumTests As Integer, ByRef nNumFailed As Integer, _
                            sCommandLine As String, _
                            asArgs As String(), _
                            abData As Boolean(), _
                            bSuccess As Boolean, _
                            nNumMatches As Integer, _
                            asTest As String(), _
                            abSuccess As Boolean(), _
                            asData As String())
        Dim cla As CCommandLineArguments
        Dim sDiagReturn As String = ""
        Dim sData As String
        Dim nItem As Integer
        Dim sNative As String = String.Empty

        Try
            ' Each case stops at its first failed check, so nNumFailed grows by at most one per
            ' call.
            nNumTests += 1

            cla = New CCommandLineArguments(sCommandLine)

            For nItem = 0 To asArgs.Length - 1
                cla.AddArgument(asArgs(nItem), abData(nItem))
            Next
            ' Every case parses in strict mode.
            If cla.Parse(True, sDiagReturn) <> bSuccess Then
                nNumFailed += 1
                Exit Sub
            End If

            If cla.NumMatches <> nNumMatches Then
                nNumFailed += 1
                Exit Sub
            End If

            For nItem = 0 To asTest.Length - 1
                If cla.Match(asTest(nItem)) <> abSuccess(nItem) Then
                    nNumFailed += 1
                    Exit Sub
                End If
                ' Reset so that a stale value cannot satisfy the comparison below.
                sData = Nothing
                ' Both Match overloads must agree on whether the argument was found.
                If cla.Match(asTest(nItem)) <> cla.Match(asTest(nItem), sData) Then
                    nNumFailed += 1
                    Exit Sub
                End If
                ' CompareMethod.Text makes this a case-insensitive comparison.
                If StrComp(sData, asData(nItem), CompareMethod.Text) <> 0 Then
                    nNumFailed += 1
                    Exit Sub
                End If
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNative)

            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNative, False)
        End Try

    End Sub

End Class
