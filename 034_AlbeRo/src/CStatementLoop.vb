''' <summary>
''' Emits Visual Basic source for one loop statement. The loop kind chooses between While…End While
''' and the pre-test, post-test and unconditional Do…Loop forms. GenerateCode writes the header,
''' asks the body statement for its indented text, then writes the closing line, building a matching
''' list of source line numbers as it goes. The condition expression and the body are the two
''' children: Clone copies both deeply, and the expression and statement properties expose them to
''' tree-wide traversals. The condition is optional because the plain Do…Loop form has none.
''' </summary>
Friend Class CStatementLoop : Inherits CStatementBase
  Friend Enum enuLoopType
    enuWhile
    enuDoLoop
    enuDoWhile
    enuDoUntil
    enuDoLoopWhile
    enuDoLoopUntil
  End Enum

  ''' <summary>
  ''' Selects which of the six header and footer shapes GenerateCode emits; only the five
  ''' conditional kinds use moLoopExpr.
  ''' </summary>
  Private mnLoopType As enuLoopType
  ''' <summary>
  ''' Condition tested by the loop; it may be Nothing, and the members other than GenerateCode check
  ''' for that, while GenerateCode reads it only for the conditional kinds.
  ''' </summary>
  Private moLoopExpr As CExprBase
  Private moLoopStatements As CStatementBase

  Public Sub New(nLoopType As enuLoopType, oLoopExpr As CExprBase, oLoopStatements As CStatementBase)
    mnLoopType = nLoopType
    moLoopExpr = oLoopExpr
    moLoopStatements = oLoopStatements
  End Sub

  Public Overrides Function GenerateCode(nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    ReDim anSourceLineNumbers(-1)
    Dim anLineNum() As Integer = Nothing
    Dim sVal As String

    ' Both ends default to the statement's own line. Pre-test kinds move the start to the
    ' condition's line and post-test kinds move the end, so the line that holds the condition is
    ' numbered from the expression.
    Dim nBeginSourceLine As Integer = SourceLineNumber
    Dim nEndSourceLine As Integer = SourceLineNumber

    Select Case mnLoopType
      Case enuLoopType.enuDoLoop
        sVal = GetIndentation(nIndent) & "Do" & vbCrLf &
                   moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                   GetIndentation(nIndent) & "Loop" & vbCrLf

      Case enuLoopType.enuDoLoopWhile
        sVal = GetIndentation(nIndent) & "Do" & vbCrLf &
                   moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                   GetIndentation(nIndent) & "Loop While " & moLoopExpr.GenerateCode() & vbCrLf
        nEndSourceLine = moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoLoopUntil
        sVal = GetIndentation(nIndent) & "Do " & vbCrLf &
                   moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                   GetIndentation(nIndent) & "Loop Until " & moLoopExpr.GenerateCode() & vbCrLf
        nEndSourceLine = moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoWhile
        sVal = GetIndentation(nIndent) & "Do While " & moLoopExpr.GenerateCode() & vbCrLf &
                 moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                 GetIndentation(nIndent) & "Loop" & vbCrLf
        nBeginSourceLine = moLoopExpr.SourceLineNumber

      Case enuLoopType.enuDoUntil
        sVal = GetIndentation(nIndent) & "Do Until " & moLoopExpr.GenerateCode() & vbCrLf &
                 moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                 GetIndentation(nIndent) & "Loop" & vbCrLf
        nBeginSourceLine = moLoopExpr.SourceLineNumber

      Case enuLoopType.enuWhile
        sVal = GetIndentation(nIndent) & "While " & moLoopExpr.GenerateCode() & vbCrLf &
                 moLoopStatements.GenerateCode(nIndent + 1, anLineNum) &
                 GetIndentation(nIndent) & "End While" & vbCrLf
        nBeginSourceLine = moLoopExpr.SourceLineNumber

      ' An unknown kind yields a message string rather than code, yet it still gets the two
      ' boundary line numbers below.
      Case Else
        sVal = "Unsupported loop type: " & CInt(mnLoopType)
    End Select

    AddLineNumber(anSourceLineNumbers, nBeginSourceLine)
    anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anLineNum)
    AddLineNumber(anSourceLineNumbers, nEndSourceLine)

    Return sVal
  End Function

  Public Overrides Function Clone() As CExprBase
    Dim oNewLoop As CExprBase
    Dim oLoopExpr As CExprBase = Nothing

    ' Do…Loop has no condition, so a condition is cloned only when present; the body is always
    ' cloned.
    If Not moLoopExpr Is Nothing Then
      oLoopExpr = moLoopExpr.Clone()
    End If
    oNewLoop = New CStatementLoop(mnLoopType, oLoopExpr, DirectCast(moLoopStatements.Clone(), CStatementBase))
    InternalClone(oNewLoop)
    Return oNewLoop
  End Function

  Public Overrides Property TopExpressions() As CExprBase()
    Get
      If moLoopExpr Is Nothing Then
        Return New CExprBase() {}
      Else
        Return New CExprBase() {moLoopExpr}
      End If
    End Get
    Set(value() As CExprBase)
      ' Assignment happens only when a condition already exists, matching the getter, which
      ' returns an empty array for loops without a condition.
      If Not moLoopExpr Is Nothing Then
        moLoopExpr = value(0)
      End If
    End Set
  End Property

  Public Overrides ReadOnly Property Expressions() As CExprBase()
    Get
      Dim aoExpr(-1) As CExprBase

      ' The order is the condition, then its nested expressions, then every expression inside the
      ' body.
      If Not moLoopExpr Is Nothing Then
        AddExpressions(aoExpr, moLoopExpr)
        AddExpressions(aoExpr, moLoopExpr.Expressions)
      End If
      AddExpressions(aoExpr, moLoopStatements.Expressions)

      Return aoExpr
    End Get
  End Property

  Public Overrides Property TopStatements() As CStatementBase()
    Get
      Return New CStatementBase() {moLoopStatements}
    End Get
    Set(value() As CStatementBase)
      moLoopStatements = DirectCast(value(0), CStatements)
    End Set
  End Property

  Public Overrides ReadOnly Property Statements() As CStatementBase()
    Get
      Dim oRetVal(-1) As CStatementBase
      AddStatements(oRetVal, moLoopStatements)
      ' The body comes first, then its nested statements, flattened into one array.
      AddStatements(oRetVal, moLoopStatements.Statements)
      Return oRetVal
    End Get
  End Property
End Class
