#If OTLib <> 0 Or PerformanceCenter <> 0 Then
Imports EldeLin.modOTError
Imports System.Collections.Generic
Imports System.IO 'needed for StringReader

Public Class CParser
    Public Delegate Function DelegateTranslateFunctionName(ByVal sName As String, ByVal bLong As Boolean) As String
    'given a VBA function name, translate it into something that can be linked to.
    'if bLong = TRUE, use longer names
    'This is needed, for example, to translate F_CallLevel to CallLevel with a namespace import.
    Public Const PLOTPARAM As String = "_bPlotFlag"

    Public Shared Function Parse(ByVal sModuleName As String, ByVal sScriptPath As String, ByVal sScript As String, ByVal sStartRec As String, ByVal sEndRec As String, ByVal bLinkToCustom As Boolean, ByVal sProcDeclaration As String, ByVal sProcName As String, ByVal sParamID As String, ByVal sPlotFlags As String, ByVal bCreateWrapper As Boolean, ByVal oReturnType As System.Type, ByVal bPlot As Boolean, ByVal oStatus As CParseStatus, ByRef colLineNumbers As SortedList(Of Integer, Integer), ByVal delTranslate As DelegateTranslateFunctionName, ByVal delNativeArgType As DelegateGetArgType, ByVal delVBAArgType As DelegateGetArgType, ByVal delIsNETConstant As DelegateIsNETConstant, ByVal delIsNETKeyword As DelegateIsKeyWord, ByVal delIsOmniLanguageKeyword As DelegateIsKeyWord) As String
        Dim sNativeErrorInfo As String = String.Empty

        Try
            Dim sIgnored As String = ""
            ' Same as the fuller overload, with line-number comments turned off and the tokenized
            ' text thrown away.
            Parse = Parse(sModuleName, sScriptPath, sScript, sStartRec, sEndRec, bLinkToCustom, sProcDeclaration, sProcName, sParamID, sPlotFlags, bCreateWrapper, oReturnType, bPlot, oStatus, False, colLineNumbers, delTranslate, delNativeArgType, delVBAArgType, delIsNETConstant, delIsNETKeyword, delIsOmniLanguageKeyword, sIgnored)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            ' Reached only when the Catch filter, which runs before the stack unwinds and so can
            ' read the native exception pointers, returns True. The error is then logged and the
            ' function returns Nothing; otherwise the exception propagates.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    Public Shared Function Parse(ByVal sModuleName As String, ByVal sScriptPath As String, ByVal sScript As String, ByVal sStartRec As String, ByVal sEndRec As String, ByVal bLinkToCustom As Boolean, ByVal sProcDeclaration As String, ByVal sProcName As String, ByVal sParamID As String, ByVal sPlotFlags As String, ByVal bCreateWrapper As Boolean, ByVal oReturnType As System.Type, ByVal bPlot As Boolean, ByVal oStatus As CParseStatus, ByVal bAddLineNumbers As Boolean, ByRef colLineNumbers As SortedList(Of Integer, Integer), ByVal delTranslate As DelegateTranslateFunctionName, ByVal delNativeArgType As DelegateGetArgType, ByVal delVBAArgType As DelegateGetArgType, ByVal delIsNETConstant As DelegateIsNETConstant, ByVal delIsNETKeyword As DelegateIsKeyWord, ByVal delIsOmniLanguageKeyword As DelegateIsKeyWord, ByRef sTokenized As String) As String
        Dim sNativeErrorInfo As String = String.Empty

        Try
            ' The script path becomes the CParseInfo's sVBAPath.
            Dim oInfo As New CParseInfo(sStartRec, sEndRec, oReturnType, sScriptPath, bLinkToCustom, oStatus, delTranslate, delNativeArgType, delVBAArgType, delIsNETConstant, delIsNETKeyword, delIsOmniLanguageKeyword)
            Parse = ParseInternal(oInfo, sModuleName, sScript, sProcDeclaration, sProcName, sParamID, sPlotFlags, bCreateWrapper, bAddLineNumbers, bPlot, colLineNumbers, sTokenized)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' The output is sHeader &amp; sCode &amp; sFooter. colLineNumbers maps each 1-based output
    ''' line to a 1-based script line, or to -1 for generated lines.
    ''' </summary>
    Private Shared Function ParseInternal(ByVal oInfo As CParseInfo, ByVal sModuleName As String, ByVal sScript As String, ByVal sProcDeclaration As String, ByVal sProcName As String, ByVal sParamID As String, ByVal sPlotFlags As String, ByVal bCreateWrapper As Boolean, ByVal bAddLineNumbers As Boolean, ByVal bPlot As Boolean, ByRef colLineNumbers As SortedList(Of Integer, Integer), ByRef sTokenized As String) As String
        Dim oVBA As CStatements
        Dim oNET As CStatements
        Dim anLineNumbers() As Integer = Nothing
        Dim sHeader As String
        Dim sWrapper As String = ""
        Dim sCode As String = ""
        Dim sFooter As String

        ' The outputs are reset first, so a failed run leaves an empty line map and empty
        ' tokenized text.
        sTokenized = ""
        sWrapper = ""
        colLineNumbers = New SortedList(Of Integer, Integer)

        ' The header has four lines: a marker comment, Option Compare Text, a blank line and the
        ' module line. Every line added to sHeader later shifts where the code starts in the
        ' output.
        sHeader = "'#NATIVE                 ' This is native .Net code, and will not be parsed" & vbCrLf _
               & "Option Compare Text      ' String comparison is case-insensitive." & vbCrLf & vbCrLf _
               & "Public Module " & sModuleName & vbCrLf

        'Tokenize and fix
        oVBA = CTokenize.Tokenize(sScript, oInfo)
        ' Once tokenizing has cleared bOK, none of the wrapper, conversion or line mapping work is
        ' done.
        If oInfo.oStatus.bOK Then
            ' Builds the tokenized listing at indent 1 for sTokenized only; the .NET generation
            ' below overwrites these line numbers.
            sTokenized = oVBA.GenerateCode(1, anLineNumbers)
            If bAddLineNumbers Then sTokenized = ShowLineNumbers(sTokenized, anLineNumbers)

            'Generate and Add wrapper if required
            If bCreateWrapper Then
                ' The wrapper text goes into the header, so its lines are mapped as generated
                ' lines.
                sWrapper = MakeWrapper(oVBA, sProcDeclaration, sProcName, sParamID, oInfo.oReturnType, sPlotFlags)
                sHeader = sHeader & sWrapper & vbCrLf
            End If

            'Create native .Net code
            oNET = CBaronizer.Baronize(oInfo, oVBA, True)

            'Add one more wrapper for use with plotting functions
            If bPlot Then
                ' Plotting procedures push the flag on entry and pop it in Finally, so the pop
                ' runs even when the body throws; the body is indented one level deeper, at 3.
                sHeader = sHeader & CStatementBase.GetIndentation(1) & sProcDeclaration & vbCrLf _
                & CStatementBase.GetIndentation(2) & "PushPlotFlag(_bPlotFlag)" & vbCrLf _
                & vbCrLf _
                & CStatementBase.GetIndentation(2) & "Try " & vbCrLf

                sCode = oNET.GenerateCode(3, anLineNumbers) & vbCrLf _
                & CStatementBase.GetIndentation(2) & "Finally " & vbCrLf _
                & CStatementBase.GetIndentation(3) & "PopPlotFlag() " & vbCrLf _
                & CStatementBase.GetIndentation(2) & "End Try" & vbCrLf

                ' Four -1 entries stand for the tail lines added after the body, so
                ' CreateLineNumbers treats them as generated lines.
                anLineNumbers = CExprBase.CombineLineNumbers(anLineNumbers, New Integer() {-1, -1, -1, -1})
            Else
                sHeader = sHeader & CStatementBase.GetIndentation(1) & sProcDeclaration & vbCrLf
                sCode = oNET.GenerateCode(2, anLineNumbers)
            End If
            ' IIf evaluates both strings; a procedure returns a value exactly when oReturnType is
            ' set, so Nothing gives End Sub.
            sFooter = CStatementBase.GetIndentation(1) & CStr(IIf(oInfo.oReturnType Is Nothing, "End Sub", "End Function")) & vbCrLf
        End If
        sFooter = sFooter & vbCrLf & "End Module" & vbCrLf

        sCode = sCode

        ' On failure no line map is built, and the error message gets a trailing line break.
        If oInfo.oStatus.bOK Then
            ' ShowLineNumbers keeps one output line per input line, so the line count taken from
            ' sCode still matches anLineNumbers.
            If bAddLineNumbers Then sCode = ShowLineNumbers(sCode, anLineNumbers)
            CreateLineNumbers(colLineNumbers, anLineNumbers, sHeader, sCode, sFooter)
        Else
            oInfo.oStatus.sErrorMsg = oInfo.oStatus.sErrorMsg & vbCrLf
        End If

        'Return final .Net code
        ParseInternal = sHeader & sCode & sFooter
    End Function

    ''' <summary>
    ''' Lookup that returns its results through the ByRef arguments: the argument types, the return
    ''' type and whether a method was found.
    ''' </summary>
    Delegate Function DelegateGetArgType(ByVal sVBAPath As String, ByVal sFuncName As String, ByVal nNumArgs As Integer, ByVal bLinkToCustom As Boolean, ByRef aoTypes() As System.Type, ByRef oReturnType As System.Type, ByRef bFoundMethod As Boolean) As Boolean
    Delegate Function DelegateIsNETConstant(ByVal sToken As String, ByRef oType As System.Type) As Boolean
    Delegate Function DelegateIsKeyWord(ByVal sToken As String) As Boolean

    Private Shared Function MakeWrapper(ByVal oVBA As CStatements, ByVal sProcDeclaration As String, ByVal sProcName As String, ByVal sParamID As String, ByVal oReturnType As System.Type, ByVal sPlotFlag As String) As String
        Dim sParam() As String
        Dim sParamInfo() As String
        Dim sLines() As String
        Dim sDescription As String
        Dim sShortName As String
        Dim sDescriptors As String = ""
        Dim sParams As String = ""
        Dim ssParam As String = ""
        Dim ssLines As String = ""

        'Get param( X ) lines and Description and ShortName
        GetPoundInfo(oVBA, sParam, sParamInfo, sLines, sDescription, sShortName)

        ' The plot-flag text is removed from the declaration, so the wrapper's signature does not
        ' contain it.
        If sPlotFlag.Length > 0 Then sProcDeclaration = sProcDeclaration.Replace(sPlotFlag, "")

        'get comma separated list of parameters.
        For nParam As Integer = 0 To sParam.Length - 1
            ' For example, params {"Len","Mult"} give "ByVal Len As Single, ByVal Mult As Single".
            ssParam &= "ByVal " & sParam(nParam) & " As Single"
            If nParam < sParam.Length - 1 Then ssParam &= ", "
        Next

        'Create Wrapper
        MakeWrapper = New String(" "c, 4) & "' Typed wrapper which takes the individual parameters, instead of an array of parameters. So it can be called from within VBA code." _
           & vbCrLf
        ' The replacement ignores case and covers every occurrence; with an empty sParamID the
        ' declaration is used unchanged.
        If sParamID.Length > 0 Then _
        MakeWrapper &= vbTab & Replace(sProcDeclaration, sParamID, ssParam, 1, -1, CompareMethod.Text) & vbCrLf _
          Else MakeWrapper &= vbTab & sProcDeclaration & vbCrLf

        If Not oReturnType Is Nothing Then
            MakeWrapper &= New String(" "c, 8) & "Return " _
               & sProcName & "(New Single() {" & String.Join(", ", sParam) & "}, False)" & vbCrLf _
               & New String(" "c, 4) & "End Function" & vbCrLf
        Else
            MakeWrapper &= New String(" "c, 8) & "Call " _
               & sProcName & "(New Single() {" & String.Join(", ", sParam) & "}, False)" & vbCrLf _
               & New String(" "c, 4) & "End Sub" & vbCrLf
        End If

        'Create Init file
        For nParam As Integer = 0 To sParam.Length - 1
            ' ParamInfo is appended right after the quoted name, so any extra arguments must bring
            ' their own leading comma.
            sParams &= New String(" "c, 8) & "oPlottable.PARAM(" & nParam & ", """ & sParam(nParam) & """" & CStr(IIf(sParamInfo Is Nothing, "", sParamInfo(nParam))) & ")" & vbCrLf
        Next

        ssLines = New String(" "c, 8) & "oPlottable.InitLineNames("
        ' For example, names {"Fast","Slow"} give InitLineNames(2, "Fast", "Slow"); when no names
        ' were found, one "Main Line" is declared.
        If sLines.Length > 0 Then
            ssLines &= sLines.Length
            For nLine As Integer = 0 To sLines.Length - 1
                ssLines &= ", " & sLines(nLine)
            Next
        Else
            ssLines &= "1, ""Main Line"""
        End If
        ssLines &= ")" & vbCrLf

        ' The description and short name are emitted as argument code exactly as stored, and only
        ' when they are non-empty.
        If sDescription.Length > 0 Then
            sDescriptors &= New String(" "c, 8) & "oPlottable.Description(" & sDescription & ")" & vbCrLf
        End If
        If sShortName.Length > 0 Then
            sDescriptors &= New String(" "c, 8) & "oPlottable.ShortName(" & sShortName & ")" & vbCrLf
        End If

        If sDescriptors.Length > 0 Then sDescriptors = vbCrLf & sDescriptors

        MakeWrapper &= vbCrLf _
           & New String(" "c, 4) & "' Initialization back to OT: parameter information, lines, etc" & vbCrLf _
           & New String(" "c, 4) & "Public Sub " & sProcName & "(ByVal oPlottable As IVBAPlottable)" & vbCrLf _
           & ssLines & sParams _
           & New String(" "c, 8) & "oPlottable.SetNumParameters(" & sParam.Length & ")" & vbCrLf _
           & sDescriptors _
           & New String(" "c, 4) & "End Sub" & vbCrLf
    End Function

    Private Shared Sub GetPoundInfo(ByVal oVBA As CStatements, ByRef asParam() As String, ByRef asParamInfo() As String, ByRef asLines() As String, ByRef sDescription As String, ByRef sShortName As String)
        Dim oPragma As CStatementPragma
        Dim oCall As CStatementCall
        Dim sLine As String
        ReDim asParam(-1)
        ReDim asParamInfo(-1)
        ReDim asLines(-1)
        sDescription = ""
        sShortName = ""

        For Each oStatement As CStatementBase In oVBA.Statements
            If TypeOf oStatement Is CStatementPragma Then
                oPragma = oStatement
                Select Case oPragma.PragmaType
                    Case CStatementPragma.enuPragmaType.enuOther
                        Continue For
                    Case CStatementPragma.enuPragmaType.enuParam
                        ' asParam and asParamInfo grow together, so index n of both describes the
                        ' same parameter.
                        ReDim Preserve asParam(0 To UBound(asParam) + 1)
                        ReDim Preserve asParamInfo(0 To UBound(asParamInfo) + 1)
                        asParam(UBound(asParam)) = oPragma.Pragma
                        asParamInfo(UBound(asParamInfo)) = oPragma.ParamInfo
                        Continue For
                    Case CStatementPragma.enuPragmaType.enuDescription
                        sDescription = oPragma.Pragma
                        Continue For
                    Case CStatementPragma.enuPragmaType.enuShortName
                        sShortName = oPragma.Pragma
                        Continue For
                End Select

            ElseIf TypeOf oStatement Is CStatementCall Then
                oCall = oStatement
                ' The name test is a case-insensitive prefix match, and plotlabel calls are
                ' excluded even though they share the prefix.
                If oCall.FunctionName.ToLower.StartsWith("plot") OrElse oCall.FunctionName.ToLower.StartsWith("_plot") Then
                    If Not oCall.FunctionName.ToLower.StartsWith("plotlabel") AndAlso Not oCall.FunctionName.ToLower.StartsWith("_plotlabel") Then
                        If oCall.NumParameters >= 1 Then
                            ' The line name is the generated code of the first top expression of
                            ' the call's first top expression, kept as source text.
                            sLine = oCall.TopExpressions(0).TopExpressions(0).GenerateCode
                        Else
                            sLine = """Line " & asLines.Length & """" 'default name if not defined
                        End If
                        Dim bNewLine As Boolean = True
                        ' Names that match ignoring case are kept only once, so plotting "Fast"
                        ' twice declares a single line.
                        For nIndex As Integer = 0 To asLines.Length - 1
                            If StrComp(asLines(nIndex), sLine, CompareMethod.Text) = 0 Then bNewLine = False
                        Next
                        If bNewLine Then
                            ReDim Preserve asLines(UBound(asLines) + 1)
                            asLines(UBound(asLines)) = sLine
                        End If
                    End If
                End If
                Continue For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Keys are 1-based output line numbers covering header, code and footer, as the compiler
    ''' reports them; values are 1-based script lines. Example: 5 header lines and anLineNumbers
    ''' {7, -1, 9} give 6→8, 7→9, 8→10.
    ''' </summary>
    Private Shared Sub CreateLineNumbers(ByVal colLineNumbers As SortedList(Of Integer, Integer), ByVal anLineNumbers() As Integer, ByVal sHeader As String, ByVal sCode As String, ByVal sFooter As String)
        ' Header and code count only complete lines, but the footer also counts the text after its
        ' final line break, so the map reaches one line past End Module.
        Dim nNumHeaderLines As Integer = NumLines(sHeader, False)
        Dim nNumCodeLines As Integer = NumLines(sCode, False)
        Dim nNumFooterLines As Integer = NumLines(sFooter, True)
        Dim nLineNumber As Integer

        For nLine As Integer = 0 To nNumHeaderLines + nNumCodeLines + nNumFooterLines - 1
            ' Lines outside the code section, and code lines with no entry in anLineNumbers, map
            ' to -1.
            If nLine >= nNumHeaderLines AndAlso nLine - nNumHeaderLines < anLineNumbers.Length Then
                If anLineNumbers(nLine - nNumHeaderLines) >= 0 Then
                    ' Stored numbers are 0-based and become 1-based here; nLineNumber also keeps
                    ' the last mapped line for use by the -1 case.
                    nLineNumber = anLineNumbers(nLine - nNumHeaderLines) + 1
                    colLineNumbers.Add(nLine + 1, nLineNumber)
                Else 'use as line number the line number of the next line.
                    ' A -1 entry gets the script line after the last one seen. Before any such
                    ' line it gets 1.
                    colLineNumbers.Add(nLine + 1, nLineNumber + 1)
                End If
            Else
                colLineNumbers.Add(nLine + 1, -1)
            End If
        Next
    End Sub

    Private Shared Function ShowLineNumbers(ByVal sOutput As String, ByVal anSourceLineNumbers() As Integer) As String
        Dim asLines() As String = SplitIntoLines(sOutput, False)
        Dim sLineNumber As String
        For nLine As Integer = 0 To asLines.Length - 1
            If nLine < anSourceLineNumbers.Length Then
                If anSourceLineNumbers(nLine) >= 0 Then sLineNumber = anSourceLineNumbers(nLine).ToString Else sLineNumber = ""
            Else
                sLineNumber = "?"
            End If

            If sLineNumber.Length > 0 Then
                ShowLineNumbers &= asLines(nLine) _
                   & " ' Line " & sLineNumber _
                   & vbCrLf
            Else
                ShowLineNumbers &= asLines(nLine) & vbCrLf
            End If
        Next
    End Function

    ''' <summary>
    ''' Convenience overload: it uses offset 0 and discards the per-line indices.
    ''' </summary>
    Public Shared Function SplitIntoLines(ByVal sCode As String, ByVal bTrim As Boolean) As String()
        Dim sNativeErrorInfo As String = String.Empty
        Dim nLineNumbers() As Integer = Nothing

        Try
            SplitIntoLines = SplitIntoLines(sCode, 0, bTrim, nLineNumbers)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

    Public Shared Function SplitIntoLines(ByVal sCode As String, ByVal nLineOffset As Integer, ByVal bTrimEnd As Boolean, ByRef anLineNumbers() As Integer) As String()
        Dim sNativeErrorInfo As String = String.Empty

        Try
            Dim oStr As StringReader
            Dim sLines() As String
            ' Lines are counted first so both arrays can be sized exactly; for example, "a" &
            ' vbCrLf & "b" with offset 10 gives {"a","b"} and {10,11}.
            Dim nLines As Integer = NumLines(sCode, False)
            oStr = New StringReader(sCode)
            ReDim sLines(0 To nLines - 1)
            ReDim anLineNumbers(0 To nLines - 1)
            For nLine As Integer = 0 To nLines - 1
                sLines(nLine) = oStr.ReadLine
                If bTrimEnd Then sLines(nLine) = sLines(nLine).TrimEnd
                anLineNumbers(nLine) = nLineOffset + nLine
            Next
            oStr.Close()
            SplitIntoLines = sLines
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Counts what StringReader.ReadLine returns: "" gives 0, and both "a" and "a" &amp; vbCrLf
    ''' give 1. With bCountLastEmptyLine a quote is appended, so text that ends in a line break also
    ''' counts the empty line after it, and "a" &amp; vbCrLf gives 2.
    ''' </summary>
    Public Shared Function NumLines(ByVal sCode As String, ByVal bCountLastEmptyLine As Boolean) As Integer
        Dim sNativeErrorInfo As String = String.Empty
        Dim oStr As StringReader
        Dim sLine As String
        Dim nNumLines As Integer

        Try
            oStr = New StringReader(sCode & CStr(IIf(bCountLastEmptyLine, "'", "")))
            sLine = oStr.ReadLine
            While sLine IsNot Nothing
                nNumLines += 1
                sLine = oStr.ReadLine
            End While
            oStr.Close()
            NumLines = nNumLines
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrorInfo, False)
        End Try

    End Function

End Class

''' <summary>
''' Shared result of a parse: bOK starts True and stays True unless a stage clears it, and on
''' failure ParseInternal appends a line break to sErrorMsg.
''' </summary>
Public Class CParseStatus
    Public bOK As Boolean = True
    Public nLineNumber As Integer = -1
    Public sErrorMsg As String = Nothing
End Class
#End If
