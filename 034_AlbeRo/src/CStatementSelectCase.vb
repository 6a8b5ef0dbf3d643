''' <summary>
''' Emits a Visual Basic Select Case block from a selector expression, a list of case expressions
''' paired by index with their body statements, and an optional Case Else body. GenerateCode writes
''' the header, then a Case label and body for each pair, then the Else part and End Select,
''' collecting source line numbers in the same order as the text. The Top properties expose the
''' selector plus the case expressions, and the bodies, as flat arrays whose order the setters rely
''' on. Expressions and Statements flatten the whole subtree for traversal, and Clone copies every
''' part deeply.
''' </summary>
Friend Class CStatementSelectCase : Inherits CStatementBase
  Private moSelectCaseExpr As CExprBase
  ''' <summary>
  ''' Parallel to maoCaseStatement: entry i is the label of the case whose body is
  ''' maoCaseStatement(i), so both arrays must keep the same length.
  ''' </summary>
  Private maoCaseExpr() As CExprBase
  Private maoCaseStatement() As CStatementBase
  ''' <summary>
  ''' Body of Case Else, or Nothing when there is no Else branch.
  ''' </summary>
  Private moElseStatement As CStatementBase

  Public Sub New(oSelectCaseExpr As CExprBase, aoCaseExpr() As CExprBase, aoCaseStatement() As CStatementBase, _
                  oElseStatement As CStatementBase)
    moSelectCaseExpr = oSelectCaseExpr
    maoCaseExpr = aoCaseExpr
    maoCaseStatement = aoCaseStatement
    moElseStatement = oElseStatement
  End Sub

  Public Overrides Function GenerateCode(nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    Dim anLineNum() As Integer = Nothing
    Dim anDummy() As Integer = Nothing
    Dim sStatements As String
    Dim sCaseExpr As String
    Dim sCode As String = ""
    ReDim anSourceLineNumbers(-1)

    ' Generate code for the select case
    sCode = GetIndentation(nIndent) & "Select Case " & moSelectCaseExpr.GenerateCode() & vbCrLf
    AddLineNumber(anSourceLineNumbers, moSelectCaseExpr.SourceLineNumber)

    ' Generate code for each case statement
    For lIndex As Integer = 0 To maoCaseExpr.Length - 1
      ' Generate the statements
      sStatements = maoCaseStatement(lIndex).GenerateCode(nIndent + 2, anLineNum)

      ' (we don't need the line numbers of the case expression)
      If TypeOf maoCaseExpr(lIndex) Is CExprFunctionCall Then
        ' If the expression is a function, we want just the arguments
        sCaseExpr = maoCaseExpr(lIndex).GenerateCode(0, anDummy).Trim()
        ' Drops the leading function name so only the bracketed part remains: if the call renders
        ' as "F(1, 2)" with FunctionName "F", the label becomes "(1, 2)".
        sCaseExpr = sCaseExpr.Substring(DirectCast(maoCaseExpr(lIndex), CExprFunctionCall).FunctionName.Length).Trim
      Else
        ' Just use the expression
        sCaseExpr = maoCaseExpr(lIndex).GenerateCode(0, anDummy)
      End If
      sCode &= GetIndentation(nIndent + 1) & "Case " & sCaseExpr & ":" & vbCrLf & sStatements
      ' The label's line comes first, then the body's line numbers are appended after it.
      AddLineNumber(anSourceLineNumbers, maoCaseExpr(lIndex).SourceLineNumber)
      anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anLineNum)
    Next lIndex

    ' Generate the else part (if required)
    If Not moElseStatement Is Nothing Then
      sStatements = moElseStatement.GenerateCode(nIndent + 2, anLineNum)
      sCode &= GetIndentation(nIndent + 1) & "Case Else:" & vbCrLf & sStatements
      AddLineNumber(anSourceLineNumbers, anSourceLineNumbers(anSourceLineNumbers.Length - 1) + 1)
      anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anLineNum)
    End If

    ' Return result
    sCode &= GetIndentation(nIndent) & "End Select" & vbCrLf
    ' End Select takes the statement's own line number.
    AddLineNumber(anSourceLineNumbers, Me.SourceLineNumber)
    Return sCode
  End Function

  Public Overrides Function Clone() As CExprBase
    Dim asCaseExpr(maoCaseExpr.Length - 1) As CExprBase
    Dim asCaseStatement(-1) As CStatementBase
    Dim oElseStatement As CStatementBase = Nothing
    Dim oNewSelectCase As CExprBase

    ' Make duplicates of the elements
    For lIndex As Integer = 0 To maoCaseExpr.Length - 1
      asCaseExpr(lIndex) = maoCaseExpr(lIndex).Clone()
    Next lIndex
    ' The array is sized to match the source array before each body is cloned into it.
    ReDim asCaseStatement(maoCaseStatement.Length - 1)
    For lIndex As Integer = 0 To maoCaseStatement.Length - 1
      asCaseStatement(lIndex) = DirectCast(maoCaseStatement(lIndex).Clone(), CStatementBase)
    Next lIndex
    If Not moElseStatement Is Nothing Then
      oElseStatement = DirectCast(moElseStatement.Clone(), CStatementBase)
    End If

    ' Create the new select case statement, and clone the base components (i.e. comments, etc)
    oNewSelectCase = New CStatementSelectCase(moSelectCaseExpr.Clone(), asCaseExpr, asCaseStatement, oElseStatement)
    InternalClone(oNewSelectCase)
    Return oNewSelectCase
  End Function

  Public Overrides Property TopExpressions() As CExprBase()
    Get
      Dim aoExpr(-1) As CExprBase
      ' The layout puts the selector at index 0, followed by the case expressions in order; the
      ' setter reads the array back with the same layout.
      AddExpressions(aoExpr, moSelectCaseExpr)
      AddExpressions(aoExpr, Me.maoCaseExpr)
      Return aoExpr
    End Get
    Set(value() As CExprBase)
      moSelectCaseExpr = value(0)
      ' Copies into the existing case array, so value must hold at least 1 + maoCaseExpr.Length
      ' entries, and the number of cases cannot change here.
      Array.Copy(value, 1, maoCaseExpr, 0, maoCaseExpr.Length)
    End Set
  End Property

  Public Overrides ReadOnly Property Expressions() As CExprBase()
    Get
      Dim aoExpr(-1) As CExprBase

      AddExpressions(aoExpr, moSelectCaseExpr)
      AddExpressions(aoExpr, moSelectCaseExpr.Expressions)
      For lIndex As Integer = 0 To maoCaseExpr.Length - 1
        AddExpressions(aoExpr, maoCaseExpr(lIndex))
        AddExpressions(aoExpr, maoCaseExpr(lIndex).Expressions)
        AddExpressions(aoExpr, maoCaseStatement(lIndex).Expressions)
      Next lIndex
      If Not moElseStatement Is Nothing Then
        AddExpressions(aoExpr, moElseStatement.Expressions)
      End If

      Return aoExpr
    End Get
  End Property

  Public Overrides Property TopStatements() As CStatementBase()
    Get
      Dim aoStatements(-1) As CStatementBase

      For lIndex As Integer = 0 To maoCaseStatement.Length - 1
        AddStatements(aoStatements, maoCaseStatement(lIndex))
      Next lIndex
      If Not moElseStatement Is Nothing Then
        AddStatements(aoStatements, moElseStatement)
      End If

      Return aoStatements
    End Get
    Set(value() As CStatementBase)
      ' One counter is passed to every SetStatements call. The value array is read in the getter's
      ' order: case bodies first, then the Else body when there is one.
      Dim lIndex As Integer = 0

      For lIndex2 As Integer = 0 To maoCaseStatement.Length - 1
        SetStatements(value, lIndex, maoCaseStatement(lIndex2))
      Next lIndex2
      If Not moElseStatement Is Nothing Then
        SetStatements(value, lIndex, moElseStatement)
      End If
    End Set
  End Property

  Public Overrides ReadOnly Property Statements() As CStatementBase()
    Get
      Dim aoStatements(-1) As CStatementBase

      ' Each body is followed immediately by its nested statements, giving a pre-order listing of
      ' the whole subtree.
      For lIndex As Integer = 0 To maoCaseStatement.Length - 1
        AddStatements(aoStatements, maoCaseStatement(lIndex))
        AddStatements(aoStatements, maoCaseStatement(lIndex).Statements)
      Next lIndex
      If Not moElseStatement Is Nothing Then
        AddStatements(aoStatements, moElseStatement)
        AddStatements(aoStatements, moElseStatement.Statements)
      End If

      Return aoStatements
    End Get
  End Property

End Class
