Option Compare Text

Imports System.Globalization


Public Class CTokenize

#Region "Types"

  ''' <summary>
  ''' One kind per source line, set by DetermineVBStatements and read by ValidateStructure and
  ''' TokenizeLines. enuUnknown is 0, so it is the value of every array slot that was allocated but
  ''' never classified, including lines left behind when classification stopped at an error;
  ''' TokenizeLines turns such lines into CStatementInvalidSyntax.
  ''' </summary>
  Private Enum enuVBStatements As Integer
    enuUnknown = 0
    enuDeclaration ' Dim var as Integer
    enuIfThenSingleLine ' If x = 3 Then ...
    enuIfThen ' If x = 3 Then
    enuIfElse ' Else
    enuIfElseIf ' ElseIf x=3
    enuEndIf ' End If
    enuSelect
    enuCase
    enuCaseElse
    enuExitSelect
    enuSelectEndSelect
    enuFor ' For i=1 to 100 
    enuForEach ' For Each x in y
    enuExitFor
    enuNext ' Next
    enuWhile ' While x>3
    enuExitWhile
    enuEndWhile ' End While
    enuDoWhile ' Do While x>3
    enuDoUntil
    enuExitDo
    enuLoop ' Loop
    enuDo ' Do 
    enuLoopWhile
    enuLoopUntil
    enuComment
    enuEmptyLine
    enuReturn
    enuCallStatement
    enuAssignment
    enuPragma ' #Indicator etc.
    enuContinue
    enuGoto
    enuWith
    enuSynchLock
    enuUsing
    enuTry
    enuCatch
    enuFinally
    enuEndTry
    enuResume
    enuOnError
  End Enum

  ''' <summary>
  ''' Kind of an RPN token, which decides how ConvertRPNToExpr consumes it: operators combine the
  ''' nearest operands, functions take nNumArguments operands, numerics and string literals become
  ''' CExprLiteral, and variables become CExprVariableReference.
  ''' </summary>
  Private Enum enuTokenType As Integer
    enuNumeric = 0
    enuVariable = 1
    enuFunction = 2
    enuOperator = 3
    enuStringLiteral = 4
  End Enum

  'Data types
  Private Structure TypeRPN

    ''' <summary>
    ''' Token text as it will appear in the expression tree; for variables it is the declared
    ''' spelling produced by FixVariableCase.
    ''' </summary>
    Dim sToken As String
    Dim nType As enuTokenType
    ''' <summary>
    ''' Argument count for function tokens, filled in when ConvertToRPN meets the closing ')' of the
    ''' call; it stays 0 for other tokens. AdjustForMultiTimeframes reads it on every token when it
    ''' measures how far back an argument reaches in the RPN list.
    ''' </summary>
    Dim nNumArguments As Integer

    ''' <summary>
    ''' Shorthand for a token without arguments; it delegates to the three-argument form with 0.
    ''' </summary>
    Public Sub New(ByVal sToken As String, ByVal nType As enuTokenType)
      Me.new(sToken, nType, 0)
    End Sub

    Public Sub New(ByVal sToken As String, ByVal nType As enuTokenType, ByVal nNumArguments As Integer)

      Me.sToken = sToken
      Me.nType = nType
      Me.nNumArguments = nNumArguments
    End Sub

  End Structure

#End Region

  ''' <summary>
  ''' Culture for the Single.TryParse fallback in IsNumber; it is created there as en-US on first
  ''' use, so '.' is read as the decimal separator whatever the machine culture is.
  ''' </summary>
  Shared c As CultureInfo 'used in parsing doubles

#Region "Public methods"
  ''' <summary>
  ''' Public entry point. The order is fixed: the symbol table is seeded before any line is read,
  ''' the whole tree is built, and only then are function names translated and Bar offsets
  ''' rewritten, because both fix-up passes walk the finished tree. On any error the returned
  ''' collection may be empty or partial, and oInfo.oStatus carries the message and line number.
  ''' </summary>
  Friend Shared Function Tokenize(ByVal sCode As String, ByVal oInfo As CParseInfo) As CStatements

    ' Keys compare with CurrentCultureIgnoreCase, so "close" and "Close" are one entry. The same
    ' instance is passed into every nested call, including the recursive Tokenize used for
    ' single-line If bodies.
    Dim colVars = New SortedList(Of String, TypeDeclInfo)(StringComparer.CurrentCultureIgnoreCase)
    ' Runs before tokenizing so that whatever it places in colVars is already recognised by
    ' IsVariable and rejected as a duplicate by ValidateVariable.
    SetDefaultVariables(colVars, oInfo.oReturnType)
    ' Line offset 0 for top-level code; single-line If bodies re-enter the private overload with
    ' their own source line number.
    Dim oStatements = Tokenize(sCode, 0, colVars, oInfo)
   
    ' Rewrites function names and arguments in place on the finished tree.
    FixFunctionNames(oStatements, oInfo.delTranslate)

    'Change "Bar[x]" to "Bar-x"
    FixBarDereference(oStatements)

    Return oStatements
  End Function

  ''' <summary>
  ''' Shared core for top-level code and for the Then and Else parts of single-line If statements.
  ''' It resets oInfo.oStatus on entry, then joins continuation lines, classifies, validates and
  ''' tokenizes. Each failure returns an empty CStatements, leaving the reason in the status.
  ''' </summary>
  Private Shared Function Tokenize(ByVal sCode As String, ByVal nLineOffset As Integer,
                                   ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatements

    Dim nLine As Integer

    Dim nCodeStatements() As enuVBStatements = Nothing
    oInfo.oStatus.bOK = True
    oInfo.oStatus.nLineNumber = -1
    oInfo.oStatus.sErrorMsg = Nothing

    'Split code into lines
    Dim asLines() As String
    Dim anLineNumber() As Integer
    ' asLines and anLineNumber are parallel arrays; anLineNumber holds the number reported in
    ' every error message, and both arrays can grow later when ':' separated statements are split.
    asLines = CParser.SplitIntoLines(sCode, nLineOffset, True, anLineNumber)
    Dim nNumLines As Integer = asLines.Length

    'handle line continued...
    For nLine = nNumLines - 1 To 0 Step -1
      ' A trailing '_' counts as a continuation only when the line has no unquoted apostrophe,
      ' since after a comment start it is comment text.
      If (asLines(nLine).EndsWith("_") AndAlso Not CommentWithinLine(asLines(nLine))) Then
        If (asLines(nLine).EndsWith(" _") OrElse asLines(nLine).EndsWith(vbTab & "_")) Then
          asLines(nLine) = asLines(nLine).Substring(0, asLines(nLine).Length - 1)
          ' On the last line the '_' is dropped and nothing is appended.
          If (nLine + 1 <= nNumLines - 1) Then
            asLines(nLine) += asLines(nLine + 1)
            asLines(nLine + 1) = ""
          End If
        Else
          ' A line that ends in '_' with no space or tab before it is rejected at once, and the
          ' whole call returns no statements.
          SetStatus(oInfo, anLineNumber(nLine), "Space or tab is required before '_' character!")
          Return New CStatements
        End If
      End If
    Next

    'Figure out the type of each line of code
    nCodeStatements = DetermineVBStatements(asLines, anLineNumber, oInfo)

    'Validate the structure of the code. This is tokenizing the "highest" level.
    If ValidCode(nCodeStatements, asLines, anLineNumber, oInfo) = False Then
      Return New CStatements
    End If

    ' The whole line range is tokenized with a #Param counter starting at 0 for this call.
    Return TokenizeLines(asLines, nCodeStatements, anLineNumber, 0, asLines.Length - 1, colVars, 0, oInfo)

  End Function


  ''' <summary>
  ''' Chooses each line's kind from its first word, and for some kinds from its second word. The
  ''' loop bound is read again on every pass because ProcessLineSeparator can append lines, and
  ''' those appended lines are classified in later passes. A SetStatus error ends the loop and
  ''' leaves the line at enuUnknown.
  ''' </summary>
  Private Shared Function DetermineVBStatements(ByRef asLines() As String, ByRef anLineNumbers() As Integer, ByVal oInfo As CParseInfo) As enuVBStatements()
    Dim nStatements() As enuVBStatements
    Dim asWords() As String
    Dim sComment = ""

    ReDim nStatements(asLines.Length - 1)

    Dim nLine As Integer = 0
    'Stop at the first error
    While nLine < asLines.Length AndAlso oInfo.oStatus.bOK

      ' GetWords strips the comment into sComment and returns words with operators already
      ' separated, so "x=1" gives "x", "=", "1".
      asWords = GetWords(asLines(nLine), sComment)

      If asWords.Length > 0 Then
        Select Case asWords(0)
          ' Both Dim and Const go to TokenizeVariableDeclaration, which tells them apart again by
          ' this first word.
          Case "Dim", "Const" : nStatements(nLine) = enuVBStatements.enuDeclaration

          Case "Call" : nStatements(nLine) = enuVBStatements.enuCallStatement
          Case "Return" : nStatements(nLine) = enuVBStatements.enuReturn

          ' The same first word gives either a one-line If or the opener of a block If;
          ' IsIfSingleLine looks for words after "Then".
          Case "If" ' "If a = 1 Then"  OR  "If x=1 Then y=2 Else y=3"
            If (IsIfSingleLine(asWords)) Then
              nStatements(nLine) = enuVBStatements.enuIfThenSingleLine
            Else
              nStatements(nLine) = enuVBStatements.enuIfThen
            End If

          ' "Else If" written as two words is an ElseIf. Any other text after Else gets a ':'
          ' inserted as the second word, so that "Else y = 3" becomes "Else : y = 3" and
          ' ProcessLineSeparator splits it into a bare Else line and a "y = 3" line.
          Case "Else"
            nStatements(nLine) = enuVBStatements.enuIfElse
            If asWords.Length >= 2 Then
              If asWords(1) = "If" Then
                nStatements(nLine) = enuVBStatements.enuIfElseIf
              ElseIf (asWords(1) <> ":") AndAlso (asWords(1) <> "_") Then
                'A statement follows the "Else": insert a ":" separator after "Else"
                   ReDim Preserve asWords(asWords.Length)
                   ' Shifts words 1 and on one place to the right into the slot just added,
                   ' freeing index 1 for the ':'.
                   For i As Integer = asWords.Length - 1 To 2 Step -1
                     asWords(i) = asWords(i - 1)
                   Next
                   asWords(1) = ":"
                   ' The rebuilt line is stored back, but the split happens at once from the
                   ' modified asWords passed to ProcessLineSeparator below.
                   asLines(nLine) = String.Join(" ", asWords)
                End If
            End If

          Case "ElseIf" : nStatements(nLine) = enuVBStatements.enuIfElseIf

          ' Only End If, End While, End Select and End Try are recognised; any other End form is
          ' an error that stops classification.
          Case "End"
            If (asWords.Length >= 2) Then
              Select Case asWords(1)
                Case "If" : nStatements(nLine) = enuVBStatements.enuEndIf
                Case "While" : nStatements(nLine) = enuVBStatements.enuEndWhile
                Case "Select" : nStatements(nLine) = enuVBStatements.enuSelectEndSelect
                Case "Try" : nStatements(nLine) = enuVBStatements.enuEndTry
                Case Else
                  SetStatus(oInfo, anLineNumbers(nLine), "'End' statement not valid ('" & asWords(1) & "').")
              End Select
            Else
              SetStatus(oInfo, anLineNumbers(nLine), "'End' must be followed by 'If', 'While' or 'Select'.")
            End If

          ' A lone "For" is still classed as enuFor; GetForExpression later rejects it for having
          ' fewer than six words.
          Case "For"
            If (asWords.Length >= 2) Then
              If (asWords(1) = "Each") Then
                nStatements(nLine) = enuVBStatements.enuForEach
              Else
                nStatements(nLine) = enuVBStatements.enuFor
              End If
            Else
              nStatements(nLine) = enuVBStatements.enuFor
            End If

          Case "Next" : nStatements(nLine) = enuVBStatements.enuNext

          ' The second word picks the loop form: "Do While x" and "Do Until x" test on entry,
          ' while a bare "Do" expects its test on the closing Loop line.
          Case "Do"
            If (asWords.Length >= 2 AndAlso asWords(1) = "While") Then
              nStatements(nLine) = enuVBStatements.enuDoWhile
            ElseIf (asWords.Length >= 2 AndAlso asWords(1) = "Until") Then
              nStatements(nLine) = enuVBStatements.enuDoUntil
            Else
              nStatements(nLine) = enuVBStatements.enuDo
            End If

          ' "Loop While" and "Loop Until" close a bare Do; a bare "Loop" closes any Do form, as
          ' ValidateStructure checks.
          Case "Loop"
            If (asWords.Length >= 2 AndAlso asWords(1) = "While") Then
              nStatements(nLine) = enuVBStatements.enuLoopWhile
            ElseIf (asWords.Length >= 2 AndAlso asWords(1) = "Until") Then
              nStatements(nLine) = enuVBStatements.enuLoopUntil
            Else
              nStatements(nLine) = enuVBStatements.enuLoop
            End If

          Case "While" : nStatements(nLine) = enuVBStatements.enuWhile

          Case "Select" : nStatements(nLine) = enuVBStatements.enuSelect
          Case "Case"
            If asWords.Length >= 2 AndAlso asWords(1) = "Else" Then
              nStatements(nLine) = enuVBStatements.enuCaseElse
            Else
              nStatements(nLine) = enuVBStatements.enuCase
            End If

          ' Exit needs the kind of block it leaves; forms other than Do, For, While and Select
          ' stop classification with an error.
          Case "Exit"
            If (asWords.Length >= 2) Then
              Select Case asWords(1)
                Case "Do" : nStatements(nLine) = enuVBStatements.enuExitDo
                Case "For" : nStatements(nLine) = enuVBStatements.enuExitFor
                Case "While" : nStatements(nLine) = enuVBStatements.enuExitWhile
                Case "Select" : nStatements(nLine) = enuVBStatements.enuExitSelect
                Case Else
                  SetStatus(oInfo, anLineNumbers(nLine), "'Exit' statement not valid ('" & asWords(1) & "').")
              End Select
            Else
              SetStatus(oInfo, anLineNumbers(nLine), "'Exit' must be followed by 'Do', 'While', 'For' or 'Select'.")
            End If

          ' GetWords treats '#' as a separator, so "#Param" arrives as the two words "#" and
          ' "Param". This directive list matches the names TokenizePragma accepts, with "PARAM"
          ' matching its "Param" case because the comparison ignores case.
          Case "#" 'Pragma
            If (asWords.Length >= 2) Then
              Select Case asWords(1)
                Case "Indicator", "System", "Stop", "NamedFormula",
                  "Float", "Boolean", "Filter", "ColorCharts", "TradePlans",
                  "TechnicalFormula", "Measurement", "OmniPilot", "PARAM", "Description", "ShortName",
                  "NamedFormulaMarketState", "NamedFormulaTradeFiltering", "NamedFormulaTradeRanking"
                  nStatements(nLine) = enuVBStatements.enuPragma
                Case Else
                  SetStatus(oInfo, anLineNumbers(nLine), "Invalid '#' directive ('#" & asWords(1) & "')!")
              End Select
            Else
              SetStatus(oInfo, anLineNumbers(nLine), "Invalid '#' directive!")
            End If

          ' These kinds are recognised only so that ValidateStructure can reject them with a
          ' message naming the statement.
          Case "Continue" : nStatements(nLine) = enuVBStatements.enuContinue
          Case "GoTo" : nStatements(nLine) = enuVBStatements.enuGoto
          Case "SynchLock" : nStatements(nLine) = enuVBStatements.enuSynchLock
          Case "With" : nStatements(nLine) = enuVBStatements.enuWith
          Case "Using" : nStatements(nLine) = enuVBStatements.enuUsing
          Case "Try" : nStatements(nLine) = enuVBStatements.enuTry
          Case "Catch" : nStatements(nLine) = enuVBStatements.enuCatch
          Case "Finally" : nStatements(nLine) = enuVBStatements.enuFinally
          Case "On" : nStatements(nLine) = enuVBStatements.enuOnError
          Case "Resume" : nStatements(nLine) = enuVBStatements.enuResume

          Case Else
            ' This is tried before the call fallback. Any line with a top-level word ending in '='
            ' before its first ':' (see IsAssignment) is an assignment, 'x <= 3' included.
            ' TokenizeAssignment then rejects the operators it does not expand.
            If IsAssignment(asWords, 0) Then
              nStatements(nLine) = enuVBStatements.enuAssignment
            Else
              If asWords(0) = ":" Then
                'A line with ONLY the ":" character. It is treated as empty line.
                nStatements(nLine) = enuVBStatements.enuEmptyLine
              Else
                'Assume that it's a function call...  it's possible however, that the code here is invalid
                nStatements(nLine) = enuVBStatements.enuCallStatement
              End If
            End If

        End Select

        ' Runs for every classified line: the line keeps only the text before its first ':' word,
        ' and the rest becomes new lines that later passes classify.
        ProcessLineSeparator(asWords, sComment, nLine, anLineNumbers(nLine), asLines, anLineNumbers, nStatements)

      ElseIf sComment.Length > 0 Then
        'All words removed because all code is commented out
        nStatements(nLine) = enuVBStatements.enuComment

      Else
        ' Empty line
        nStatements(nLine) = enuVBStatements.enuEmptyLine
      End If

      ' Moves to the next line, which may be one just inserted by ProcessLineSeparator.
      nLine += 1
    End While

    ' The array may be longer than the input, matching the grown asLines and anLineNumbers.
    Return nStatements

  End Function

  '--------------------------------------------------------------
  Private Shared Sub ProcessLineSeparator(ByVal asWords() As String, ByVal sComment As String,
                                   ByVal nLineIndex As Integer, ByVal nOrigLineNumber As Integer,
                                   ByRef asLines() As String, ByRef anLineNumber() As Integer, ByRef anStatements() As enuVBStatements)
    'Split the line at the first line separator (:)
    Dim nLastSep As Integer = -1
    Dim i As Integer = 0

    ' Despite its name, nLastSep stops at the first ':' word, and the recursion below deals with
    ' the remaining ones.
    For i = 0 To asWords.Length - 1
      If (StrComp(asWords(i).Trim(), ":", CompareMethod.Text) = 0) Then
        nLastSep = i
        Exit For
      End If
    Next

    ' Grows all three arrays by one and shifts the later lines and their numbers down.
    ' anStatements is only resized, not shifted, because the slots after nLineIndex are not
    ' classified yet. Example: words "a = 1 : b = 2" with comment "' note" leave "a = 1" here and
    ' insert "b = 2 ' note" after it, so the comment travels with the last part.
    If nLastSep >= 0 Then
        'Expand arrays
        ReDim Preserve asLines(asLines.Length)
        ' Both parallel arrays are sized from the new asLines length so their indexes stay
        ' aligned.
        ReDim Preserve anLineNumber(asLines.Length - 1)
        ReDim Preserve anStatements(asLines.Length - 1)

        ' Moves from the end backwards so no line is overwritten before it has been copied.
        For i = asLines.Length - 2 To nLineIndex + 1 Step -1
          asLines(i + 1) = asLines(i)
          anLineNumber(i + 1) = anLineNumber(i)
        Next

        ' The tail takes every word after the ':' plus the comment, which GetWords will strip
        ' again when the tail is re-read.
        asLines(nLineIndex + 1) = (String.Join(" ", asWords, nLastSep + 1, asWords.Length - nLastSep - 1).Trim() & " " & sComment).Trim()
        asLines(nLineIndex) = String.Join(" ", asWords, 0, nLastSep).Trim()
        ' The inserted line keeps the source line number of the line it came from, so errors in
        ' "a=1 : b=" are reported on the original line.
        anLineNumber(nLineIndex + 1) = nOrigLineNumber

        'Recursively split the rest of the line
        asWords = GetWords(asLines(nLineIndex + 1), sComment)
        ' Re-reading the tail splits any further separators, so "a=1 : b=2 : c=3" ends up as three
        ' lines.
        ProcessLineSeparator(asWords, sComment, nLineIndex + 1, nOrigLineNumber, asLines, anLineNumber, anStatements)
    End If
  End Sub

  '-------------------------------------------------------------------------
  Private Shared Function IsIfSingleLine(ByVal asWords() As String) As Boolean

    'If there's no "Then" -> Not single line
    Dim nThen = -1
    ' Finds the first "Then"; any word after it other than ':' makes this a one-line If. Examples:
    ' "If x = 1 Then y = 2" gives True, "If x = 1 Then" gives False, and "If x = 1 Then : y = 2"
    ' gives False, and the ':' split then puts "y = 2" on its own line inside the block.
    For i As Integer = 0 To asWords.Length - 1
      If (StrComp(asWords(i).Trim(), "Then", CompareMethod.Text) = 0) Then
        nThen = i
        Exit For
      End If
    Next

    If nThen >= 0 Then
      'There is a "Then".
      If (nThen < asWords.Length - 1) AndAlso
         (asWords(nThen + 1) <> ":") AndAlso (Not IsComment(asWords(nThen + 1))) Then
        'There are words after the "Then". Single line if statement.
        Return True
      Else
        'Nothing after the "Then". If block statement.
        Return False
      End If

    Else
      'There is no "Then". Not a single line if statement.
      Return False
    End If

  End Function

  '---------------------------------------------
  Private Shared Function CommentWithinLine(ByVal sLine As String) As Boolean
    ' Each '"' toggles the in-string flag, so a doubled "" inside a string toggles twice and
    ' leaves the state unchanged; the first apostrophe outside a string marks a comment.
    Dim bString As Boolean
    Dim asChars() = sLine.ToCharArray()

    For nIndex = 0 To asChars.Length - 1
      If (asChars(nIndex) = """"c) Then
        bString = Not bString
      ElseIf (asChars(nIndex) = "'"c AndAlso Not bString) Then
        Return True
      End If
    Next
    Return False
  End Function


  '-------------------------------------------------------------
  Private Shared Function ValidCode(ByVal anStatements() As enuVBStatements,
                                          ByVal asLines() As String, ByVal anLineNumber() As Integer, ByVal oInfo As CParseInfo) As Boolean
    ' AndAlso stops at the first failing check, so only that check's message is recorded.
    Return ValidateStructure(anStatements, anLineNumber, oInfo, 0) AndAlso
           ValidParenthesis(asLines, anLineNumber, oInfo) AndAlso
           ValidDoubleQuotes(asLines, anLineNumber, oInfo)
  End Function

  '-------------------------------------------------------------------------------
  Private Shared Function ValidateStructure(ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                            ByVal oInfo As CParseInfo, ByRef nLineIndex As Integer) As Boolean

    ' Checks nesting with one call per open block. nLineIndex is ByRef, so a nested call leaves
    ' the caller positioned on the nested block's closing line, and the caller's increment then
    ' steps past it. Only the top call, which starts at index 0, resets its state on a closing
    ' statement; a nested call returns True as soon as its own block closes.
    Dim bTopBlock = (nLineIndex = 0)
    ' Kind of the block this call is checking, or enuUnknown while outside any block.
    Dim nBlockStatement = enuVBStatements.enuUnknown 'Keeps track of open block statements, e.g. If, Do, For, etc.
    Dim nBlockLine As Integer = 0 'Used when reporting errors.
    Dim bOnElse As Boolean = False 'We are within a If/Else statement and we arrived at an "Else" statement

    ' No lines means nothing can be unbalanced.
    If (anStatements.Length = 0) Then Return True

    While nLineIndex < anStatements.Length

      Select Case anStatements(nLineIndex)

        ' These statements are rejected outright: the call returns the result of SetStatus for the
        ' first one found.
        Case enuVBStatements.enuContinue
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Continue' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuGoto
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'GoTo' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuWith
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'With' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuSynchLock
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'SynchLock' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuUsing
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Using' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuTry
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Try' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuCatch
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Catch' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuFinally
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Finally' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuEndTry
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'End Try' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuOnError
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'On Error' statement is not allowed in OmniLanguage/OmniScript.")
        Case enuVBStatements.enuResume
          Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Resume' statement is not allowed in OmniLanguage/OmniScript.")

        ' A second opener met inside an open block is handed to a recursive call, which returns on
        ' that block's closer. Example: For, If, End If, Next: the If is checked by the inner
        ' call, and this call then sees Next with nBlockStatement still enuFor.
        Case enuVBStatements.enuIfThen, enuVBStatements.enuSelect, enuVBStatements.enuFor, enuVBStatements.enuForEach,
             enuVBStatements.enuWhile, enuVBStatements.enuDoWhile, enuVBStatements.enuDoUntil, enuVBStatements.enuDo

          If (nBlockStatement <> enuVBStatements.enuUnknown) Then
            'We are already in a block statement! Must recursively call this sub
            If (ValidateStructure(anStatements, anLineNumbers, oInfo, nLineIndex) = False) Then Return False
          Else
            nBlockStatement = anStatements(nLineIndex)
            nBlockLine = anLineNumbers(nLineIndex)
          End If

        ' Case must sit directly in a Select at this level, and a Case after a Case Else in the
        ' same Select is rejected.
        Case enuVBStatements.enuCase
          If (nBlockStatement <> enuVBStatements.enuSelect) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bOnElse = True) Then
            Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'Case' cannot follow 'Case Else' in the same 'Select' statement.")
          End If

        Case enuVBStatements.enuCaseElse
          If (nBlockStatement <> enuVBStatements.enuSelect) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          bOnElse = True

        ' A closer is accepted only when it matches the block this call opened, e.g. End Select
        ' inside an open For gives the End Select message.
        Case enuVBStatements.enuSelectEndSelect
          If (nBlockStatement <> enuVBStatements.enuSelect) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown
          bOnElse = False

        ' Else and ElseIf need an open block If; once an Else has been seen, a later ElseIf is
        ' rejected.
        Case enuVBStatements.enuIfElse
          If (nBlockStatement <> enuVBStatements.enuIfThen) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          bOnElse = True

        Case enuVBStatements.enuIfElseIf
          If (nBlockStatement <> enuVBStatements.enuIfThen) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bOnElse = True) Then
            Return SetStatus(oInfo, anLineNumbers(nLineIndex), "'ElseIf' cannot follow 'Else' in the same 'If' statement.")
          End If

        Case enuVBStatements.enuEndIf
          If (nBlockStatement <> enuVBStatements.enuIfThen) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown
          bOnElse = False

        ' Next closes both For and For Each.
        Case enuVBStatements.enuNext
          If Not (nBlockStatement = enuVBStatements.enuFor OrElse nBlockStatement = enuVBStatements.enuForEach) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown

        Case enuVBStatements.enuEndWhile
          If (nBlockStatement <> enuVBStatements.enuWhile) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown

        ' A bare Loop closes any Do form, while Loop While and Loop Until below close only a bare
        ' Do, so "Do While x ... Loop Until y" is rejected.
        Case enuVBStatements.enuLoop
          If Not (nBlockStatement = enuVBStatements.enuDoWhile OrElse nBlockStatement = enuVBStatements.enuDoUntil OrElse nBlockStatement = enuVBStatements.enuDo) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown

        Case enuVBStatements.enuLoopWhile
          If (nBlockStatement <> enuVBStatements.enuDo) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown

        Case enuVBStatements.enuLoopUntil
          If (nBlockStatement <> enuVBStatements.enuDo) Then Return SetStatus(oInfo, anLineNumbers(nLineIndex), MissingStatement(anStatements(nLineIndex)))
          If (bTopBlock = False) Then Return True  'in a sub-block, it must be closing its own block
          nBlockStatement = enuVBStatements.enuUnknown

        ' These kinds need no nesting check and are accepted as they are.
        Case enuVBStatements.enuUnknown
        Case enuVBStatements.enuDeclaration
        Case enuVBStatements.enuIfThenSingleLine
        Case enuVBStatements.enuExitSelect
        Case enuVBStatements.enuExitFor
        Case enuVBStatements.enuExitWhile
        Case enuVBStatements.enuExitDo
        Case enuVBStatements.enuComment
        Case enuVBStatements.enuEmptyLine
        Case enuVBStatements.enuReturn
        Case enuVBStatements.enuCallStatement
        Case enuVBStatements.enuAssignment
        Case enuVBStatements.enuPragma

        Case Else
          SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid statement.")

      End Select

      ' Also steps past the closing line that a nested call stopped on.
      nLineIndex += 1

    End While

    ' A block still open at the end of the input is reported at its opening line, e.g. an If with
    ' no End If gives "'If' must end with a matching 'End If'." on the If line.
    If (nBlockStatement <> enuVBStatements.enuUnknown) Then Return SetStatus(oInfo, nBlockLine, MissingStatement(nBlockStatement))
    Return True

  End Function

  '-----------------------------------------------------------------
  Private Shared Function ValidParenthesis(ByVal asLines() As String, ByVal anLineNumber() As Integer, ByVal oInfo As CParseInfo) As Boolean

    ' Counts parentheses per line, after continuation lines have been joined; parentheses inside
    ' string literals are ignored.
    For nLine As Integer = 0 To asLines.Length - 1
      ' Lines with no parentheses at all are skipped without scanning.
      If (asLines(nLine).Contains("(") Or asLines(nLine).Contains(")")) Then
        Dim nOpenParenthesis As Integer = 0
        Dim asChars() As Char = asLines(nLine).Trim().ToCharArray()

        Dim bInString As Boolean = False

        For nIndex As Integer = 0 To asChars.Length - 1
          If (asChars(nIndex) = """"c) Then
            bInString = Not bInString
          End If
          If (asChars(nIndex) = "("c AndAlso Not bInString) Then
            nOpenParenthesis += 1
          End If
          If (asChars(nIndex) = ")"c AndAlso Not bInString) Then
            nOpenParenthesis -= 1
          End If

          'Stop reading when we find a comment
          If (asChars(nIndex) = "'") Then
            Exit For
          End If

          ' A ')' with no open '(' before it fails at once, e.g. ") (" fails on its first
          ' character even though the totals match.
          If (nOpenParenthesis < 0) Then
            SetStatus(oInfo, anLineNumber(nLine), "Too many closing parenthesis ')'.")
            Return False
          End If
        Next

        ' Any '(' still open at the end of the line is an error, so a parenthesised expression
        ' cannot span separate lines unless they were joined with '_'.
        If (nOpenParenthesis <> 0) Then
          SetStatus(oInfo, anLineNumber(nLine), "Missing closing parenthesis ')'.")
          Return False
        End If
      End If
    Next

    Return True
  End Function


  '--------------------------------------------------------------------
  Private Shared Function ValidDoubleQuotes(ByVal asLines() As String, ByVal anLineNumber() As Integer, ByVal oInfo As CParseInfo) As Boolean

    ' Requires an even number of double quotes before any comment. A doubled "" inside a string
    ' adds two and keeps the count even.
    For nLine As Integer = 0 To asLines.Length - 1
      If (asLines(nLine).Contains("""")) Then
        Dim nNumDblQuotes As Integer = 0
        Dim asChars() As Char = asLines(nLine).Trim().ToCharArray()

        For nIndex As Integer = 0 To asChars.Length - 1
          If (asChars(nIndex) = """"c) Then
            nNumDblQuotes += 1
          End If

          'Stop reading when we find a comment
            If (asChars(nIndex) = "'" AndAlso nNumDblQuotes Mod 2 = 0) Then Exit For

        Next

        ' An odd count means a string literal is left open. Example: x = "it's" has one quote when
        ' the apostrophe is reached, so scanning goes on, and the final count of 2 passes.
        If (nNumDblQuotes Mod 2 = 1) Then
          SetStatus(oInfo, anLineNumber(nLine), "Missing double quote.")
          Return False
        End If

      End If
    Next

    Return True
  End Function
#End Region

#Region "Private methods"

  '----------------------------------------------------------------------------------------------------------
  Private Shared Function MissingStatement(ByVal nPrevStatement As enuVBStatements) As String
    ' Builds the nesting error text. It is called both with an unclosed opener, from the end of
    ' ValidateStructure, and with a clause or closer that has no matching opener; kinds not listed
    ' give "Missing statement: " followed by the enum's number.
    Select Case nPrevStatement
      Case enuVBStatements.enuIfThen : Return "'If' must end with a matching 'End If'."

      Case enuVBStatements.enuSelect : Return "'Select Case' must end with a matching 'End Select'."

      Case enuVBStatements.enuFor : Return "'For' must end with a matching 'Next'."
      Case enuVBStatements.enuForEach : Return "'For Each' must end with a matching 'Next'."

      Case enuVBStatements.enuWhile : Return "'While' must end with a matching 'End While'."

      Case enuVBStatements.enuDoWhile : Return "'Do While' must end with a matching 'Loop'."
      Case enuVBStatements.enuDoUntil : Return "'Do Until' must end with a matching 'Loop'."
      Case enuVBStatements.enuDo : Return "'Do' must end with a matching 'Loop While' or 'Loop Until'."

      Case enuVBStatements.enuCase : Return "'Case' can only appear inside a 'Select Case' statement."
      Case enuVBStatements.enuCaseElse : Return "'Case Else' can only appear inside a 'Select Case' statement."
      Case enuVBStatements.enuSelectEndSelect : Return "'End Select' must be preceded by a matching 'Select Case'."

      Case enuVBStatements.enuIfElse : Return "'Else' must be preceded by a matching 'If' or 'ElseIf'."
      Case enuVBStatements.enuIfElseIf : Return "'ElseIf' must be preceded by a matching 'If' or 'ElseIf'."
      Case enuVBStatements.enuEndIf : Return "'End If' must be preceded by a matching 'If'."

      Case enuVBStatements.enuNext : Return "'Next' must be preceded by a matching 'For'."
      Case enuVBStatements.enuEndWhile : Return "'End While' must be preceded by a matching 'While'."
      Case enuVBStatements.enuLoop : Return "'Loop' must be preceded by a matching 'Do'."
      Case enuVBStatements.enuLoopWhile : Return "'Loop While' must be preceded by a matching 'Do'."
      Case enuVBStatements.enuLoopUntil : Return "'Loop Until' must be preceded by a matching 'Do'."

      Case Else : Return "Missing statement: " & nPrevStatement

    End Select
  End Function

#Region "Token-izing code"


  '--------------------------------------------
  Private Shared Function TokenizeLines(ByVal asLines() As String, ByVal anStatements() As enuVBStatements,
                                        ByVal anLineNumbers() As Integer, ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                                        ByVal colVars As SortedList(Of String, TypeDeclInfo), ByRef nParamIndex As Integer,
                                        ByVal oInfo As CParseInfo) As CStatements
                                                     
    ' Builds statements for lines nStartLine to nEndLine and stops at the first error. Block
    ' handlers get nLine ByRef and leave it on the block's closing line, so the increment at the
    ' end of the loop steps past the whole block. Clause and closing lines are normally consumed
    ' by those handlers; one that reaches this loop becomes CStatementInvalidSyntax. nStartLine is
    ' set on return to the first line not processed.
    Dim asWords() As String
    Dim oRetVal As New CStatements
    Dim oStatement As CStatementBase = Nothing
    Dim nLine As Integer
    Dim sComment As String = ""
    
    nLine = nStartLine
    ' Stops early on a Nothing line or once an error has been recorded.
    While nLine <= nEndLine AndAlso asLines(nLine) IsNot Nothing AndAlso oInfo.oStatus.bOK

      ' The comment of this line is captured here and attached to the statement below.
      asWords = GetWords(asLines(nLine), sComment)
      oStatement = Nothing

      Select Case anStatements(nLine)
        ' Declarations add their names to colVars at once, so later lines in this range can use
        ' them.
        Case enuVBStatements.enuDeclaration : oStatement = TokenizeVariableDeclaration(asLines, anStatements, anLineNumbers, asWords, nLine, colVars, oInfo)
      

        Case enuVBStatements.enuReturn : oStatement = TokenizeReturn(asLines, anStatements, anLineNumbers, asWords, nLine, colVars, oInfo)

        Case enuVBStatements.enuCallStatement : oStatement = TokenizeCallStatement(asLines, anStatements, anLineNumbers, asWords, nLine, colVars, oInfo)

        Case enuVBStatements.enuAssignment : oStatement = TokenizeAssignment(asLines, anStatements, anLineNumbers, asWords, nLine, colVars, oInfo)

        Case enuVBStatements.enuComment  'comments are dropped
          oStatement = New CStatementLiteral("")

        Case enuVBStatements.enuEmptyLine : oStatement = New CStatementLiteral("")
        ' Lines left unclassified after an error become invalid-syntax statements holding the raw
        ' text.
        Case enuVBStatements.enuUnknown : oStatement = New CStatementInvalidSyntax(asLines(nLine))

        ' The ByRef counter gives each #Param here the next index; nested block calls pass 0, so
        ' their parameters count from 0 separately.
        Case enuVBStatements.enuPragma : oStatement = TokenizePragma(asLines(nLine), asWords, anLineNumbers, nLine, colVars, oInfo, nParamIndex)

        Case enuVBStatements.enuIfThenSingleLine 'If statement on single line
          ' nLine is passed twice, as the line index and as the ByRef start line, and the
          ' single-line handler leaves it unchanged.
          oStatement = TokenizeIfSingleLine(asLines, anStatements, anLineNumbers, asWords, nLine, sComment, nLine, colVars, oInfo)

        ' Block handlers scan forward up to nEndLine for their closing line and move nLine onto
        ' it.
        Case enuVBStatements.enuIfThen : oStatement = TokenizeIfThenElse(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)
          
        Case enuVBStatements.enuIfElse, enuVBStatements.enuIfElseIf, enuVBStatements.enuEndIf ' won't get here
          oStatement = New CStatementInvalidSyntax(asLines(nLine))

        ' Both For forms share one handler, which tells them apart again from anStatements.
        Case enuVBStatements.enuFor : oStatement = TokenizeFor(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)
        Case enuVBStatements.enuForEach : oStatement = TokenizeFor(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)

        Case enuVBStatements.enuExitFor : oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitFor)
        Case enuVBStatements.enuNext : oStatement = New CStatementInvalidSyntax(asLines(nLine))

        Case enuVBStatements.enuWhile : oStatement = TokenizeWhile(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)

        Case enuVBStatements.enuExitWhile : oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitWhile)
        Case enuVBStatements.enuEndWhile : oStatement = New CStatementInvalidSyntax(asLines(nLine))

        Case enuVBStatements.enuDo : oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)
        Case enuVBStatements.enuDoWhile : oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)
        Case enuVBStatements.enuDoUntil : oStatement = TokenizeDo(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)

        Case enuVBStatements.enuExitDo : oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitDo)

        Case enuVBStatements.enuLoop : oStatement = New CStatementInvalidSyntax(asLines(nLine))
        Case enuVBStatements.enuLoopWhile : oStatement = New CStatementInvalidSyntax(asLines(nLine))
        Case enuVBStatements.enuLoopUntil : oStatement = New CStatementInvalidSyntax(asLines(nLine))

        Case enuVBStatements.enuSelect : oStatement = TokenizeSelectCase(asLines, anStatements, anLineNumbers, asWords, nLine, nEndLine, colVars, oInfo)
        Case enuVBStatements.enuSelectEndSelect : oStatement = New CStatementInvalidSyntax(asLines(nLine))
        Case enuVBStatements.enuCase : oStatement = New CStatementInvalidSyntax(asLines(nLine))
        Case enuVBStatements.enuCaseElse : oStatement = New CStatementInvalidSyntax(asLines(nLine))
        Case enuVBStatements.enuExitSelect : oStatement = New CStatementExit(CStatementExit.enuExitType.enuExitSelect)

        ' The status message includes the numeric value of the unhandled kind.
        Case Else
          oStatement = New CStatementLiteral("Not Handled: " & anStatements(nLine))
          SetStatus(oInfo, anLineNumbers(nLine), "Invalid parser limitation: case statement not handled: " & anStatements(nLine))

      End Select

      ' Every statement, including the empty literals made for blank and comment-only lines,
      ' carries the text of this line's comment.
      oStatement.Comment = sComment
      ' After a block handler, nLine is the closing line, so that is the number passed here.
      oStatement.SetUnassignedLineNumbers(anLineNumbers(nLine))
      oRetVal.Add(oStatement)
      nLine += 1
    End While

    ' Tells the caller where scanning stopped.
    nStartLine = nLine
    Return oRetVal

  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizeVariableDeclaration(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                           ByVal asWords() As String, ByVal nStartLine As Integer,
                                           ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Handles "Dim a As T", "Dim a As T = expr" and "Dim a, b, c As T", with further groups after
    ' commas. Each pass of the loop finds the next "As" from nIndex, resolves the type, declares
    ' one variable or a list, and moves nIndex past the group. Every name is added to colVars as
    ' it is declared, so later groups on the same line see it. The result is a CStatements with
    ' one CStatementVariableDeclaration per variable.
    Dim oStatements As CStatements = New CStatements()
    Dim nAccess As CStatementVariableDeclaration.enuAccess = CStatementVariableDeclaration.enuAccess.enuDim

    Dim nSeparator As Integer
    Dim oType As System.Type
    Dim oExpr As CExprBase
    Dim sVariable As String
    Dim nIndex = 1

    If (asWords.Length < 2) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    End If

    Select Case asWords(0)
      Case "Dim" : nAccess = CStatementVariableDeclaration.enuAccess.enuDim
      Case "Const" : nAccess = CStatementVariableDeclaration.enuAccess.enuConst
      Case Else
        SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
    End Select

    Do

      oType = Nothing
      ' VB alias names are mapped to .NET names, then Type.GetType is tried ignoring case, first
      ' with the name as given and then with "System." in front. Example: "Double" fails alone and
      ' resolves as "System.Double"; "Integer" becomes "Int32" and resolves as "System.Int32".
      For nSeparator = nIndex To asWords.Length - 2

        If (asWords(nSeparator) = "As") Then
          'Replace VB type names with their .NET names
          If (asWords(nSeparator + 1) = "Integer") Then asWords(nSeparator + 1) = "Int32"
          If (asWords(nSeparator + 1) = "Long") Then asWords(nSeparator + 1) = "Int64"
          If (asWords(nSeparator + 1) = "Date") Then asWords(nSeparator + 1) = "DateTime"
          oType = System.Type.GetType(FixTypeCase(asWords(nSeparator + 1)), False, True)
          If (oType Is Nothing) Then oType = System.Type.GetType(FixTypeCase("System." & asWords(nSeparator + 1)), False, True)
          Exit For
        End If

      Next

      ' If no "As" was met, the For leaves nSeparator on the last word. Example: "Dim x As" ends
      ' with nSeparator on that final "As", passes this test, and then fails below with "Type
      ' expected.".
      If (asWords(nSeparator) <> "As") Then
        SetStatus(oInfo, anLineNumbers(nStartLine), "'As' expected.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      End If

      If (nSeparator + 1 >= asWords.Length) Then
        SetStatus(oInfo, anLineNumbers(nStartLine), "Type expected.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      ElseIf (nSeparator = 1) Then
        SetStatus(oInfo, anLineNumbers(nStartLine), "Variable name expected.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      ElseIf (oType Is Nothing) Then

          SetStatus(oInfo, anLineNumbers(nStartLine), "Type '" + asWords(nSeparator + 1) + "' is not defined.")
          Return New CStatementInvalidSyntax(asLines(nStartLine))
      End If

      ' Exactly one word between nIndex and "As" means a single variable. Example: "Dim x As
      ' Integer = 5" has "As" at 2 and "=" at 4, so the initializer is word 5, and nIndex moves
      ' past the end of the line.
      If (nSeparator - nIndex = 1) Then
        'Single variable, optionally with an initial value like "Dim x As Integer = 5"
        If (nSeparator + 3 < asWords.Length AndAlso asWords(nSeparator + 2) = "=") Then

          Dim nComma As Integer
          ' The comma search starts at the second word of the initializer, so an initializer
          ' always has at least one word; a comma ends it and starts the next group.
          For nComma = nSeparator + 4 To asWords.Length - 1
            If asWords(nComma) = "," Then Exit For
          Next

          sVariable = FixVariableNames(asWords(nSeparator - 1))
          If (ValidateVariable(sVariable, anLineNumbers(nStartLine), colVars, oInfo)) = False Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
          End If
          oExpr = TokenizeExpression(String.Join(" ", asWords, nSeparator + 3, nComma - nSeparator - 3),
                                     colVars, oInfo, anLineNumbers(nStartLine))
          If (oExpr Is Nothing) Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
          End If
          oStatements.Add(New CStatementVariableDeclaration(sVariable, oType, nAccess, oExpr))
          ' The variable is added only after its initializer has been tokenized, so the
          ' initializer cannot refer to the variable being declared.
          colVars.Add(sVariable, New TypeDeclInfo(sVariable, True, False, False, oType, Nothing))
          nIndex = nComma + 1

        Else
          sVariable = FixVariableNames(asWords(nSeparator - 1))
          If (ValidateVariable(sVariable, anLineNumbers(nStartLine), colVars, oInfo)) = False Then
            Return New CStatementInvalidSyntax(asLines(nStartLine))
          End If
          oStatements.Add(New CStatementVariableDeclaration(sVariable, oType, nAccess))
          colVars.Add(sVariable, New TypeDeclInfo(sVariable, False, False, False, oType, Nothing))
          ' Skips "As", the type name and the comma after them. Example: in "Dim a As Double, b As
          ' Long" nIndex moves from 1 to 5, the position of b.
          nIndex = nSeparator + 3
        End If

      Else
        'Support multiple variable definitions: Dim a,b,c As Double
        For nComma = nIndex To nSeparator - 1 Step 2
          ' Names sit at every second word from nIndex, each followed by ',' or directly by "As".
          ' Example: "Dim a, b As Double" declares a at 1 and b at 3; "Dim a(3) As Double" meets
          ' "(" and is rejected as an array declaration.
          If (nComma + 1 = nSeparator OrElse asWords(nComma + 1) = ",") Then
            sVariable = FixVariableNames(asWords(nComma))
            If (ValidateVariable(sVariable, anLineNumbers(nStartLine), colVars, oInfo)) = False Then
              Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
            oStatements.Add(New CStatementVariableDeclaration(sVariable, oType, nAccess))
            colVars.Add(sVariable, New TypeDeclInfo(sVariable, False, False, False, oType, Nothing))
          ElseIf (asWords(nComma + 1) = "(") Then
            SetStatus(oInfo, anLineNumbers(nStartLine), "Array declarations are not supported.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
          Else
            SetStatus(oInfo, anLineNumbers(nStartLine), "Invalid syntax for variable declaration.")
            Return New CStatementInvalidSyntax(asLines(nStartLine))
          End If
        Next
        nIndex = nSeparator + 3
      End If

      ' A trailing comma with nothing after it, as in "Dim a As Double,", leaves nIndex at the
      ' word count with a ',' before it.
      If (asWords.Length - nIndex = 0 AndAlso asWords(nIndex - 1) = ",") Then
        SetStatus(oInfo, anLineNumbers(nStartLine), "Variable declaration expected.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      End If

    Loop While (asWords.Length - nIndex > 0)

    Return oStatements

  End Function

  Private Shared Function ValidateVariable(ByVal sVariable As String, ByVal nLineNumber As Integer,
                                           ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As Boolean
    ' The length test comes first because IsName reads the first character without checking it
    ' exists. The checks run in order: name syntax, reserved word, duplicate.
    If (sVariable.Length = 0 OrElse IsName(sVariable, False) = False) Then
      SetStatus(oInfo, nLineNumber, "Identifier expected.")
      Return False
    ElseIf (IsReservedKeyword(oInfo, sVariable, oInfo.oReturnType)) Then
      SetStatus(oInfo, nLineNumber, "Keyword '" & sVariable & "' is a reserved keyword, and is not valid as an identifier.")
      Return False
    ElseIf (colVars.ContainsKey(sVariable)) Then
      SetStatus(oInfo, nLineNumber, "Local variable '" & sVariable & "' is already declared in the current block.")
      Return False
    Else
      Return True
    End If
  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizePragma(ByVal sLine As String, ByVal asWords() As String, ByVal anLineNumbers() As Integer,
                                         ByVal nLineIndex As Integer, ByVal colVars As SortedList(Of String, TypeDeclInfo),
                                         ByVal oInfo As CParseInfo, ByRef nParamIndex As Integer) As CStatementBase
    ' Turns a '#' directive line into a CStatementPragma. The plain directives keep the raw line
    ' text, #Param declares a parameter variable with its values, and #Description and #ShortName
    ' keep one text value.
    Dim oRetVal As CStatementBase
    Dim sDescription As String
    Dim sName As String
    Dim asVarNames() As String
    Dim i As Integer

    If (asWords.Length >= 2) Then
        Select Case asWords(1)

            Case "Indicator", "System", "Stop", "NamedFormula", "Float", "Boolean",
            "Filter", "ColorCharts", "TradePlans", "TechnicalFormula", "Measurement",
            "OmniPilot", "NamedFormulaTradeRanking", "NamedFormulaMarketState", "NamedFormulaTradeFiltering"
                ' These directives carry no data that is checked here; the raw line is stored as
                ' it is.
                oRetVal = New CStatementPragma(CStatementPragma.enuPragmaType.enuOther, sLine)

            Case "Param"
                'Syntax: #Param "name" values...

                If (asWords.Length < 3) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter name expected.")
                    Return New CStatementInvalidSyntax(sLine)
                End If
                ' Example: #Param "Len" 14 arrives as the words "#", "Param", """Len""", "14". The
                ' quotes are removed to give the name Len, and the values list is {"14"}.
                sName = asWords(2).Trim()
                ' A fully quoted name with at least one character inside is unquoted; a bare name
                ' is used as written; a name with a stray quote on one side only, or "" with
                ' nothing inside, is rejected.
                If (sName.StartsWith("""") AndAlso sName.EndsWith("""") AndAlso sName.Length > 2) Then
                    sName = sName.Substring(1, sName.Length - 2)
                ElseIf (sName.StartsWith("""") OrElse sName.EndsWith("""") OrElse sName.Length < 1) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter name '" & sName & "' needs to be enclosed in double quotes!")
                    Return New CStatementInvalidSyntax(sLine)
                End If

                ' A name already in colVars gets this parameter-specific message before
                ' ValidateVariable's general checks run.
                If colVars.ContainsKey(sName) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameter '" + sName + "' is already declared in the current block.")
                    Return New CStatementInvalidSyntax(sLine)
                ElseIf (Not ValidateVariable(sName, anLineNumbers(nLineIndex), colVars, oInfo)) Then
                    Return New CStatementInvalidSyntax(sLine)
                End If

                'Add param variable
                colVars.Add(sName, New TypeDeclInfo(sName, True, False, False, GetType(Single), Nothing))

                'The remaining words are the parameter values
                ReDim asVarNames(asWords.Length - 4)
                ' Copies every word after the name; a directive with no values gives an empty
                ' array.
                Array.Copy(asWords, 3, asVarNames, 0, asVarNames.Length)

                'Make sure param variable isn't referencing any vars
                For i = 0 To asVarNames.Length - 1
                    ' Each value is rejected if it is a known variable (the parameter itself
                    ' included), a reserved keyword other than True and False, or text with a dot
                    ' that is neither a number nor a string. Example: #Param "Len" Close fails
                    ' because Close is reserved.
                    If (IsVariable(asVarNames(i), colVars) OrElse
                     (IsReservedKeyword(oInfo, asVarNames(i), Nothing) AndAlso (StrComp(asVarNames(i), "True", CompareMethod.Text) <> 0 AndAlso
                                                                       StrComp(asVarNames(i), "False", CompareMethod.Text) <> 0)) OrElse
                      ((Not IsNumber(asVarNames(i))) AndAlso (Not IsStringLiteral(asVarNames(i))) AndAlso InStr(asVarNames(i), ".") > 0)) Then
                        SetStatus(oInfo, anLineNumbers(nLineIndex), "Parameters cannot reference other variables or parameters: '" & asVarNames(i) & "'.")
                        Return New CStatementInvalidSyntax(sLine)
                    End If
                Next

                nParamIndex += 1
                oRetVal = New CStatementPragma(sName, nParamIndex - 1, asVarNames)

            ' GetWords makes a quoted string one word, so a quoted description is a single value;
            ' more than one word after #Description is an error. The text keeps its quotes, and a
            ' bare #Description joins zero words into an empty string.
            Case "Description"
                If (asWords.Length > 3) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "#Description takes only one parameter.")
                    Return New CStatementInvalidSyntax(sLine)
                End If

                'force the description to be 1 string, assume all remaining words are the description string
                'the string doesn't have to be quoted.  it can contain any character(s)
                sDescription = String.Join(" ", asWords, 2, asWords.Length - 2) 'start at 2 to avoid the "Description" part of #Description
                oRetVal = New CStatementPragma(CStatementPragma.enuPragmaType.enuDescription, sDescription)

            Case "ShortName"
                If (asWords.Length > 3) Then
                    SetStatus(oInfo, anLineNumbers(nLineIndex), "#ShortName takes only one parameter.")
                    Return New CStatementInvalidSyntax(sLine)
                End If

                'force the short name to be 1 string, assume all remaining words are the short name string
                'the string doesn't have to be quoted.  it can contain any character(s)
                sDescription = String.Join(" ", asWords, 2, asWords.Length - 2) 'start at 2 to avoid the "ShortName" part of #ShortName
                oRetVal = New CStatementPragma(CStatementPragma.enuPragmaType.enuShortName, sDescription)

            Case Else
                SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid # directive ('#" & asWords(1) & ").")
                Return New CStatementInvalidSyntax(sLine)

        End Select

    Else
        SetStatus(oInfo, anLineNumbers(nLineIndex), "Invalid # directive!")
        oRetVal = New CStatementInvalidSyntax(sLine)
    End If

    Return oRetVal

  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizeReturn(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer, ByVal asWords() As String,
                                         ByRef nStartLine As Integer,
                                         ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase

    ' The value is every word after "Return". When oInfo.oReturnType is Nothing, only a bare
    ' Return is allowed and it carries an empty literal; otherwise a value is required and is
    ' tokenized as an expression.
    Dim sExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim()
    If (oInfo.oReturnType Is Nothing) Then
     
      If (sExpr.Trim().Length = 0) Then
        Return New CStatementReturn(New CExprLiteral(""))
      Else
        SetStatus(oInfo, anLineNumbers(nStartLine), "'Return' statement cannot return a value.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      End If
   
    ElseIf (sExpr.Length = 0) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "'Return' statement must return a value.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))

    Else
      Dim oExpr As CExprBase = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nStartLine))
      If (oExpr Is Nothing) Then
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      End If
      Return New CStatementReturn(oExpr)
    End If

  End Function

  '-----------------------------------------------------------
  Private Shared Function TokenizeCallStatement(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                                ByVal asWords() As String, ByRef nStartLine As Integer,
                                                ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' A leading "Call" is skipped, so "Call F(1)" and "F(1)" give the same statement.
    Dim nStartIndex As Integer
    If (asWords(0) = "Call") Then nStartIndex = 1 Else nStartIndex = 0

    Dim sExpr = String.Join(" ", asWords, nStartIndex, asWords.Length - nStartIndex)
    If (sExpr.Length = 0) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    Else
      Dim oExpr As CExprBase = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nStartLine))
      ' The expression must parse to a function call at its top level: "x + 1" is rejected, while
      ' a bare undeclared name such as "MyProc" passes because ConvertToRPN makes it a
      ' zero-argument function.
      If (oExpr Is Nothing) Then
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      ElseIf (Not (TypeOf oExpr Is CExprFunctionCall)) Then
        SetStatus(oInfo, anLineNumbers(nStartLine), "Expression is not a method.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
      Else
        Return New CStatementCall(DirectCast(oExpr, CExprFunctionCall))
      End If
    End If

  End Function

  '-----------------------------------------------------------
  Private Shared Function TokenizeAssignment(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                             ByVal asWords() As String, ByRef nStartLine As Integer,
                                             ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Splits the words at the assignment word found by IsAssignment: the words before it are the
    ' target, the words after it are the value. Compound operators are expanded into a plain
    ' assignment of target op value, e.g. "x += 2" becomes x = x + 2 with a clone of the target on
    ' the left.
    Dim nSeparator As Integer

    ' The result is ignored because the line was classed as an assignment only after the same test
    ' succeeded.
    IsAssignment(asWords, nSeparator)
    Dim sAssignToExpr = String.Join(" ", asWords, 0, nSeparator)
    Dim sValueExpr = String.Join(" ", asWords, nSeparator + 1, asWords.Length - nSeparator - 1)

    Dim oAssignToExpr = TokenizeExpression(sAssignToExpr, colVars, oInfo, anLineNumbers(nStartLine))

    If (oAssignToExpr Is Nothing) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "Syntax error. No expression found to assign to.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    ElseIf (UsesBaroffset(oAssignToExpr)) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "Syntax error. Left hand side of an assignment cannot use the bar-offset operator.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    End If

    ' The value is tokenized only after the target has passed both checks.
    Dim oValueExpr As CExprBase = TokenizeExpression(sValueExpr, colVars, oInfo, anLineNumbers(nStartLine))
    If (oValueExpr Is Nothing) Then
      SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected. No assignment expression found.")
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    End If

    'Expand expression
    Select Case asWords(nSeparator)
      Case "=" 'do nothing
      Case "+="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuAdd, oValueExpr)
      Case "-="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuSubstract, oValueExpr)
      Case "*="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuMultiply, oValueExpr)
      Case "/="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuDivide, oValueExpr)
      Case "\="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuIntDivide, oValueExpr)
      Case "^="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuPowerOf, oValueExpr)
      Case "<<="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuBitwiseShiftLeft, oValueExpr)
      Case ">>="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuBitwiseShiftRight, oValueExpr)
      Case "&="
        oValueExpr = New CExprOperator(oAssignToExpr.Clone(), CExprOperator.enuOperator.enuConcatenate, oValueExpr)
      Case Else
        SetStatus(oInfo, anLineNumbers(nStartLine), "Syntax error. '" & asWords(nSeparator) & "' is an improper assignment.")
        Return New CStatementInvalidSyntax(asLines(nStartLine))
    End Select

    Return New CStatementAssignment(oAssignToExpr, oValueExpr)

  End Function

  '----------------------------------------------------------------------------------------------
  Private Shared Function TokenizeIfSingleLine(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer, ByVal asWords() As String, ByVal nLineIndex As Integer,
                       ByVal sComment As String, ByRef nStartLine As Integer,
                       ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase

    ' Builds a one-branch If whose Then and optional Else parts were tokenized from the same line;
    ' the End If line number is this same line.
    Dim oIfExpr As CExprBase = Nothing
    Dim oThenStatement As CStatementBase = Nothing
    Dim oElseStatement As CStatementBase = Nothing

    If (GetIfExpressions(asWords, anLineNumbers(nLineIndex), sComment, True, oIfExpr, oThenStatement, oElseStatement, colVars, oInfo) = False) Then
      Return New CStatementInvalidSyntax(asLines(nStartLine))
    End If

    Dim oStatement = New CStatementIf({oIfExpr}, {oThenStatement}, oElseStatement)
    oStatement.SetUnassignedLineNumbers(anLineNumbers(nLineIndex))
    oStatement.EndIfLineNumber = anLineNumbers(nLineIndex)

    Return oStatement
  End Function

  '-----------------------------------------------------------
  Private Shared Function TokenizeIfThenElse(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                             ByVal asWords() As String, ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                                             ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Scans from the If line and tracks nesting with nIfCount, so only ElseIf, Else and End If at
    ' depth 1 split branches. Each branch body is the line range between clause lines, handed to
    ' TokenizeLines, which handles nested Ifs itself. Example: If a, x=1, ElseIf b, x=2, Else,
    ' x=3, End If gives conditions {a, b}, bodies {x=1}, {x=2}, an Else body {x=3}, and nStartLine
    ' on End If.
    Dim nLine As Integer
    Dim nIfLine As Integer = -1, nEndIfLine As Integer = -1
    Dim nCount As Integer = 0, nIfCount = 0

    Dim aoIfExpressions() As CExprBase = Nothing
    Dim aoThenStatements() As CStatementBase = Nothing
    Dim oElseStatements As CStatementBase = Nothing
    Dim nElse As Boolean
    Dim sComment As String = ""

    For nLine = nStartLine To nEndLine
      Select Case anStatements(nLine)
        Case enuVBStatements.enuIfThen
          nIfCount += 1
          ' Only the outermost If sets up the arrays and parses its condition; nested Ifs only
          ' raise the depth.
          If (nIfCount = 1) Then
            nIfLine = nLine
            ReDim aoIfExpressions(nCount), aoThenStatements(nCount)
            Dim oThenStatement As CStatementBase = Nothing
            Dim oElseStatement As CStatementBase = Nothing 'Else statement is not allowed as single line statement
            If (GetIfExpressions(asWords, anLineNumbers(nLine), sComment, False, aoIfExpressions(nCount), oThenStatement, oElseStatement, colVars, oInfo) = False) Then
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If
        ' An ElseIf closes the body that runs from the previous clause line, then adds a slot for
        ' its own condition and body.
        Case enuVBStatements.enuIfElseIf
          If (nIfCount = 1) Then
            If (nIfLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'ElseIf' must be preceded by a matching 'If' or 'ElseIf'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            aoThenStatements(nCount) = TokenizeLines(asLines, anStatements, anLineNumbers, nIfLine + 1, nLine - 1, colVars, 0, oInfo)
            nCount += 1
            nIfLine = nLine

            ReDim Preserve aoIfExpressions(nCount), aoThenStatements(nCount)
            Dim oThenStatement As CStatementBase = Nothing
            Dim oElseStatement As CStatementBase = Nothing 'Else statement is not allowed as single line statement
            ' The ElseIf line's own words are read here, because asWords came in holding the If
            ' line.
            asWords = GetWords(asLines(nLine), sComment)
            If (GetIfExpressions(asWords, anLineNumbers(nLine), sComment, False, aoIfExpressions(nCount),
                         oElseStatement, oThenStatement, colVars, oInfo) = False) Then
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If
        ' Else closes the last condition's body and moves nIfLine onto the Else line so the Else
        ' body starts after it.
        Case enuVBStatements.enuIfElse
          If (nIfCount = 1) Then
            If (nIfLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'Else' must be preceded by a matching 'If' or 'ElseIf'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            aoThenStatements(nCount) = TokenizeLines(asLines, anStatements, anLineNumbers, nIfLine + 1, nLine - 1, colVars, 0, oInfo)
            aoThenStatements(nCount).SetUnassignedLineNumbers(anLineNumbers(nLine))
            nIfLine = nLine
            nElse = True
          End If
        ' The End If at depth 0 closes either the Else body or the last condition's body and ends
        ' the scan.
        Case enuVBStatements.enuEndIf
          nIfCount -= 1
          If (nIfCount = 0) Then
            If (nIfLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'End If' must be preceded by a matching 'If' or 'ElseIf'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            If (nElse = True) Then
              oElseStatements = TokenizeLines(asLines, anStatements, anLineNumbers, nIfLine + 1, nLine - 1, colVars, 0, oInfo)
              oElseStatements.SetUnassignedLineNumbers(anLineNumbers(nIfLine))
            Else
              aoThenStatements(nCount) = TokenizeLines(asLines, anStatements, anLineNumbers, nIfLine + 1, nLine - 1, colVars, 0, oInfo)
              aoThenStatements(nCount).SetUnassignedLineNumbers(anLineNumbers(nIfLine))
            End If
            nEndIfLine = nLine
            Exit For
          End If
      End Select
    Next

    If nIfCount > 0 Then
      SetStatus(oInfo, anLineNumbers(nLine), "Missing 'End If'.")
      Return New CStatementInvalidSyntax(asLines(nLine))
    Else
      ' Leaving nStartLine on End If lets TokenizeLines' increment continue after the whole block.
      nStartLine = nLine
      Dim oStatement = New CStatementIf(aoIfExpressions, aoThenStatements, oElseStatements)
      oStatement.EndIfLineNumber = anLineNumbers(nEndIfLine)
      Return oStatement
    End If

  End Function

  '------------------------------------------------------------------------------------------------
  Private Shared Function GetIfExpressions(ByVal asWords() As String, ByVal nLineNumber As Integer, ByVal sComment As String,
                           ByVal bSingleLine As Boolean, ByRef oIfExpr As CExprBase,
                           ByRef oThenStatement As CStatementBase, ByRef oElseStatement As CStatementBase,
                           ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As Boolean
    ' Finds the first "Then" after word 0 and the first "Else" after that Then. In single-line
    ' mode the Then and Else parts are tokenized as separate pieces of code through the recursive
    ' Tokenize. Example: "If a Then x = 1 Else x = 2" has Then at 2 and Else at 6, giving the
    ' condition "a", Then "x = 1" and Else "x = 2".
    Dim nIndex1 As Integer
    Dim nThen As Integer = -1, nElse As Integer = -1
    Dim sExpr As String, sThenStatement As String, sElseStatement As String

    oThenStatement = Nothing
    oElseStatement = Nothing
    For nIndex1 = 1 To asWords.Length - 1
      If asWords(nIndex1) = "Then" AndAlso nThen <= -1 Then nThen = nIndex1
      If asWords(nIndex1) = "Else" AndAlso nElse <= -1 AndAlso nThen >= 1 Then nElse = nIndex1
    Next

    If (bSingleLine) Then
      'Single Line If-Then-Else statement
      If (nThen < 0) Then
        SetStatus(oInfo, nLineNumber, "Missing 'Then'.")
        Return False
      End If
      sExpr = String.Join(" ", asWords, 1, nThen - 1)
      If (nElse >= 0) Then
        sThenStatement = String.Join(" ", asWords, nThen + 1, nElse - nThen - 1)
        oThenStatement = Tokenize(sThenStatement, nLineNumber, colVars, oInfo)
        ' Stops before the Else part when the Then part failed.
        If (Not oInfo.oStatus.bOK) Then Return False
        sElseStatement = String.Join(" ", asWords, nElse + 1, asWords.Length - nElse - 1)
        oElseStatement = Tokenize(sElseStatement, nLineNumber, colVars, oInfo)
      Else
        sThenStatement = String.Join(" ", asWords, nThen + 1, asWords.Length - nThen - 1)
        oThenStatement = Tokenize(sThenStatement, nLineNumber, colVars, oInfo)
      End If

    Else
      ' In block mode "Then" must be the last word, so "ElseIf x Then y = 1" fails here. Without a
      ' "Then", the condition runs to the end of the line. The two-word "Else If" form skips two
      ' words; the other forms skip one.
      If (nThen >= 0) Then
        'Block if statement
        If (nThen < asWords.Length - 1) Then
          SetStatus(oInfo, nLineNumber, "Syntax error: found words after 'Then' keyword.")
          Return False
        ElseIf asWords.Length >= 2 AndAlso asWords(0) = "Else" AndAlso asWords(1) = "If" Then
          'Else If ...
          sExpr = String.Join(" ", asWords, 2, nThen - 2)
        Else
          'If ...
          sExpr = String.Join(" ", asWords, 1, nThen - 1)
        End If

      ElseIf asWords.Length >= 2 AndAlso asWords(0) = "Else" AndAlso asWords(1) = "If" Then
        'Else If ...
        sExpr = String.Join(" ", asWords, 2, asWords.Length - 2)
      Else
        'If ...
        sExpr = String.Join(" ", asWords, 1, asWords.Length - 1)
      End If
    End If

    ' Gives this line's number to the nested parts wherever none was set.
    If (oThenStatement IsNot Nothing) Then oThenStatement.SetUnassignedLineNumbers(nLineNumber)
    If (oElseStatement IsNot Nothing) Then oElseStatement.SetUnassignedLineNumbers(nLineNumber)

    oIfExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)

    ' Success depends only on the condition parsing; in single-line mode errors in the Then or
    ' Else parts show up in oInfo.oStatus.
    Return oIfExpr IsNot Nothing
  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizeSelectCase(ByVal asLines() As String, ByVal anStatements() As enuVBStatements,
                                             ByVal anLineNumbers() As Integer, ByVal asWords() As String,
                         ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                         ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Scans to the matching End Select, tracking nesting with nSelect, and splits bodies at
    ' depth-1 Case lines. Case conditions are parsed by wrapping them as arguments of a call named
    ' "func", whose name is then blanked. Example: "Case 1, 4 To 100" becomes func(1, 4 To 100),
    ' giving the arguments 1 and a To operator joining 4 and 100.
    Dim nLine As Integer
    Dim oSelectExpr As CExprBase = Nothing
    Dim aoCaseExpr() As CExprBase = New CExprBase() {}
    Dim aoCaseBlocks() As CStatementBase = New CStatementBase() {}
    Dim oElseBlock As CStatementBase = Nothing
    Dim oCaseFnCall As CExprFunctionCall
    Dim sComment As String = ""
    Dim sExpr As String
    Dim nCase As Integer = -1
    Dim nSelect As Integer = 0, nCaseCount As Integer = 0
    Dim nElse As Boolean

    For nLine = nStartLine To nEndLine
      Select Case anStatements(nLine)
        Case enuVBStatements.enuSelect
          nSelect += 1
          If (nSelect = 1) Then
            'Select can be followed by a 'Case' keyword that can be ignored
            If asWords.Length >= 2 AndAlso asWords(1) = "Case" Then
              ' Optional "Case" after Select is skipped, so "Select x" and "Select Case x" are
              ' equivalent.
              sExpr = String.Join(" ", asWords, 2, asWords.Length - 2).Trim()
            Else
              sExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim()
            End If
            If (sExpr.Length = 0) Then
              SetStatus(oInfo, anLineNumbers(nStartLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nStartLine))
            End If
            oSelectExpr = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nLine))
            If (oSelectExpr Is Nothing) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If

        Case enuVBStatements.enuCase
          If (nSelect = 1) Then
            ' A new Case closes the previous Case's body, which spans the lines between the two
            ' Case lines.
            If (nCase >= 0) Then
              aoCaseBlocks(nCaseCount) = _
              TokenizeLines(asLines, anStatements, anLineNumbers, nCase + 1, nLine - 1, colVars, 0, oInfo)
              nCaseCount += 1

            End If
            nCase = nLine
            ' aoCaseExpr and aoCaseBlocks grow together, one slot per Case; the Case Else body
            ' goes into oElseBlock instead.
            ReDim Preserve aoCaseExpr(nCaseCount), aoCaseBlocks(nCaseCount)
            asWords = GetWords(asLines(nLine), sComment)
            'Parse the case conditions as a function's argument list, e.g. "Case 1, 4 To 100"
            sExpr = String.Join(" ", asWords, 1, asWords.Length - 1).Trim()
            If (sExpr.Length = 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            oCaseFnCall = DirectCast(TokenizeExpression("func ( " & sExpr & " )",
                                           colVars, oInfo, anLineNumbers(nLine)), CExprFunctionCall)
            If (oCaseFnCall Is Nothing) Then
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            oCaseFnCall.FunctionName = "" 'Remove the function name "func"
            aoCaseExpr(nCaseCount) = oCaseFnCall

            ' Checked after the Case is parsed, because oSelectExpr may still be unset if the
            ' opening line failed.
            If (oSelectExpr Is Nothing) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If

          End If
        Case enuVBStatements.enuCaseElse
          If (nSelect = 1) Then
            ' Case Else closes the previous Case's body, and its own body is stored when End
            ' Select is reached.
            If (nCase >= 0) Then
              aoCaseBlocks(nCaseCount) = TokenizeLines(asLines, anStatements, anLineNumbers, nCase + 1, nLine - 1, colVars, 0, oInfo)
            End If
            nCase = nLine
            nElse = True
          End If
        ' The matching End Select closes the last body, into oElseBlock after a Case Else or
        ' otherwise into the last Case slot. With no Case lines at all, both arrays stay empty.
        Case enuVBStatements.enuSelectEndSelect
          nSelect -= 1
          If (nSelect = 0) Then
            If (nCase >= 0) Then
              If (nElse = True) Then
                oElseBlock = TokenizeLines(asLines, anStatements, anLineNumbers, nCase + 1, nLine - 1, colVars, 0, oInfo)
              Else
                aoCaseBlocks(nCaseCount) = TokenizeLines(asLines, anStatements, anLineNumbers, nCase + 1, nLine - 1, colVars, 0, oInfo)
              End If
            End If
            nCase = nLine
            Exit For
          End If
      End Select
    Next

    If (nSelect > 0) Then
      SetStatus(oInfo, anLineNumbers(nLine), "Missing 'End Select'.")
      Return New CStatementInvalidSyntax(asLines(nLine))
    Else
      nStartLine = nLine
      ' nStartLine is moved to End Select, and that line's number becomes the statement's source
      ' line.
      Return New CStatementSelectCase(oSelectExpr, aoCaseExpr, aoCaseBlocks, oElseBlock) With {.SourceLineNumber = anLineNumbers(nLine)}
    End If

  End Function

  '---------------------------------------------------------------------
  Private Shared Function TokenizeFor(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                      ByVal asWords() As String, ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                      ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' For and For Each both raise nForCount and Next lowers it, so only the outermost Next closes
    ' this loop; its body is handed to TokenizeLines, which handles nested loops.
    Dim nLine As Integer, nForLine As Integer
    Dim oOptType As System.Type = Nothing, oVariable As CExprVariableReference = Nothing
    Dim oStartExpr As CExprBase = Nothing, oEndExpr As CExprBase = Nothing, oOptStepExpr As CExprBase = Nothing
    Dim oOptGroupExpr As CExprBase = Nothing
    Dim nBlocks As CStatements = Nothing
    Dim oForLoop As CStatementForLoop
    Dim nEndforLine As Integer = -1
    Dim nForCount As Integer = 0

    For nLine = nStartLine To nEndLine
      Select Case anStatements(nLine)
        Case enuVBStatements.enuFor
          nForCount += 1
          If (nForCount = 1) Then
            nForLine = nLine
            ' asWords holds the opening line's words, passed in from TokenizeLines.
            If GetForExpression(asWords, anLineNumbers(nLine), colVars, oInfo, oVariable, oOptType, oStartExpr, oEndExpr, oOptStepExpr) = False Then
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If

        Case enuVBStatements.enuForEach
          nForCount += 1
          If (nForCount = 1) Then
            nForLine = nLine
            If GetForEachExpression(asWords, anLineNumbers(nLine), colVars, oInfo, oVariable, oOptType, oOptGroupExpr) = False Then
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If

        Case enuVBStatements.enuNext
          nForCount -= 1
          If (nForCount = 0) Then
            If (nForLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'Next' must be preceded by a matching 'For'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            nBlocks = TokenizeLines(asLines, anStatements, anLineNumbers, nForLine + 1, nLine - 1, colVars, 0, oInfo)
            ' Stores the source line number of Next, not its array index.
            nEndforLine = anLineNumbers(nLine)
            Exit For
          End If

      End Select
    Next

    If (nForCount > 0) Then
      SetStatus(oInfo, anLineNumbers(nLine), "Missing 'Next'.")
      Return New CStatementInvalidSyntax(asLines(nLine))

    ElseIf (oOptType IsNot Nothing) Then
      SetStatus(oInfo, anLineNumbers(nLine), "Variable declaration within a 'For' statement is not supported.")
      Return New CStatementInvalidSyntax(asLines(nLine))
    Else
      ' The opening line's kind decides which CStatementForLoop constructor is used.
      If (anStatements(nStartLine) = enuVBStatements.enuFor) Then
        nStartLine = nLine
        oForLoop = New CStatementForLoop(oVariable, oOptType, oStartExpr, oEndExpr, oOptStepExpr, nBlocks, False)
      ElseIf (anStatements(nStartLine) = enuVBStatements.enuForEach) Then
        nStartLine = nLine
        oForLoop = New CStatementForLoop(oVariable, oOptType, oOptGroupExpr, nBlocks)
      Else
        nStartLine = nLine
        Throw New Exception("Tokenize failed to tokenize For Loop properly!")
      End If
      oForLoop.NextLineNumber = nEndforLine
      oForLoop.SetUnassignedLineNumbers(anLineNumbers(nForLine))
      Return oForLoop
    End If

  End Function

  '------------------------------------------------------------------------------------------------
  Private Shared Function GetForExpression(ByVal asWords() As String, ByVal nLineNumber As Integer,
                       ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo,
                       ByRef oVariable As CExprVariableReference, ByRef oType As System.Type,
                       ByRef oStartExpr As CExprBase, ByRef oEndExpr As CExprBase, ByRef oStepExpr As CExprBase) As Boolean
    ' Locates "=", "To" and an optional "Step" by position. Example: "For i = 1 To 10 Step 2" has
    ' words For,i,=,1,To,10,Step,2, so "=" is at 2, To at 4 and Step at 6, giving start "1", end
    ' "10" and step "2". Six words is the shortest valid form, "For v = a To b".
    Dim nIndex As Integer
    Dim nEqual As Integer = -1, nTo As Integer = -1, nStep As Integer = -1
    Dim sExpr As String

    oVariable = Nothing : oType = Nothing
    oStartExpr = Nothing : oEndExpr = Nothing : oStepExpr = Nothing

    If asWords.Length < 6 Then
      SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
      Return False
    End If

    ' The loop variable is taken from word 1 without looking it up in colVars.
    oVariable = New CExprVariableReference(asWords(1))
    ' With "As Type" the "=" moves to word 4 and at least eight words are needed.
    If (asWords(2) = "As") Then
      If asWords.Length < 8 Then
        SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
        Return False
      Else
        If (asWords(3) = "Integer") Then asWords(3) = "Int32" 'Replace "Integer" with "Int32"
        oType = System.Type.GetType(FixTypeCase(asWords(3)), False, True)
        If (oType Is Nothing) Then oType = System.Type.GetType(FixTypeCase("System." & asWords(3)), False, True)
        nEqual = 4
      End If

    Else
      nEqual = 2
    End If

    If Not asWords(nEqual) = "=" Then
      SetStatus(oInfo, nLineNumber, "'=' expected in 'For' statement.") : Return False
    End If

    ' The first "To" after "=" ends the start expression.
    For nIndex = nEqual + 1 To asWords.Length - 1
      If asWords(nIndex) = "To" Then nTo = nIndex : Exit For
    Next

    If nTo < 0 Then
      SetStatus(oInfo, nLineNumber, "'To' expected in 'For' statement.")
      Return False
    End If

    For nIndex = nTo + 1 To asWords.Length - 1
      If (asWords(nIndex) = "Step") Then
        nStep = nIndex : Exit For
      End If
    Next

    sExpr = String.Join(" ", asWords, nEqual + 1, nTo - (nEqual + 1)).Trim()
    If sExpr.Length = 0 Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    oStartExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
    If (oStartExpr Is Nothing) Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    ' The step is read first because its position fixes where the end expression stops; without
    ' Step, nStep is set to the word count so the end runs to the end of the line.
    If (nStep >= 0) Then
      sExpr = String.Join(" ", asWords, nStep + 1, asWords.Length - (nStep + 1)).Trim()
      If sExpr.Length = 0 Then
        SetStatus(oInfo, nLineNumber, "Expression expected.")
        Return False
      End If
      oStepExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
      If oStepExpr Is Nothing Then
        SetStatus(oInfo, nLineNumber, "Expression expected.")
        Return False
      End If
    Else
      nStep = asWords.Length
    End If

    sExpr = String.Join(" ", asWords, nTo + 1, nStep - (nTo + 1)).Trim()
    If sExpr.Length = 0 Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    oEndExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
    If (oEndExpr Is Nothing) Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    Return True
  End Function

  '-------------------------------------------------------------------------------------------------
  Private Shared Function GetForEachExpression(ByVal asWords() As String, ByVal nLineNumber As Integer,
                       ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo,
                       ByRef oVariable As CExprVariableReference, ByRef oType As System.Type, ByRef oGroupExpr As CExprBase) As Boolean
    ' Reads "For Each v In expr" with the variable at word 2 and "In" at word 3, or at word 5 when
    ' "As Type" follows the variable. Five words is the shortest valid form.
    Dim nIn As Integer = -1
    Dim sExpr As String

    If asWords.Length < 5 Then
      SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
      Return False
    End If

    oVariable = New CExprVariableReference(asWords(2))

    If (asWords(3) = "As") Then
      If asWords.Length < 7 Then
        SetStatus(oInfo, nLineNumber, "Invalid Syntax.")
        Return False
      Else
        If (asWords(4) = "Integer") Then asWords(4) = "Int32" 'Replace "Integer" for "Int32"
        ' Unlike GetForExpression, the first lookup uses the type name as written; the lookup
        ' still ignores case.
        oType = System.Type.GetType(asWords(4), False, True)
        If (oType Is Nothing) Then oType = System.Type.GetType(FixTypeCase("System." & asWords(4)), False, True)
        nIn = 5
      End If

    Else
      nIn = 3
    End If

    If Not asWords(nIn) = "In" Then
      SetStatus(oInfo, nLineNumber, "'In' expected in 'For Each' statement.")
      Return False
    End If

    ' Everything after "In" is the collection expression.
    sExpr = String.Join(" ", asWords, nIn + 1, asWords.Length - (nIn + 1)).Trim()

    If sExpr.Length = 0 Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    oGroupExpr = TokenizeExpression(sExpr, colVars, oInfo, nLineNumber)
    If (oGroupExpr Is Nothing) Then
      SetStatus(oInfo, nLineNumber, "Expression expected.")
      Return False
    End If

    Return True
  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizeWhile(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                        ByVal asWords() As String, ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                                        ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Nesting is tracked with nWhileCount, so only the outermost End While closes this loop. The
    ' condition is every word after "While"; a bare "While" gets an empty literal as its
    ' condition.
    Dim nWhileLine As Integer = -1
    Dim nWhileCount As Integer = 0

    Dim nLine As Integer

    Dim oWhileExpr As CExprBase = Nothing
    Dim nBlocks As CStatements = Nothing

    For nLine = nStartLine To nEndLine
      Select Case anStatements(nLine)
        Case enuVBStatements.enuWhile
          nWhileCount += 1
          If (nWhileCount = 1) Then
            nWhileLine = nLine
            Dim sExpr As String = String.Join(" ", asWords, 1, asWords.Length - 1).Trim()
            If sExpr.Length = 0 Then
              oWhileExpr = New CExprLiteral("")
            Else
              oWhileExpr = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nLine))
              If (oWhileExpr Is Nothing) Then
                SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
                Return New CStatementInvalidSyntax(asLines(nLine))
              End If
            End If
          End If

        Case enuVBStatements.enuEndWhile
          nWhileCount -= 1
          If (nWhileCount = 0) Then
            If (nWhileLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'End While' must be preceded by a matching 'While'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            ' The body is the lines strictly between While and its End While.
            nBlocks = TokenizeLines(asLines, anStatements, anLineNumbers, nWhileLine + 1, nLine - 1, colVars, 0, oInfo)
            Exit For
          End If
      End Select
    Next

    If (nWhileCount > 0) Then
      SetStatus(oInfo, anLineNumbers(nLine), "Missing 'End While'.")
      Return New CStatementInvalidSyntax(asLines(nLine))
    End If

    nStartLine = nLine
    ' nStartLine is moved to End While, and that line's number becomes the statement's source
    ' line.
    Return (New CStatementLoop(CStatementLoop.enuLoopType.enuWhile, oWhileExpr, nBlocks) With {.SourceLineNumber = anLineNumbers(nLine)})

  End Function

  '--------------------------------------------------------------
  Private Shared Function TokenizeDo(ByVal asLines() As String, ByVal anStatements() As enuVBStatements, ByVal anLineNumbers() As Integer,
                                     ByVal asWords() As String, ByRef nStartLine As Integer, ByVal nEndLine As Integer,
                                     ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo) As CStatementBase
    ' Handles five forms: "Do While c ... Loop", "Do Until c ... Loop", "Do ... Loop While c", "Do
    ' ... Loop Until c" and "Do ... Loop" with no condition. Every Do form raises the depth, and
    ' Loop in any form lowers it. Conditions are the words after the second word, e.g. "Do While x
    ' > 3" gives "x > 3".
    Dim nDoLine As Integer = -1
    Dim nDoCount As Integer = 0
    Dim nLine As Integer
    Dim oCondition As CExprBase = Nothing
    Dim oBlocks As CStatements = Nothing
    Dim sExpr As String
    ' For Loop While and Loop Until it stays on the Do line, set at 1667; for a bare Loop it
    ' becomes the Loop line. The result's source line follows this value.
    Dim nEndDoLine As Integer = 0
    Dim enuLoopType As CStatementLoop.enuLoopType = CStatementLoop.enuLoopType.enuDoLoop
    Dim sComment As String = ""

    For nLine = nStartLine To nEndLine
      Select Case anStatements(nLine)

        Case enuVBStatements.enuDo
          nDoCount += 1
          If (nDoCount = 1) Then
            nDoLine = nLine
            nEndDoLine = nLine
          End If

        Case enuVBStatements.enuLoopWhile, enuVBStatements.enuLoopUntil
          nDoCount -= 1
          If (nDoCount = 0) Then
            If anStatements(nLine) = enuVBStatements.enuLoopWhile Then
              enuLoopType = CStatementLoop.enuLoopType.enuDoLoopWhile
            ElseIf anStatements(nLine) = enuVBStatements.enuLoopUntil Then
              enuLoopType = CStatementLoop.enuLoopType.enuDoLoopUntil
            End If
            If (nDoLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'Loop' must be preceded by a matching 'Do'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            ' The closing line's own words are read, because asWords holds the Do line.
            asWords = GetWords(asLines(nLine), sComment)
            ' "Loop While" with nothing after it joins zero words and fails with "Expression
            ' expected.".
            If asWords.Length >= 2 Then
              sExpr = String.Join(" ", asWords, 2, asWords.Length - 2).Trim()
            Else
              sExpr = ""
            End If

            If (sExpr.Length = 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If

            oCondition = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nLine))
            If (oCondition Is Nothing) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            oBlocks = TokenizeLines(asLines, anStatements, anLineNumbers, nDoLine + 1, nLine - 1, colVars, 0, oInfo)
            Exit For
          End If

        Case enuVBStatements.enuDoWhile, enuVBStatements.enuDoUntil
          nDoCount += 1
          If (nDoCount = 1) Then
            nDoLine = nLine
            If anStatements(nLine) = enuVBStatements.enuDoWhile Then
              enuLoopType = CStatementLoop.enuLoopType.enuDoWhile
            Else
              enuLoopType = CStatementLoop.enuLoopType.enuDoUntil
            End If
            ' The condition comes from the opening line's words, passed in from TokenizeLines.
            If asWords.Length >= 2 Then ' Get: Do While ... 
              sExpr = String.Join(" ", asWords, 2, asWords.Length - 2).Trim()
            Else
              sExpr = ""
            End If

            If (sExpr.Length = 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If

            oCondition = TokenizeExpression(sExpr, colVars, oInfo, anLineNumbers(nLine))
            If (oCondition Is Nothing) Then
              SetStatus(oInfo, anLineNumbers(nLine), "Expression expected.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
          End If

        Case enuVBStatements.enuLoop
          nDoCount -= 1
          If (nDoCount = 0) Then
            If (nDoLine < 0) Then
              SetStatus(oInfo, anLineNumbers(nLine), "'Loop' must be preceded by a matching 'Do'.")
              Return New CStatementInvalidSyntax(asLines(nLine))
            End If
            ' A bare Loop leaves oCondition as set by the opener, which for a bare Do is Nothing,
            ' with the loop type enuDoLoop.
            nEndDoLine = nLine
            oBlocks = TokenizeLines(asLines, anStatements, anLineNumbers, nDoLine + 1, nLine - 1, colVars, 0, oInfo)
            Exit For
          End If
      End Select
    Next

    If (nDoCount > 0) Then
      SetStatus(oInfo, anLineNumbers(nLine), "Missing 'Loop'.")
      Return New CStatementInvalidSyntax(asLines(nLine))
    Else
      nStartLine = nLine
      Return New CStatementLoop(enuLoopType, oCondition, oBlocks) With {.SourceLineNumber = anLineNumbers(nEndDoLine)}
    End If

  End Function

#End Region

#Region "Code Analysis"

  ''' <summary>
  ''' Runs the expression pipeline: text to RPN, the MT and MTR rewrite, then RPN to an expression
  ''' tree. Nothing means failure, with the reason in oInfo.oStatus.
  ''' </summary>
  Private Shared Function TokenizeExpression(ByVal sExpr As String, ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo, ByVal nLineNumber As Integer) As CExprBase
    Dim oRPN As List(Of TypeRPN) = ConvertToRPN(sExpr.ToCharArray(), colVars, oInfo, nLineNumber)
    ' The status is checked too, because ConvertToRPN can record an error and still return a list.
    If (oRPN Is Nothing OrElse oInfo.oStatus.bOK = False) Then Return Nothing

    oRPN = AdjustForMultiTimeframes(oRPN, nLineNumber, oInfo)

    Return ConvertRPNToExpr(oRPN, nLineNumber, oInfo)
  End Function

  '------------------------------------------------------------
  Private Shared Function AdjustForMultiTimeframes(ByVal oRPN As List(Of TypeRPN), ByVal nLineNumber As Integer, ByVal oInfo As CParseInfo) As List(Of TypeRPN)
    ' Copies the RPN list from its end to its start and reverses the copy at the end. For calls
    ' named MT or MTR (any case), the argument found deepest in the RPN is frozen into a
    ' string-literal token holding its generated code, so it reaches the call as text; a
    ' string-literal argument is kept as it is. Example: RPN "x 5 MT(2)" with x a variable becomes
    ' a quoted literal of x's generated code, then 5, then MT.
    Dim oArgRPN As List(Of TypeRPN)
    Dim oFuncRPN As TypeRPN
    Dim oArg As TypeRPN
    Dim nArg As Integer
    Dim nIndex As Integer
    Dim nEndIndex As Integer
    Dim oExpr As CExprBase
    Dim sCode As String
    Dim oStr As TypeRPN
    Dim oRetVal As New List(Of TypeRPN)

    For nIndex = oRPN.Count - 1 To 0 Step -1
      If oRPN(nIndex).nType = enuTokenType.enuFunction Then
        If StrComp(oRPN(nIndex).sToken, "MT", CompareMethod.Text) = 0 OrElse StrComp(oRPN(nIndex).sToken, "MTR", CompareMethod.Text) = 0 Then
          'Multi-timeframe functions (MTR returns an array)
          oFuncRPN = oRPN(nIndex)
          oRetVal.Add(oFuncRPN)

          ' A call with no arguments is copied as just the function token.
          If oFuncRPN.nNumArguments > 0 Then
            ' The tokens just before the call are copied one each for the remaining arguments.
            For nArg = 0 To oFuncRPN.nNumArguments - 2
              oRetVal.Add(oRPN(nIndex - 1 - nArg))
            Next

            'Get the last argument
            oArg = oRPN(nIndex - oFuncRPN.nNumArguments)
            If (oArg.nType = enuTokenType.enuStringLiteral) Then
              'arg is a string literal, add it to oRetVal
              oRetVal.Add(oArg)
              ' Moves the loop index back past the tokens already copied so they are not copied
              ' twice.
              nIndex -= oFuncRPN.nNumArguments 'decrement for loop counter by current # of args on stack
            Else
                'arg is not a string literal: get the entire argument's RPN and evaluate it
                oArgRPN = New List(Of TypeRPN)()
                nEndIndex = nIndex - oFuncRPN.nNumArguments
                nArg = nEndIndex
                ' Collects tokens backwards from the argument's last token; a function token
                ' pushes the stop point back by its argument count so its own arguments are
                ' included too.
                Do
                    oArgRPN.Add(oRPN(nArg))
                    nEndIndex = nEndIndex - oRPN(nArg).nNumArguments
                    nArg = nArg - 1
                Loop While nArg >= nEndIndex

                ' The tokens were collected from last to first, so reversing restores RPN order
                ' before conversion.
                oArgRPN.Reverse()
                oExpr = ConvertRPNToExpr(oArgRPN, nLineNumber, oInfo)
                'convert expression back to string code
                sCode = oExpr.GenerateCode()
                'Enclose in quotes and escape " with "" 
                sCode = """" + sCode.Replace("""", """""") + """"
                'freeze expression as string literal
                oStr = New TypeRPN(sCode, enuTokenType.enuStringLiteral, 0)
                ' Quotes inside the generated code were doubled, so the literal reads back as the
                ' same text.
                oRetVal.Add(oStr)

                ' Moves the loop index back past the tokens that formed the frozen argument, using
                ' the argument count and the rebuilt expression's Expressions count.
                nIndex = nIndex - (oFuncRPN.nNumArguments - 1) - (oExpr.Expressions.Length + 1)
            End If
          End If
          ' Skips the plain copy below, since the call has been handled.
          Continue For
        End If
      End If

      ' Every other token is copied unchanged.
      oRetVal.Add(oRPN(nIndex))
    Next

    oRetVal.Reverse()

    Return oRetVal

  End Function

  '-----------------------------------------------------------------------------------------------------------------
  Private Shared Function ConvertToRPN(ByVal asChars() As Char, ByVal colVars As SortedList(Of String, TypeDeclInfo), ByVal oInfo As CParseInfo, ByVal nLineNumber As Integer) As List(Of TypeRPN)

    ' Shunting-yard conversion. Operators, '(' markers and pending function tokens wait on osStack
    ' while values go to oQueue. nCurParams(n) counts the arguments of the call open at nesting
    ' depth n, and n is -1 outside any call. bPreviousTokenIsValue tells a binary + or - from a
    ' sign and decides whether a call has arguments. The token tests run in order: number, string,
    ' variable, operator, call with '(', constant, bare name, then punctuation.
    Dim osStack As New Stack(Of TypeRPN)
    Dim oQueue As New List(Of TypeRPN)
    Dim nCurParams() As Integer
    Dim n As Integer = -1
    Dim sToken As String = ""
    Dim nStart As Integer = 0
    Dim nEnd As Integer = asChars.Length - 1
    Dim nIndex As Integer
    Dim oTopStack As TypeRPN
    Dim sVariable As String
    Dim bPreviousTokenIsValue As Boolean = False

    If asChars Is Nothing OrElse asChars.Length <= 0 Then
      SetStatus(oInfo, nLineNumber, "Missing expression.")
      Return Nothing
    End If

    ' One counter slot per character is enough, because each open call needs at least one
    ' character.
    ReDim nCurParams(asChars.Length - 1)

    For nIndex = nStart To nEnd
      ' The text has already been spaced by GetWords and joined with single spaces, so tokens are
      ' separated by whitespace. GetNextToken leaves nIndex on the whitespace after the token.
      sToken = GetNextToken(asChars, nIndex).Trim()
      If sToken.Length = 0 Then
        Continue For
      End If

      If IsNumber(sToken) Then
        oQueue.Add(New TypeRPN(sToken, enuTokenType.enuNumeric))
        bPreviousTokenIsValue = True

      ElseIf IsStringLiteral(sToken) Then
        'handle all double quote string cases and send them through rpn
        oQueue.Add(New TypeRPN(sToken, enuTokenType.enuStringLiteral))
        bPreviousTokenIsValue = True

      ElseIf IsVariable(sToken, colVars) Then
        ' Shorthands such as "C" become their full names, and the declared spelling is used
        ' whatever case the source had.
        sVariable = FixVariableCase(FixVariableNames(sToken), colVars)
        oQueue.Add(New TypeRPN(sVariable, enuTokenType.enuVariable))
        bPreviousTokenIsValue = True

      ElseIf IsOperator(sToken) Then
          ' Pops stacked operators while the incoming one binds no more tightly, which makes
          ' binary operators left-associative. '(' is not in IsOperator's list, so it stops the
          ' popping at a group or argument boundary.
          While osStack.Count > 0 AndAlso IsOperator(osStack.Peek().sToken) AndAlso LowerPrecedence(sToken, osStack.Peek().sToken, bPreviousTokenIsValue)
              oQueue.Add(osStack.Pop())
          End While

          If (sToken = "-" OrElse sToken = "+") Then
              If (Not bPreviousTokenIsValue) Then
                  'Unary sign: -x is represented internally as 0-x, e.g. x = -r[bar-1] becomes x = 0-r[bar-1]
                  oQueue.Add(New TypeRPN("0", enuTokenType.enuNumeric))
              End If
          End If

        osStack.Push(New TypeRPN(sToken, enuTokenType.enuOperator))
        ' '[' pushes the bar-offset operator plus a '(' marker; ']' later pops down to that
        ' marker. Example: with x declared, "x [ 1 ]" becomes "x 1 [", an offset applied to x.
        If sToken = "[" Then
          osStack.Push(New TypeRPN("(", enuTokenType.enuOperator))
        End If
        bPreviousTokenIsValue = False

      ElseIf IsFunctionWithParenthesis(sToken, asChars, nIndex) Then
        ' The call waits on the stack until its ')' arrives, when its argument count is known; n
        ' moves to the new nesting level.
        osStack.Push(New TypeRPN(sToken, enuTokenType.enuFunction, 0))
        n += 1

        'Check for an empty argument list "( )"
        If nIndex + 3 < asChars.Length - 1 Then
          If asChars(nIndex + 1) = "(" AndAlso asChars(nIndex + 2) = " " AndAlso asChars(nIndex + 3) = ")" Then
            nCurParams(n) = 0
            bPreviousTokenIsValue = True
          Else
            nCurParams(n) = 1
            bPreviousTokenIsValue = False
          End If
        Else
          ' Near the end of the text the call is treated as having no arguments.
          nCurParams(n) = 0
          bPreviousTokenIsValue = True
        End If

      ElseIf IsVBConstant(oInfo, sToken) Then
        ' A known constant is queued by name as a numeric operand.
        oQueue.Add(New TypeRPN(sToken, enuTokenType.enuNumeric))
        bPreviousTokenIsValue = True

      ElseIf IsName(sToken, True) Then 'To support Function name like "MyCallback"
          'A function that has no parameter.
          oQueue.Add(New TypeRPN(sToken, enuTokenType.enuFunction, 0))
          bPreviousTokenIsValue = True

      ElseIf sToken = "," Then
        'Function Argument separator
        While osStack.Count > 0 AndAlso osStack.Peek().sToken <> "("
          ' A ',' flushes the operators of the argument it ends, down to the call's '('.
          oQueue.Add(osStack.Pop)
        End While

        If osStack.Count = 0 Then
          SetStatus(oInfo, nLineNumber, "Missing '(', or invalid ','.")
          Return Nothing
        End If

        ' A comma inside plain parentheses, as in "(a, b)", has no call to belong to.
        If n < 0 Then
          SetStatus(oInfo, nLineNumber, "Expression is not a method, and cannot have an argument list.")
          Return Nothing
        Else
          bPreviousTokenIsValue = False
          ' The first argument was counted when the call opened, so each comma adds one: "f ( a ,
          ' b , c )" ends with 3.
          nCurParams(n) += 1
        End If

      ElseIf sToken = "(" Then
        osStack.Push(New TypeRPN(sToken, enuTokenType.enuOperator))
        bPreviousTokenIsValue = False

      ElseIf sToken = "]" Then
        ' ']' flushes the index expression and removes the '(' marker pushed with '[', leaving the
        ' bar-offset operator to apply to the value before it.
        While osStack.Count > 0 AndAlso osStack.Peek().sToken <> "("
          oQueue.Add(osStack.Pop)
        End While

        If osStack.Count = 0 Then
          SetStatus(oInfo, nLineNumber, "Missing '[' or parenthesis mismatch.")
          Return Nothing
        End If

        osStack.Pop() 'Should remove open sqb '(' from stack
        bPreviousTokenIsValue = True

      ElseIf sToken = ")" Then

        ' Flushes back to the matching '(' and removes it. If a call is then on top, it is queued
        ' with its count and the depth drops. Example: "max ( a , b + 1 )" gives "a b 1 + max"
        ' with 2 arguments.
        While osStack.Count > 0 AndAlso osStack.Peek().sToken <> "("
          oQueue.Add(osStack.Pop)
        End While

        If osStack.Count = 0 Then
          SetStatus(oInfo, nLineNumber, "Missing '(' or parenthesis mismatch.")
          Return Nothing
        End If

        osStack.Pop()  'Remove open parenthesis '(' from stack

        If osStack.Count > 0 AndAlso osStack.Peek().nType = enuTokenType.enuFunction Then
          oTopStack = osStack.Pop
          oTopStack.nNumArguments = nCurParams(n)
          oQueue.Add(oTopStack)
          n -= 1
        End If

        bPreviousTokenIsValue = True

      Else
        SetStatus(oInfo, nLineNumber, "Invalid token '" & sToken & "' in expression.")
        Return Nothing
      End If
    Next

    ' Leftover operators are flushed in stack order; a '(' still here means a group was never
    ' closed.
    While osStack.Count > 0
      If osStack.Peek().sToken = "(" Or osStack.Peek().sToken = ")" Then
        SetStatus(oInfo, nLineNumber, "Parenthesis mismatch.")
        Return Nothing
      Else
        oQueue.Add(osStack.Pop)
      End If
    End While

    Return oQueue
  End Function

  '----------------------------------------------------------------------------------------------------------------
  Private Shared Function GetNextToken(ByVal asChars() As Char, ByRef nIndex As Integer) As String
    ' Reads one token from nIndex and stops on whitespace unless the token is inside a string. For
    ' a token that starts with a quote, whitespace is kept while the number of quotes read so far
    ' is odd. Example: in "a b" with its quotes, the space after a follows one quote, so it is
    ' kept and the token runs to the closing quote. nIndex is left on the terminating whitespace.
    Dim sRetVal As String
    sRetVal = ""

    While nIndex <= asChars.Length - 1

      If (Not Char.IsWhiteSpace(asChars(nIndex))) Then
        sRetVal &= asChars(nIndex)
      Else
        If (Not sRetVal.StartsWith("""")) Then
          'Not quoted. Any white space encountered indicates the end of the token.
          Return sRetVal
        Else
          'token is within quotes, check for the closing quotes
          '  and keep adding everything in between including white spaces until closing quote found.
          '  two double quotes "" represents a literal quote

          If (nIndex < asChars.Length - 1 AndAlso asChars(nIndex + 1) = """"c) Then
            'A double quote follows: keep the white space
            sRetVal &= asChars(nIndex)
          Else
            ' Counts the quotes read so far: an even count means the literal is closed, since a
            ' doubled "" adds two.
            Dim nQuotes As Integer = 0
            'find out number of quotes in string.
            '   if we have an odd # of quotes, we are still within quotes
            '   if we have an even # of quotes, the string is terminated
            Dim asChars0() As Char = sRetVal.ToCharArray()
            For nIndex0 As Integer = 0 To asChars0.Length - 1
              If (asChars0(nIndex0) = """"c) Then
                nQuotes += 1
              End If
            Next

            If (nQuotes Mod 2 = 0) Then
              Return sRetVal 'even # of quotes, no longer quoted
            Else
              'odd # of quotes, still quoted  (literal quotes "" add 2)
              sRetVal &= asChars(nIndex)
            End If
          End If
        End If
      End If
      nIndex += 1
    End While
    Return sRetVal
  End Function
#End Region

#Region "Token-ize support code"

  '-------------------------------------------------------------------
  Private Shared Function ConvertRPNToExpr(ByVal oRPN As List(Of TypeRPN), ByVal nLineNumber As Integer, ByVal oInfo As CParseInfo) As CExprBase
    ' Evaluates the RPN list in place in asOpnds, one slot per token. Operand slots hold
    ' expressions. An operator takes the nearest filled slot to its left as its right operand and
    ' the next filled one as its left operand, stores the result in the left slot and clears the
    ' right. Example: "1 2 3 * +" first puts 2*3 in slot 1, then 1+(2*3) in slot 0. A well-formed
    ' list ends with only slot 0 filled.
    Dim asOpnds(oRPN.Count - 1) As CExprBase
    Dim nOpnd As Integer, nOperator As Integer, enuOperand As CExprOperator.enuOperator
    Dim asArgs() As CExprBase

    For nIndex As Integer = 0 To oRPN.Count - 1
      Select Case oRPN(nIndex).nType
        Case enuTokenType.enuOperator
            enuOperand = OperatorToEnum(oRPN(nIndex).sToken)
            For nOperator = nIndex - 1 To 0 Step -1
                If asOpnds(nOperator) IsNot Nothing Then Exit For
            Next

          ' Not takes one operand: the nearest operand is wrapped in place with an empty literal
          ' as the left side.
          If enuOperand <> CExprOperator.enuOperator.enuNot Then
            For nOpnd = nOperator - 1 To 0 Step -1
              If asOpnds(nOpnd) IsNot Nothing Then Exit For
            Next

            If nOpnd < 0 OrElse nOperator < 0 OrElse nOpnd >= nOperator Then
              SetStatus(oInfo, nLineNumber, "Syntax error, missing operand.")
              Return Nothing
            Else
              asOpnds(nOpnd) = New CExprOperator(asOpnds(nOpnd), enuOperand, asOpnds(nOperator))
              asOpnds(nOperator) = Nothing
            End If

          Else 'Not
            If nOperator < 0 Then
              SetStatus(oInfo, nLineNumber, "Syntax error, missing operand.")
              Return Nothing
            Else
              asOpnds(nOperator) = New CExprOperator(New CExprLiteral(""), enuOperand, asOpnds(nOperator))
            End If
          End If

        Case enuTokenType.enuFunction
          ' Takes the nearest nNumArguments filled slots from right to left, so the arguments keep
          ' their source order. The call is stored in the slot of its first argument, or in its
          ' own slot when it has no arguments.
          ReDim asArgs(oRPN(nIndex).nNumArguments - 1)
          nOperator = nIndex
          For nOpnd = oRPN(nIndex).nNumArguments - 1 To 0 Step -1
            For nOperator = nOperator - 1 To 0 Step -1
              If asOpnds(nOperator) IsNot Nothing Then Exit For  'Ignore nothing entries
            Next
            If nOperator < 0 Then
              SetStatus(oInfo, nLineNumber, "Syntax error, missing operands for function.")
              Return Nothing
            Else
              asArgs(nOpnd) = asOpnds(nOperator)
              asOpnds(nOperator) = Nothing
            End If
          Next
          asOpnds(nOperator) = New CExprFunctionCall(oRPN(nIndex).sToken, asArgs)

        Case enuTokenType.enuNumeric
          asOpnds(nIndex) = New CExprLiteral(oRPN(nIndex).sToken)
        Case enuTokenType.enuStringLiteral
          asOpnds(nIndex) = New CExprLiteral(oRPN(nIndex).sToken)
        Case enuTokenType.enuVariable
          asOpnds(nIndex) = New CExprVariableReference(oRPN(nIndex).sToken)

        Case Else
          ' The message reports the kind of the first token in the list.
          SetStatus(oInfo, nLineNumber, "Syntax error: enuTokenType not implemented: " & oRPN(0).nType)
          Return Nothing
      End Select
    Next

    ' An empty slot 0 records an error but returns the literal "0", so callers find the failure
    ' only through oInfo.oStatus.
    If (asOpnds Is Nothing OrElse asOpnds(0) Is Nothing) Then
      SetStatus(oInfo, nLineNumber, "Syntax error: no valid expression found.")
      Return New CExprLiteral("0")
    End If

    ' Any other filled slot means operands with no operator to join them, e.g. "a b"; the error is
    ' recorded and slot 0 is still returned.
    For nIndex = 1 To asOpnds.Length - 1
      If (asOpnds(nIndex) IsNot Nothing) Then
        SetStatus(oInfo, nLineNumber, "Syntax error: invalid expression.")
      End If
    Next

    asOpnds(0).SetUnassignedLineNumbers(nLineNumber)
    Return asOpnds(0)

  End Function

  '-----------------------------------------------------------
  Private Shared Function GetWords(ByVal sLine As String, ByRef sComment As String) As String()

    ' Splits a line into words. The comment is removed first; then spaces are put around every
    ' separator character outside strings, except before the "&H" and "&O" number prefixes; tabs
    ' and runs of spaces are collapsed; multi-character operators that the spacing broke up are
    ' rejoined; and the text is split on spaces, with each quoted string kept as one word
    ' including its quotes.
    Dim anListSeparator() As Char = "^+-*/\&<>={}()[],:#".ToCharArray()
    Dim asParts() As String
    Dim asRetVal() As String = {}
    Dim asTokens() As String
    Dim nPart As Integer, nToken As Integer
    Dim bQuoted As Boolean = False
    Dim bHasQuotes As Boolean
    Dim nStartAt As Integer = 0
    Dim nLastQuote As Integer

    ' GetComment takes sLine ByRef and cuts the comment off it, so the code below sees only the
    ' code part.
    sComment = GetComment(sLine)
    bHasQuotes = (sLine.IndexOf(""""c, 0) >= 0) 'Do I have quotes?

    Dim nOpr As Integer = sLine.IndexOfAny(anListSeparator, 0)
    Dim sToken As String
    ' Advances through the quotes before each separator, toggling bQuoted for each one, so bQuoted
    ' tells whether the separator at nOpr lies inside a string.
    While nOpr >= 0

      If bHasQuotes Then
        'Skip quoted text
        Do
          nLastQuote = sLine.IndexOf(""""c, nStartAt)
          If (nLastQuote >= 0) Then
            If (nLastQuote <= nOpr) Then bQuoted = Not bQuoted
            nStartAt = nLastQuote + 1

          End If
        Loop While (nLastQuote >= 0 AndAlso nLastQuote <= nOpr)
        ' The next quote search starts from this separator.
        nStartAt = nOpr
      End If

      If Not bQuoted Then
        sToken = sLine.Substring(nOpr, 1)
        'Add spaces around operators, except for the "&H" and "&O" number prefixes
        If sToken <> "&" OrElse (StrComp(sLine.Substring(nOpr, 2), "&H", CompareMethod.Text) <> 0 AndAlso StrComp(sLine.Substring(nOpr, 2), "&O", CompareMethod.Text) <> 0) Then
          ' Example: "a+b" becomes "a + b". Separators inside strings are left alone.
          sLine = sLine.Substring(0, nOpr) & " " & sToken & " " & sLine.Substring(nOpr + 1)
        End If

        ' Jumps two characters, past the space just inserted and the separator; when '&' was left
        ' unspaced, as in "&HFF", it jumps past the "H".
        nOpr = sLine.IndexOfAny(anListSeparator, nOpr + 2) 'nOpr + " & ".Length
      Else
        nOpr = sLine.IndexOfAny(anListSeparator, nOpr + 1)
      End If

    End While

    ' Splitting on '"' puts code at even indexes and string contents at odd indexes.
    asParts = sLine.Split(""""c)
    For nPart = 0 To asParts.Length - 1 Step 2
      If (asParts(nPart).Length > 0) Then
        ' Tabs become spaces, then repeated replacement shrinks any run of spaces to one.
        asParts(nPart) = InfiniteReplace(asParts(nPart), vbTab, " ")
        asParts(nPart) = InfiniteReplace(asParts(nPart), "  ", " ")

        'rejoin assignment operators that were split by spaces
        asParts(nPart) = asParts(nPart).Replace("^ =", "^=")

        ' The spacing split compound assignments: "x+=1" went through as "x + = 1" and is rejoined
        ' here to "x += 1".
        asParts(nPart) = asParts(nPart).Replace("* =", "*=")
        asParts(nPart) = asParts(nPart).Replace("/ =", "/=")
        asParts(nPart) = asParts(nPart).Replace("\ =", "\=")
        asParts(nPart) = asParts(nPart).Replace("+ =", "+=")
        asParts(nPart) = asParts(nPart).Replace("- =", "-=")

        asParts(nPart) = asParts(nPart).Replace("& =", "&=")

        'remove spaces from >  > to >>, << to <<, < > to <>
        asParts(nPart) = asParts(nPart).Replace("> >", ">>")
        asParts(nPart) = asParts(nPart).Replace("< <", "<<")
        asParts(nPart) = asParts(nPart).Replace("< >", "<>")
        asParts(nPart) = asParts(nPart).Replace("> =", ">=")
        asParts(nPart) = asParts(nPart).Replace("= >", "=>")
        asParts(nPart) = asParts(nPart).Replace("< =", "<=")
        asParts(nPart) = asParts(nPart).Replace("= <", "=<")
      End If
    Next

    ' Code parts are split into words. Each string part is wrapped in quotes again and starts a
    ' new word, unless the code part before it was empty, in which case it is appended to the last
    ' word. That restores a doubled quote: "a""b" splits into "a" and "b" and is rejoined as one
    ' word "a""b".
    For nPart = 0 To asParts.Length - 1
      If nPart Mod 2 = 0 Then
        'Non-quoted text
        If asParts(nPart).Length > 0 Then
          asTokens = asParts(nPart).Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
          nToken = asRetVal.Length
          ReDim Preserve asRetVal(asRetVal.Length + asTokens.Length - 1)
          Array.ConstrainedCopy(asTokens, 0, asRetVal, nToken, asTokens.Length)
        End If
      Else
        If nPart = 0 OrElse asParts(nPart - 1).Length > 0 OrElse asRetVal.Length = 0 Then
          ReDim Preserve asRetVal(asRetVal.Length)
          asRetVal(asRetVal.Length - 1) = ""  'This is new string
        End If
        'This is a quoted text
        asRetVal(asRetVal.Length - 1) &= """" & asParts(nPart) & """"
      End If

    Next

    Return asRetVal

  End Function

  '-----------------------------------------------------------
  Public Shared Function GetComment(ByRef sLine As String) As String
    ' Cuts the comment from the first apostrophe outside a string. The comment is returned with
    ' its apostrophe, and the code before it is trimmed and written back through the ByRef sLine.
    ' Without a comment the line is left as it was and "" is returned. Exceptions pass through the
    ' When filter first, which decides whether the Catch logs them.
    Dim sRetVal As String
    Dim sNativeInfo As String = String.Empty
    Try
      Dim oLine() As Char
      Dim bQuoted As Boolean

      Dim sComment As String = ""
      Dim nIndex As Integer
      oLine = sLine.ToCharArray()
      For nIndex = 0 To oLine.Length - 1
        If oLine(nIndex) = """"c Then
          bQuoted = Not bQuoted
        ElseIf bQuoted = False AndAlso oLine(nIndex) = "'"c Then
          sComment = sLine.Substring(nIndex)
          sLine = sLine.Substring(0, nIndex).Trim()
          Exit For
        End If
      Next


      sRetVal = sComment

    Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)

      EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)

    End Try
    Return sRetVal
  End Function

  '------------------------------
  Private Shared Function InfiniteReplace(ByVal sLine As String, ByVal sSearch As String, ByVal sReplace As String) As String
    ' Repeats the replacement until nothing changes, so "a    b" becomes "a  b" and then "a b"
    ' when squeezing double spaces.
    Dim sTemp As String, sTemp1 As String
    sTemp = sLine
    Do
      sTemp1 = sTemp
      sTemp = sTemp1.Replace(sSearch, sReplace)
    Loop While sTemp <> sTemp1
    Return sTemp
  End Function


  '------------------------------------------------------
  Private Shared Function IsStringLiteral(ByVal sToken As String) As Boolean
    ' A token that starts and ends with '"' is a literal; the length test needs two characters, so
    ' a lone '"' does not pass.
    Dim asChars() As Char = sToken.Trim().ToCharArray()

    Return (sToken.Length >= 2 AndAlso asChars(0) = """" AndAlso asChars(asChars.Length - 1) = """")

  End Function

  '-----------------------------------------------------------------------------
  Friend Shared Function IsName(ByVal sToken As String, ByVal bAllowDots As Boolean) As Boolean
    ' A name starts with a letter or '_', and the rest are letters, digits or '_'. With
    ' bAllowDots, a dot is allowed anywhere but the last place, so "Math.Max" passes and "a."
    ' fails. A name made only of underscores is rejected, and so is one longer than 1023
    ' characters. The first character is read unchecked, so callers pass non-empty text.
    Dim asChars() As Char = sToken.ToCharArray()
    Dim nIndex As Integer
    If Not (Char.IsLetter(asChars(0)) Or asChars(0) = "_"c) Then
      Return False
    End If

    For nIndex = 1 To asChars.Length - 1
      If Not (Char.IsLetterOrDigit(asChars(nIndex)) Or asChars(nIndex) = "_"c) Then
        If asChars(nIndex) = "." AndAlso bAllowDots AndAlso nIndex < asChars.Length - 1 Then
          'A dot is allowed in names
        Else
          Return False
        End If
      End If
    Next

    If asChars(0) = "_"c Then
      Dim bHasLetterOrDigit As Boolean
      For nIndex = 1 To asChars.Length - 1
        If Char.IsLetterOrDigit(asChars(nIndex)) Then
          bHasLetterOrDigit = True : Exit For
        End If
      Next
      If bHasLetterOrDigit = False Then
        Return False
      End If
    End If

    If sToken.Length > 1023 Then
      Return False
    Else
      Return True
    End If
  End Function

  '----------------------------------------------------------
  Private Shared Function IsVariable(ByVal sToken As String, ByVal colVars As SortedList(Of String, TypeDeclInfo)) As Boolean
    ' Shorthands go through FixVariableNames before the lookup, so "C" counts as a variable when
    ' "Close" is in colVars; the lookup ignores case.
    Return colVars.ContainsKey(FixVariableNames(sToken)) AndAlso IsName(sToken, False)
  End Function

  '------------------------------------------------------------------------------
  Private Shared Function IsFunctionWithParenthesis(ByVal sToken As String, ByVal asChars() As Char, ByVal nIndex As Integer) As Boolean
    ' nIndex is the whitespace after the token, so nIndex + 1 is the character after that space.
    ' This works because GetWords turned "f(" into "f (".
    If (nIndex + 1 < asChars.Length) Then
      Return (IsName(sToken, True) AndAlso asChars(nIndex + 1) = "(")
    Else
      Return False
    End If
  End Function

  '----------------------------------
  Friend Shared Function IsNumber(ByVal sToken As String) As Boolean
    ' Tries VB's IsNumeric first, then Single.TryParse with any number style in the culture held
    ' in c, then a type-suffix check: the last character may be one of the listed suffixes if the
    ' rest is numeric, e.g. "2.5!" or "10%". Suffix matching ignores case under Option Compare
    ' Text.
    Dim nToken As Single, sToken1 As String
    If c Is Nothing Then c = New CultureInfo("en-US")
    If IsNumeric(sToken) Then
      Return True
    ElseIf System.Single.TryParse(sToken, System.Globalization.NumberStyles.Any, c, nToken) Then
      Return True
    ElseIf sToken.Length >= 2 Then
      sToken1 = sToken.Substring(0, sToken.Length - 1)
      If Not IsNumeric(sToken1) Then Return False
      Select Case sToken.Substring(sToken.Length - 1)
        Case "s", "i", "%", "l", "&", "f", "!", "r", "#", "d" : Return True
        Case Else
          If sToken1.StartsWith("&H") Then Return True
          Return False
      End Select
    Else
      Return False
    End If
  End Function

  '-----------------------------------------------------------------------
  Private Shared Function IsComment(ByVal sLine As String) As Boolean
    ' A word is a comment when it starts with an apostrophe.
    Return sLine.StartsWith("'")
  End Function

  '------------------------------------------------------------------------------------------
  Private Shared Function IsAssignment(ByVal asWords() As String, ByRef nAssignment As Integer) As Boolean
    ' Returns the first word before any ':' at parenthesis depth 0 that is '=' or ends in '=', so
    ' '+=', '<=' and '>=' count too. An '=' inside call arguments, as in 'f(a = b)', is skipped.
    ' Word 0 is never checked.
    Dim nIndex As Integer, nParenthesisCount As Integer = 0
    nAssignment = -1
    ' Examples: words f, (, a, =, b, ) return False because that '=' is at depth 1, so the line
    ' becomes a call; x, +=, 1 return True with nAssignment = 1. nAssignment stays -1 when nothing
    ' is found.
    For nIndex = 1 To asWords.Length - 1
      If asWords(nIndex) = "(" Then
        nParenthesisCount += 1

      ElseIf asWords(nIndex) = ")" Then
        nParenthesisCount -= 1

      ElseIf asWords(nIndex) = ":" Then
        Exit For

      ElseIf (nParenthesisCount = 0) AndAlso ((asWords(nIndex) = "=") OrElse asWords(nIndex).EndsWith("=")) Then
        nAssignment = nIndex
        Return True
      End If
    Next
    Return False
  End Function

  '-----------------------------------------------------------------
  Private Shared Function UsesBaroffset(ByVal oExpr As CExprBase) As Boolean
    ' Checks the node itself and then recurses through TopExpressions, so a bar offset anywhere
    ' inside the target is found.
    If TypeOf oExpr Is CExprOperator AndAlso DirectCast(oExpr, CExprOperator).Operand = CExprOperator.enuOperator.enuBarOffset Then
      Return True
    End If

    For Each oExpr1 In oExpr.TopExpressions
      If (UsesBaroffset(oExpr1)) Then Return True
    Next

    Return False
  End Function

  '------------------------------------------------------------------------
  Private Shared Function IsReservedKeyword(ByVal oInfo As CParseInfo, ByVal sName As String, ByVal oReturnType As Type) As Boolean
    ' Case-insensitive under Option Compare Text. The fixed names come first, then the return
    ' variable's name for oReturnType, then the optional keyword delegates in oInfo; a delegate
    ' left as Nothing is skipped.
    Select Case sName
      Case "Open", "High", "Low", "Close", "Volume", "Bar" : Return True
      Case "Signal", "SignalPane", "LongSignal", "ShortSignal", "ExitSignal" : Return True
      Case "NumRec" : Return True
      Case GetReturnVarName(oReturnType) : Return True
      Case Else
        If (oInfo.delIsNETKeyword IsNot Nothing AndAlso oInfo.delIsNETKeyword(sName)) Then Return True
        If (oInfo.delIsOmniLanguageKeyword IsNot Nothing AndAlso oInfo.delIsOmniLanguageKeyword(sName)) Then Return True
        Return False
    End Select
  End Function


  '------------------------------------------------
  Private Shared Function IsVBConstant(ByVal oInfo As CParseInfo, ByVal sToken As String) As Boolean
    ' Without a constant delegate nothing counts as a constant; the type the delegate reports is
    ' not used.
    Dim oType As Type = Nothing
    Dim oRetVal As Boolean = False
    If (oInfo.delIsNETConstant IsNot Nothing) Then
      oRetVal = oInfo.delIsNETConstant(sToken, oType)
    End If

    Return oRetVal
  End Function

  '--------------------------------------------------------------------------------
  Private Shared Function IsOperator(ByVal sToken As String) As Boolean
    ' Each token is wrapped in ';' before the search, so it must match a whole entry: "And"
    ' matches but "A" does not. The search ignores case, so "mod" and "AND" count. '(' and ',' are
    ' not in the list and are handled separately by ConvertToRPN.
    Return (InStr(";+;-;*;/;\;&;^;>>;<<;<;>;=;>=;=>;<=;=<;<>;Mod;Not;And;AndAlso;Or;OrElse;XOR;To;[;", ";" & sToken & ";", CompareMethod.Text) > 0)
  End Function


  '---------------------------------------------------------------------------------
  Private Shared Function OperatorToEnum(ByVal sToken As String) As CExprOperator.enuOperator

    ' Case-insensitive under Option Compare Text, so "OR" also matches "Or". "=>" and "=<" map to
    ' the same operators as ">=" and "<=", and unknown text maps to enuNone.
    Select Case sToken
      Case "+" : Return CExprOperator.enuOperator.enuAdd
      Case "-" : Return CExprOperator.enuOperator.enuSubstract
      Case "*" : Return CExprOperator.enuOperator.enuMultiply
      Case "/" : Return CExprOperator.enuOperator.enuDivide
      Case "\" : Return CExprOperator.enuOperator.enuIntDivide
      Case "^" : Return CExprOperator.enuOperator.enuPowerOf
      Case "<<" : Return CExprOperator.enuOperator.enuBitwiseShiftLeft
      Case ">>" : Return CExprOperator.enuOperator.enuBitwiseShiftRight
      Case "Mod" : Return CExprOperator.enuOperator.enuModulo
      Case "And" : Return CExprOperator.enuOperator.enuAND
      Case "AndAlso" : Return CExprOperator.enuOperator.enuANDALSO
      Case "OR" : Return CExprOperator.enuOperator.enuOR
      Case "OrElse" : Return CExprOperator.enuOperator.enuORELSE
      Case "XOR" : Return CExprOperator.enuOperator.enuXOR
      Case "Not" : Return CExprOperator.enuOperator.enuNot
      Case ">" : Return CExprOperator.enuOperator.enuLarger
      Case ">=" : Return CExprOperator.enuOperator.enuLargerOrEqual
      Case "=" : Return CExprOperator.enuOperator.enuEqual
      Case "<" : Return CExprOperator.enuOperator.enuSmaller
      Case "<=" : Return CExprOperator.enuOperator.enuSmallerOrEqual
      Case "<>" : Return CExprOperator.enuOperator.enuUnEqual
      Case "=>" : Return CExprOperator.enuOperator.enuLargerOrEqual
      Case "=<" : Return CExprOperator.enuOperator.enuSmallerOrEqual
      Case "&" : Return CExprOperator.enuOperator.enuConcatenate
      Case "[" : Return CExprOperator.enuOperator.enuBarOffset
      Case "To" : Return CExprOperator.enuOperator.enuSelectCaseTo
      Case Else : Return CExprOperator.enuOperator.enuNone
    End Select
  End Function

  '--------------------------------------------------------------------------------------
  Private Shared Function LowerPrecedence(ByVal sToken1 As String, ByVal sToken2 As String, ByVal bPriorTokenIsValue As Boolean) As Boolean
    ' True when the incoming operator binds no more tightly than the stacked one, which makes
    ' ConvertToRPN pop it. The stacked operator is always rated as binary. Equal precedence pops,
    ' giving (a - b) - c, except for Not, so "Not Not x" nests to the right.
    Return (OperatorPrecendence(sToken1, bPriorTokenIsValue) < OperatorPrecendence(sToken2, True) OrElse _
            (OperatorPrecendence(sToken1, bPriorTokenIsValue) = OperatorPrecendence(sToken2, True) AndAlso sToken1 <> "Not"))
  End Function

  ''' <summary>
  ''' Higher numbers bind more tightly. A '+' or '-' with no value before it is a sign and gets 50,
  ''' so it never pops anything: "a * -b" becomes "a 0 b - *". Once on the stack it is rated 8, so
  ''' "-a ^ 2" becomes 0 - (a ^ 2). "To" gets -1, so in "4 To n + 1" the range is built last, and
  ''' unlisted tokens get 0.
  ''' </summary>
  Private Shared Function OperatorPrecendence(ByVal sToken As String, ByVal bPriorTokenIsValue As Boolean) As Integer
    Select Case sToken
      Case "[" : Return 13
      Case "^" : Return 12
      Case "*", "/" : Return 11
      Case "\" : Return 10
      Case "Mod" : Return 9
      Case "+", "-"
        If (bPriorTokenIsValue) Then
          Return 8
        Else
          Return 50
        End If
      Case "&" : Return 7
      Case ">>", "<<" : Return 6
      Case "=", "<>", "<", "<=", "=<", ">", ">=", "=>" : Return 5
      Case "Not" : Return 4
      Case "And", "AndAlso" : Return 3
      Case "Or", "OrElse" : Return 2
      Case "XOR" : Return 1
      Case "To" : Return -1 ' Return lowest number
      Case Else : Return 0
    End Select
  End Function

  '-----------------------------------------------------------------------
  Private Shared Function FixVariableNames(ByVal sVariable As String) As String
    ' Maps single-letter shorthands to full names; matching ignores case, so "c" maps too.
    Select Case sVariable
      Case "O" : Return "Open"
      Case "H" : Return "High"
      Case "L" : Return "Low"
      Case "C" : Return "Close"
      Case "V" : Return "Volume"
      Case Else : Return sVariable
    End Select
  End Function

  '-------------------------------------------------------------------------------
  'OmniScript compatibility: translate function names
  Private Shared Sub FixFunctionNames(ByVal oVBA As CStatements, ByVal delTranslate As CParser.DelegateTranslateFunctionName)
    ' Rewrites every CExprFunctionCall found in the statements' Expressions. Signal and SignalPane
    ' get new names and a Bar variable ahead of their arguments; ExitLevel and ProfitLevel get Bar
    ' only when they are called with no arguments. Other names go through delTranslate when it is
    ' set, and a resulting name starting with "plot" but not ending with "trendline" gets a "_"
    ' prefix. Example: "Signal(1)" becomes "Signal.Type" with Bar added before the argument 1.
    Dim osTopExprs As CExprBase(), oTopExprs1 As CExprBase()
    Dim sFunctionName As String
    For Each oExpression In oVBA.Expressions
      If (TypeOf oExpression Is CExprFunctionCall) Then
        sFunctionName = ""
        Dim oFunctionCall = DirectCast(oExpression, CExprFunctionCall)
        osTopExprs = oFunctionCall.TopExpressions
        oTopExprs1 = Nothing
        Select Case oFunctionCall.FunctionName
          Case "Signal"
            sFunctionName = "Signal.Type"
            CExprBase.AddExpressions(oTopExprs1, New CExprVariableReference("Bar"))

          Case "SignalPane"
            sFunctionName = "Signal.SignalPane"
            CExprBase.AddExpressions(oTopExprs1, New CExprVariableReference("Bar"))

          Case "ExitLevel", "Signal.ExitLevel" : sFunctionName = "Signal.ExitLevel"
            'When function has no arguments, pass the Bar variable
            If (oFunctionCall.NumParameters = 0) Then
              CExprBase.AddExpressions(oTopExprs1, New CExprVariableReference("Bar"))
            End If

          Case "ProfitLevel", "Signal.ProfitLevel" : sFunctionName = "Signal.ProfitLevel"
            'When function has no arguments, pass the Bar variable
            If (oFunctionCall.NumParameters = 0) Then
              CExprBase.AddExpressions(oTopExprs1, New CExprVariableReference("Bar"))
            End If
          Case Else
            If (delTranslate IsNot Nothing) Then
              sFunctionName = delTranslate(oFunctionCall.FunctionName, True)

              ' The prefix test is applied to the translated name, case-insensitively.
              If (sFunctionName.ToLower.StartsWith("plot") AndAlso Not sFunctionName.ToLower.EndsWith("trendline")) Then
                sFunctionName = "_" & sFunctionName
              End If

            ElseIf (oFunctionCall.FunctionName.ToLower.StartsWith("plot") AndAlso Not oFunctionCall.FunctionName.ToLower.EndsWith("trendline")) Then
                sFunctionName = "_" & oFunctionCall.FunctionName

            End If
        End Select

        ' The new argument list starts empty, takes any added Bar first and then the original
        ' arguments.
        CExprBase.AddExpressions(oTopExprs1, osTopExprs)
        oFunctionCall.TopExpressions = oTopExprs1
        ' An empty result keeps the original name, so calls the delegate does not rename stay as
        ' they were.
        If (sFunctionName.Length > 0) Then oFunctionCall.FunctionName = sFunctionName

      End If
    Next
   
  End Sub

  '----------------------------------------------------------------------------------------
  Private Shared Sub FixBarDereference(ByVal oVBA As CStatements)
    ' Finds every bar-offset operator whose left side generates exactly "Bar" and turns it into a
    ' subtraction, so "Bar[1]" means Bar - 1. Offsets on other values are left unchanged.
    Dim oOperatorExpr As CExprOperator
    For Each oExpression In oVBA.Expressions
      If (TypeOf oExpression Is CExprOperator) Then
        oOperatorExpr = DirectCast(oExpression, CExprOperator)
        If (oOperatorExpr.Operand = CExprOperator.enuOperator.enuBarOffset) Then
          If (oOperatorExpr.LeftExpression.GenerateCode() = "Bar") Then
            'Change "Bar[0]" to "Bar-0"
            oOperatorExpr.Operand = CExprOperator.enuOperator.enuSubstract
          End If
        End If

      End If
    Next

  End Sub

  '------------------------------------------------------------------------------------------
  Private Shared Function FixVariableCase(ByVal sVariable As String, ByVal colVars As SortedList(Of String, TypeDeclInfo)) As String
    ' Returns the spelling stored at declaration, so "close" is written the way the name was
    ' declared; unknown names come back unchanged.
    If colVars.ContainsKey(sVariable) Then
      Return colVars(sVariable).sVarName
    Else
      Return sVariable
    End If
  End Function

  ''' <summary>
  ''' Lower-cases each dot-separated part and capitalises its first letter: "system.int32" becomes
  ''' "System.Int32".
  ''' </summary>
  Private Shared Function FixTypeCase(ByVal sType As String) As String

    Dim asTypeParts As String() = sType.Split("."c)

    For i As Integer = 0 To asTypeParts.Length - 1
      asTypeParts(i) = asTypeParts(i).ToLower()
      Mid(asTypeParts(i), 1, 1) = Mid(asTypeParts(i), 1, 1).ToUpper()
    Next

    Return String.Join(".", asTypeParts)

  End Function
#End Region

#End Region

#Region "DEBUG METHODS"

  ''' <summary>
  ''' Debug helper: lists the tokens in RPN order, separated by spaces.
  ''' </summary>
  Private Shared Function DumpRPN(ByVal oRPN As List(Of TypeRPN)) As String
    Dim sCode As String
    Dim nToken As Integer
    sCode = ""
    For nToken = 0 To oRPN.Count - 1
      sCode &= oRPN(nToken).sToken & " "
    Next
    Return sCode.Trim()
  End Function

  ''' <summary>
  ''' Debug helper: one line per expression, using each expression's ToString.
  ''' </summary>
  Friend Shared Function DumpExpressionsFromStatements(ByVal oVBA As CStatements) As String
    Dim sCode As String
    sCode = ""
    For Each oExpr In oVBA.Expressions
      sCode &= oExpr.ToString() & vbCrLf
    Next
    Return sCode.Trim()
  End Function

  ''' <summary>
  ''' Debug helper: one line per statement, using each statement's ToString.
  ''' </summary>
  Friend Shared Function DumpTokens(ByVal oVBA As CStatements) As String
    Dim sCode As String
    sCode = ""

    For Each oStatement In oVBA.Statements
      sCode &= oStatement.ToString() & vbCrLf
    Next
    Return sCode.Trim()
  End Function


#End Region

End Class
