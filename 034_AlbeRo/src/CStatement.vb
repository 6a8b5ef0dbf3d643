''' <summary>
''' Statement nodes of a syntax tree, each of which writes itself back out as Visual Basic source
''' text. GenerateCode takes an indent level and fills its ByRef array with the source line numbers
''' of what it emits. The compound nodes (CStatements, CStatementForLoop, CStatementIf) render their
''' children one indent deeper and merge the children's arrays into their own with
''' CombineLineNumbers. TopExpressions and TopStatements expose a node's direct children and can
''' replace them. Expressions and Statements return every descendant in one flattened array. Clone
''' rebuilds the node from cloned children and then passes the copy to InternalClone.
''' </summary>
Friend Class CStatementCall
    Inherits CStatementBase

    ''' <summary>
    ''' The called function's expression. It is both what follows "Call" in the output and this
    ''' statement's only top expression.
    ''' </summary>
    Private moExpr As CExprFunctionCall

    Public Sub New(ByVal oExpr As CExprFunctionCall)
        MyBase.New()

        moExpr = oExpr
    End Sub

    ''' <summary>
    ''' Emits a single line, "Call " followed by the call expression and any comment, so the
    ''' line-number array holds just this statement's own SourceLineNumber.
    ''' </summary>
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return GetIndentation(nIndent) & "Call " & moExpr.GenerateCode & Comment & vbNewLine
    End Function

    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CStatementBase

        ' Clones the call expression before wrapping it, so changes to the copy's FunctionName do
        ' not reach this statement.
        oExprRtnVal = New CStatementCall(moExpr.Clone)
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

    ''' <summary>
    ''' Returns a one-element array holding the call expression, which lets tree rewrites swap the
    ''' whole call out.
    ''' </summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moExpr}
        End Get

        Set(ByVal value As CExprBase())
            ' Only element 0 is read, and it is stored in a CExprFunctionCall field, so the
            ' replacement must be a function call expression.
            moExpr = value(0)
        End Set
    End Property

    ''' <summary>
    ''' Flattens the tree: the call expression comes first, then all of its own sub-expressions in
    ''' the order that node reports them.
    ''' </summary>
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase

            ReDim aoExprs(-1)
            AddExpressions(aoExprs, moExpr)
            AddExpressions(aoExprs, moExpr.Expressions)
            Return aoExprs
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the wrapped expression directly, so renaming here changes the expression
    ''' that Expressions and TopExpressions return.
    ''' </summary>
    Public Property FunctionName() As String
        Get
            Return moExpr.FunctionName
        End Get

        Set(ByVal value As String)
            moExpr.FunctionName = value
        End Set
    End Property

    Public ReadOnly Property NumParameters() As Integer
        Get
            Return moExpr.NumParameters
        End Get
    End Property
End Class

''' <summary>
''' Placeholder for a blank statement. RemoveEmpty in CStatements deletes nodes of this type by
''' their type alone.
''' </summary>
Friend Class CStatementEmpty
    Inherits CStatementLiteral
    Public Sub New()
        MyBase.New("")
    End Sub
    ''' <summary>
    ''' Emits no indentation, no keyword and no newline, only the comment text. When there is no
    ''' comment the result is empty, and CStatements then drops the output and its line number.
    ''' </summary>
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return Comment() & ""
    End Function
    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CStatementBase
        ' Rebuilds through the parameterless constructor, because the literal text is always
        ' empty.
        oExprRtnVal = New CStatementEmpty
        InternalClone(oExprRtnVal)
        Return oExprRtnVal
    End Function

End Class

''' <summary>
''' Renders one of the four VB Exit forms, chosen when the node is built.
''' </summary>
Friend Class CStatementExit
    Inherits CStatementBase

    Friend Enum enuExitType
        enuExitDo
        enuExitFor
        enuExitSelect
        enuExitWhile
    End Enum

    ''' <summary>
    ''' Fixed at construction. It is not exposed for change, and Clone carries it over unchanged.
    ''' </summary>
    Private mnExitType As enuExitType

    Public Sub New(ByVal nExitType As enuExitType)
        MyBase.New()

        mnExitType = nExitType
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sRtnVal As String

        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' Each case keeps a space after the keyword, so a following comment stays separated. For
        ' enuExitFor at indent 2 the output is the indentation, "Exit For ", the comment and a
        ' newline.
        Select Case mnExitType
            Case enuExitType.enuExitDo
                sRtnVal = GetIndentation(nIndent) & "Exit Do " & Comment & vbNewLine
            Case enuExitType.enuExitFor
                sRtnVal = GetIndentation(nIndent) & "Exit For " & Comment & vbNewLine
            Case enuExitType.enuExitSelect
                sRtnVal = GetIndentation(nIndent) & "Exit Select " & Comment & vbNewLine
            Case enuExitType.enuExitWhile
                sRtnVal = GetIndentation(nIndent) & "Exit While " & Comment & vbNewLine
            Case Else
                ' Reached only for an enum value outside the four declared members. In that case
                ' the output text itself carries the marker.
                sRtnVal = GetIndentation(nIndent) & "Exit Unknown exit type " & Comment & vbNewLine
        End Select

        Return sRtnVal
    End Function

    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CStatementBase

        oExprRtnVal = New CStatementExit(mnExitType)
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

    ''' <summary>
    ''' An Exit has no child expressions, so the getter is empty and the setter discards whatever it
    ''' is given.
    ''' </summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get

        Set(ByVal value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property
End Class

Friend Class CStatementReturn
    Inherits CStatementBase

    ''' <summary>
    ''' The value being returned. GenerateCode and Expressions dereference it without a check, so it
    ''' must be set.
    ''' </summary>
    Private moExpr As CExprBase

    Public Sub New(ByVal oExpr As CExprBase)
        MyBase.New()

        moExpr = oExpr
    End Sub

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        ' A single output line: "Return", the rendered value and the comment, recorded under this
        ' statement's own line number.
        Return GetIndentation(nIndent) & "Return " & moExpr.GenerateCode & Comment & vbNewLine
    End Function

    ''' <summary>
    ''' The return expression itself, followed by its flattened sub-expressions, in the same layout
    ''' that CStatementCall uses.
    ''' </summary>
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase

            ReDim aoExprs(-1)
            AddExpressions(aoExprs, moExpr)
            AddExpressions(aoExprs, moExpr.Expressions)
            Return aoExprs
        End Get
    End Property

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {moExpr}
        End Get

        Set(ByVal value As CExprBase())
            moExpr = value(0)
        End Set
    End Property

    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CStatementBase

        oExprRtnVal = New CStatementReturn(moExpr.Clone)
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

    ''' <summary>
    ''' Hands out the stored expression object itself, so any change to it shows up in this
    ''' statement.
    ''' </summary>
    Public ReadOnly Property ReturnExpression() As CExprBase
        Get
            Return moExpr
        End Get
    End Property
End Class

''' <summary>
''' Emits a "Goto label" line whose indent can be pinned regardless of how deeply it is nested.
''' </summary>
Friend Class CStatementGoto
    Inherits CStatementBase

    Private msLabel As String
    Private mnForceIndent As Integer          'forced indent level so that goto statements can be positioned to the left of the current code level

    Public Sub New(ByVal sLabel As String)
        msLabel = sLabel
        ' A value of -1 means no forced indent, so GenerateCode falls back to the caller's
        ' nIndent.
        mnForceIndent = -1
    End Sub
    Public Sub New(ByVal sLabel As String, ByVal nForceIndent As Integer)
        msLabel = sLabel
        mnForceIndent = nForceIndent
    End Sub
    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CExprBase
        ' Keeps the forced indent, so a cloned goto lands in the same column as the original.
        oExprRtnVal = New CStatementGoto(msLabel, mnForceIndent)
        InternalClone(oExprRtnVal)
        Return oExprRtnVal
    End Function
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sRtnVal As String

        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' A forced indent of 0 puts the Goto at the left margin even inside a loop rendered at
        ' indent 3. A negative value follows nesting instead.
        If mnForceIndent >= 0 Then
            sRtnVal = GetIndentation(mnForceIndent) & "Goto " & msLabel & Comment & vbNewLine
        Else
            sRtnVal = GetIndentation(nIndent) & "Goto " & msLabel & Comment & vbNewLine
        End If
        Return sRtnVal
    End Function
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get

        Set(ByVal value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property
End Class

''' <summary>
''' Emits a fixed string verbatim as one line. Subclasses build on it for empty statements and
''' untokenizable input.
''' </summary>
Friend Class CStatementLiteral
    Inherits CStatementBase

    Private msLiteral As String
    Private mnForceIndent As Integer          'forced indent level so that major code flow statements can be positioned to the left of the current code level

    Public Sub New(ByVal sLiteral As String)
        msLiteral = sLiteral
        ' -1 marks that no indent is forced.
        mnForceIndent = -1
    End Sub

    Public Sub New(ByVal sLiteral As String, ByVal nForceIndent As Integer)
        msLiteral = sLiteral
        mnForceIndent = nForceIndent
    End Sub

    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CExprBase

        ' Copies both the text and the forced indent. Subclasses override this because their
        ' constructors differ.
        oExprRtnVal = New CStatementLiteral(msLiteral, mnForceIndent)
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

    'use forced indent if it is not negative
    ' Also add comment
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sRtnVal As String

        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' The same forced-indent rule as CStatementGoto: any non-negative mnForceIndent replaces
        ' nIndent. The literal is appended exactly as stored, followed by the comment and a
        ' newline.
        If mnForceIndent >= 0 Then
            sRtnVal = GetIndentation(mnForceIndent) & msLiteral & Comment & vbNewLine
        Else
            sRtnVal = GetIndentation(nIndent) & msLiteral & Comment & vbNewLine
        End If
        Return sRtnVal
    End Function
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get

        Set(ByVal value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property
End Class

''' <summary>
''' Either a counted For loop (variable, start, end, optional step) or a For Each over a group
''' expression. Which one it is depends on whether moGroupExpr is set.
''' </summary>
Friend Class CStatementForLoop
    Inherits CStatementBase

    Private moVariable As CExprBase
    ''' <summary>
    ''' Optional. When present, its .NET type name is rendered as an "As" clause after the loop
    ''' variable.
    ''' </summary>
    Private moType As System.Type
    Private moStart As CExprBase
    Private moEnd As CExprBase
    ''' <summary>
    ''' Nothing means no Step clause. TopExpressions and Clone use that to decide how many children
    ''' there are.
    ''' </summary>
    Private moStep As CExprBase
    ''' <summary>
    ''' When set, the node is in For Each form, and moStart, moEnd and moStep stay Nothing.
    ''' </summary>
    Private moGroupExpr As CExprBase       'for pattern 'For Each oIndoor in oIndoorGroup.tGroupMember'
    Private moStatements As CStatements
    ''' <summary>
    ''' A flag that is carried through clones and exposed through IsBarLoop. Code generation never
    ''' reads it.
    ''' </summary>
    Private mbBarLoop As Boolean
    ''' <summary>
    ''' Line number recorded for the closing Next line. It stays -1 unless it is assigned through
    ''' NextLineNumber.
    ''' </summary>
    Private mnNextLineNumber As Integer = -1

    ''' <summary>
    ''' The four-argument form always marks the loop as a bar loop. It delegates to the string-based
    ''' overload below.
    ''' </summary>
    Public Sub New(ByVal sVariable As String, ByVal sStart As String, ByVal sEnd As String, ByVal oStatements As CStatementBase)
        ' The baronizer's loop over the bars.
        Me.New(sVariable, sStart, sEnd, oStatements, True)
    End Sub

    Public Sub New(ByVal sVariable As String, ByVal sStart As String, ByVal sEnd As String, ByVal oStatements As CStatementBase, ByVal bBarLoop As Boolean)
        ' Wraps the raw strings as a variable reference and two literal expressions, and puts the
        ' single body statement in a new CStatements. No step is given.
        Me.New(New CExprVariableReference(sVariable), New CExprLiteral(sStart), New CExprLiteral(sEnd), CType(Nothing, CExprBase), New CStatements(oStatements), bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        Me.New(oVariable, oStart, oEnd, CType(Nothing, CExprBase), oStatements, bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, ByVal oStep As CExprBase, ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        Me.New(oVariable, CType(Nothing, System.Type), oStart, oEnd, oStep, oStatements, bBarLoop)
    End Sub

    Public Sub New(ByVal oVariable As CExprBase, ByVal oType As System.Type, ByVal oStart As CExprBase, ByVal oEnd As CExprBase, ByVal oStep As CExprBase, ByVal oStatements As CStatements, ByVal bBarLoop As Boolean)
        MyBase.New()

        ' The loop variable must be a plain variable reference, or an array indexer whose second
        ' top expression is a variable reference. Anything else is rejected before any field is
        ' set.
        If ((TypeOf oVariable Is CExprArrayIndexer AndAlso TypeOf (DirectCast(oVariable, CExprArrayIndexer).TopExpressions(1)) Is CExprVariableReference) OrElse (TypeOf oVariable Is CExprVariableReference)) Then
            moVariable = oVariable
            moType = oType
            moStart = oStart
            moEnd = oEnd
            moStep = oStep
            mbBarLoop = bBarLoop
            moStatements = oStatements
        Else
            ' Throws ArgumentException naming the rejected node type, so an invalid loop is never
            ' built.
            Throw New ArgumentException("CStatementForLoop.New(): invalid CExprBase type for variable: " & oVariable.GetType.ToString)
        End If
    End Sub

    'for pattern 'For Each oIndoor in oIndoorGroup.tGroupMember'
    Public Sub New(ByVal oVariable As CExprBase, ByVal oType As System.Type, ByVal oGroupExpr As CExprBase, ByVal oStatements As CStatements)
        MyBase.New()

        ' This For Each form skips the variable-type check done by the counted-loop constructor.
        ' LoopVariable throws later if the variable is neither accepted shape.
        moVariable = oVariable
        moType = oType
        moGroupExpr = oGroupExpr
        mbBarLoop = False
        moStatements = oStatements
    End Sub

    'Support for 'For Each' loops
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' The variable's own line numbers start the list. The body's numbers and then the Next
        ' line number are appended after them.
        ReDim anSourceLineNumbers(-1)
        Dim anStatementSourceLineNumbers() As Integer
        Dim sCode As String
        ' The counted form is chosen when there is no group expression. The For Each form uses the
        ' group expression in place of start, end and step.
        If moGroupExpr Is Nothing Then
            sCode = GetIndentation(nIndent) & "For " & moVariable.GenerateCode(0, anSourceLineNumbers)
            If moType IsNot Nothing Then
                ' moType.Name is the bare .NET name. For a loop "i" from 0 to 9 typed
                ' System.Int32, the header becomes "For i As Int32 = 0 To 9".
                sCode = sCode & " As " & moType.Name
            End If
            sCode = sCode & " = " & moStart.GenerateCode & " To " & moEnd.GenerateCode
            If moStep IsNot Nothing Then
                sCode = sCode & " Step " & moStep.GenerateCode
            End If
        Else
            sCode = GetIndentation(nIndent) & "For Each " & moVariable.GenerateCode(0, anSourceLineNumbers)
            If moType IsNot Nothing Then
                sCode = sCode & " As " & moType.Name
            End If
            sCode = sCode & " In " & moGroupExpr.GenerateCode
        End If
        ' The body is rendered one level deeper into its own line array. The closing "Next"
        ' repeats the variable at the loop's own indent, and the comment attaches only to the
        ' header line.
        sCode = sCode & Comment & vbNewLine & moStatements.GenerateCode(nIndent + 1, anStatementSourceLineNumbers) & GetIndentation(nIndent) & "Next " & moVariable.GenerateCode & vbNewLine
        ' Header numbers come first and body numbers follow, matching the order of lines in the
        ' generated text.
        anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anStatementSourceLineNumbers)

        ' Comes last because "Next" is the final line emitted.
        AddLineNumber(anSourceLineNumbers, mnNextLineNumber)

        Return sCode
    End Function
    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CExprBase

        ' The group-expression test goes first because the For Each constructor takes no start,
        ' end or step. Otherwise the presence of a step picks which counted overload is used.
        If moGroupExpr IsNot Nothing Then
            oExprRtnVal = New CStatementForLoop(moVariable.Clone, moType, moGroupExpr.Clone, CType(moStatements.Clone, CStatements))
        ElseIf moStep Is Nothing Then
            oExprRtnVal = New CStatementForLoop(moVariable.Clone, moType, moStart.Clone, moEnd.Clone, CType(Nothing, CExprBase), CType(moStatements.Clone, CStatements), mbBarLoop)
        Else
            oExprRtnVal = New CStatementForLoop(moVariable.Clone, moType, moStart.Clone, moEnd.Clone, moStep.Clone, CType(moStatements.Clone, CStatements), mbBarLoop)
        End If
        InternalClone(oExprRtnVal)
        ' Set after InternalClone, because no constructor takes the Next line number.
        DirectCast(oExprRtnVal, CStatementForLoop).NextLineNumber = mnNextLineNumber

        Return oExprRtnVal
    End Function


    ''' <summary>
    ''' The shape depends on the form: [variable, group] for For Each, [variable, start, end]
    ''' without a step, and [variable, start, end, step] with one.
    ''' </summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            If moGroupExpr IsNot Nothing Then
                Return {moVariable, moGroupExpr}
            Else
                If moStep Is Nothing Then
                    Return {moVariable, moStart, moEnd}
                Else
                    Return {moVariable, moStart, moEnd, moStep}
                End If
            End If
        End Get

        Set(ByVal value As CExprBase())
            ' The setter expects the same shape the getter gave. A step value is read only when a
            ' step already exists, so one cannot be added this way.
            If moGroupExpr IsNot Nothing Then
                moVariable = value(0)
                moGroupExpr = value(1)
            Else
                moVariable = value(0)
                moStart = value(1)
                moEnd = value(2)
                If moStep IsNot Nothing Then
                    moStep = value(3)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Each part that exists is added, followed by its descendants, in the order variable, start,
    ''' end, step, group. The body is added last.
    ''' </summary>
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase

            ReDim aoExprs(-1)
            AddExpressions(aoExprs, moVariable)
            AddExpressions(aoExprs, moVariable.Expressions)

            If moStart IsNot Nothing Then
                AddExpressions(aoExprs, moStart)
                AddExpressions(aoExprs, moStart.Expressions)
            End If
            If moEnd IsNot Nothing Then
                AddExpressions(aoExprs, moEnd)
                AddExpressions(aoExprs, moEnd.Expressions)
            End If
            If moStep IsNot Nothing Then
                AddExpressions(aoExprs, moStep)
                AddExpressions(aoExprs, moStep.Expressions)
            End If
            If moGroupExpr IsNot Nothing Then
                AddExpressions(aoExprs, moGroupExpr)
                AddExpressions(aoExprs, moGroupExpr.Expressions)
            End If

            ' Only the body's descendant expressions are added. CStatements itself reports no top
            ' expressions.
            AddExpressions(aoExprs, moStatements.Expressions)

            Return aoExprs
        End Get
    End Property

    ''' <summary>
    ''' The whole body CStatements is the single top statement. A replacement must be a CStatements,
    ''' since it is stored in that field.
    ''' </summary>
    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Return {moStatements}
        End Get

        Set(ByVal value As CStatementBase())
            moStatements = value(0)
        End Set
    End Property

    ''' <summary>
    ''' The body block, followed by every statement nested inside it, flattened.
    ''' </summary>
    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim aoStmts() As CStatementBase

            ReDim aoStmts(-1)
            AddStatements(aoStmts, moStatements)
            AddStatements(aoStmts, moStatements.Statements)

            Return aoStmts
        End Get
    End Property

    Public Property IsBarLoop() As Boolean
        Get
            Return mbBarLoop
        End Get

        Set(ByVal value As Boolean)
            mbBarLoop = value
        End Set
    End Property

    Public Property LoopStatement() As CStatements
        Get
            Return moStatements
        End Get

        Set(ByVal value As CStatements)
            moStatements = value
        End Set
    End Property

    ''' <summary>
    ''' For an array indexer, the name is taken from the indexer's first top expression, which must
    ''' be a variable reference or the cast fails.
    ''' </summary>
    Public ReadOnly Property LoopVariable() As String
        Get
            If TypeOf moVariable Is CExprVariableReference Then
                Return (DirectCast(moVariable, CExprVariableReference).VariableName)
            Else
                If TypeOf moVariable Is CExprArrayIndexer Then
                    Return (DirectCast(DirectCast(moVariable, CExprArrayIndexer).TopExpressions(0), CExprVariableReference).VariableName)
                Else
                    Throw New ArgumentException("LoopVariable: invalid CExprBase type for variable: " & moVariable.GetType.ToString)
                End If
            End If
        End Get
    End Property

    Public Property NextLineNumber() As Integer
        Get
            Return mnNextLineNumber
        End Get

        Set(ByVal value As Integer)
            mnNextLineNumber = value
        End Set
    End Property
End Class

''' <summary>
''' An If / ElseIf / Else chain. Each condition in maoIfExpr pairs by index with the branch at the
''' same position in maoThenStatement.
''' </summary>
Friend Class CStatementIf
    Inherits CStatementBase

    ''' <summary>
    ''' Parallel to maoThenStatement. GenerateCode and Expressions index both arrays by the same
    ''' position, so the branch array must be at least as long as this one.
    ''' </summary>
    Private maoIfExpr() As CExprBase
    Private maoThenStatement() As CStatementBase
    Private moElseStatement As CStatementBase
    ''' <summary>
    ''' Line number for the closing "End If". It stays -1 unless it is assigned through
    ''' EndIfLineNumber or Clone.
    ''' </summary>
    Private mnEndIfLineNumber As Integer = -1

    Public Sub New(ByVal oIfExpr As CExprBase, ByVal oThenStatement As CStatementBase)
        Me.New(oIfExpr, oThenStatement, Nothing)
    End Sub

    Public Sub New(ByVal oIfExpr As CExprBase, ByVal oThenStatement As CStatementBase, ByVal oElseStatement As CStatementBase)
        ' Wraps the single condition and branch in one-element arrays, so the two-branch form is
        ' just a chain of length one.
        Me.New(New CExprBase() {oIfExpr}, New CStatementBase() {oThenStatement}, oElseStatement)
    End Sub

    Public Sub New(ByVal aoIfExpr() As CExprBase, ByVal aoThenStatement() As CStatementBase, ByVal oElseStatement As CStatementBase)
        MyBase.New()

        maoIfExpr = aoIfExpr
        maoThenStatement = aoThenStatement
        moElseStatement = oElseStatement
    End Sub

    'in generate code: fix bug relating to missing source line numbers
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim anStatementSourceLineNumbers() As Integer
        Dim nIndex As Integer
        Dim sCode As String
        Dim sStatement As String

        sCode = ""

        ' Starts empty. Line numbers are appended in the same order as the lines they describe.
        ReDim anSourceLineNumbers(-1)

        'render in single line
        If maoIfExpr.Length = 1 AndAlso moElseStatement Is Nothing AndAlso maoThenStatement.Length = 1 Then
            ' The compact form is used only for one condition, no Else, and a single assignment or
            ' call branch. An example output is "If x > 0 Then y = 1".
            If TypeOf maoThenStatement(0) Is CStatementAssignment OrElse TypeOf maoThenStatement(0) Is CStatementCall Then
                sStatement = maoThenStatement(0).GenerateCode(0, anStatementSourceLineNumbers)
                ' The branch ends its own line with a newline, so that is trimmed before it is
                ' joined onto the If line. The comment and a single newline are added at the end.
                If sStatement.EndsWith(vbNewLine) Then sStatement = sStatement.Substring(0, sStatement.Length - vbNewLine.Length)
                ' The whole statement is one line, so only the If node's own line number is
                ' recorded. The branch's numbers are dropped.
                AddLineNumber(anSourceLineNumbers, SourceLineNumber)
                Return GetIndentation(nIndent) & "If " & maoIfExpr(0).GenerateCode & " Then " & sStatement & Comment & vbNewLine
            End If
        End If

        For nIndex = 0 To maoIfExpr.Length - 1
            ' Each branch is rendered one indent deeper. Its line numbers come back in
            ' anStatementSourceLineNumbers and are merged after the condition's number.
            sStatement = maoThenStatement(nIndex).GenerateCode(nIndent + 1, anStatementSourceLineNumbers)

            'add 'If as ElseIf' detection/rendering
            'fix bug: missing crlf at end of code line
            sCode = sCode & GetIndentation(nIndent) & IIf(nIndex = 0, "If ", "ElseIf ") & maoIfExpr(nIndex).GenerateCode & " Then" & vbNewLine
            'don't add statement if it is an empty array
            If sStatement.Length > 0 Then
                ' A branch that renders to nothing adds no text, leaving the If or ElseIf line
                ' followed directly by the next clause.
                sCode = sCode & sStatement
            End If
            ' The If or ElseIf header line is numbered with its condition expression's own
            ' SourceLineNumber, not the statement's.
            AddLineNumber(anSourceLineNumbers, maoIfExpr(nIndex).SourceLineNumber)
            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anStatementSourceLineNumbers)
        Next nIndex

        If moElseStatement IsNot Nothing Then
            sStatement = moElseStatement.GenerateCode(nIndent + 1, anStatementSourceLineNumbers)
            sCode = sCode & GetIndentation(nIndent) & "Else" & vbNewLine
            'don't add statement if it is an empty array
            If sStatement.Length > 0 Then
                sCode = sCode & sStatement
            End If

            'Add line number for 'Else' line if there is one in the statement source line number list - it will always be first
            If anStatementSourceLineNumbers.Length > 0 AndAlso anStatementSourceLineNumbers(0) > 0 Then
                AddLineNumber(anSourceLineNumbers, anStatementSourceLineNumbers(0) - 1)
            ElseIf anSourceLineNumbers.Length > 0 AndAlso anSourceLineNumbers(anSourceLineNumbers.Length - 1) >= 0 Then
                AddLineNumber(anSourceLineNumbers, anSourceLineNumbers(anSourceLineNumbers.Length - 1) + 1)
            Else
                ' Falls back to the If statement's own line number when neither neighbour gives a
                ' non-negative value.
                AddLineNumber(anSourceLineNumbers, SourceLineNumber)
            End If

            anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anStatementSourceLineNumbers)
        End If

        ' The statement comment goes on the End If line in the multi-line form. The compact form
        ' puts it on the single If line.
        sCode = sCode & GetIndentation(nIndent) & "End If" & Comment & vbNewLine
        'fix code gen
        AddLineNumber(anSourceLineNumbers, mnEndIfLineNumber)

        Return sCode
    End Function

    ''' <summary>
    ''' Deep-copies every condition and branch, and the Else branch if there is one, so the clone
    ''' shares no child nodes.
    ''' </summary>
    Public Overrides Function Clone() As CExprBase
        Dim aoIfExpr() As CExprBase
        Dim aoThenStatement() As CStatementBase
        Dim oExprRtnVal As CExprBase
        Dim nIndex As Integer

        ReDim aoIfExpr(maoIfExpr.Length - 1)
        For nIndex = 0 To maoIfExpr.Length - 1
            aoIfExpr(nIndex) = maoIfExpr(nIndex).Clone
        Next nIndex

        ReDim aoThenStatement(maoThenStatement.Length - 1)
        For nIndex = 0 To maoThenStatement.Length - 1
            aoThenStatement(nIndex) = CType(maoThenStatement(nIndex).Clone, CStatementBase)
        Next nIndex
        If moElseStatement Is Nothing Then
            oExprRtnVal = New CStatementIf(aoIfExpr, aoThenStatement, Nothing)
        Else
            oExprRtnVal = New CStatementIf(aoIfExpr, aoThenStatement, CType(moElseStatement.Clone, CStatementBase))
        End If
        InternalClone(oExprRtnVal)
        ' Copied after InternalClone, because no constructor accepts the End If line number.
        DirectCast(oExprRtnVal, CStatementIf).EndIfLineNumber = mnEndIfLineNumber
        Return oExprRtnVal
    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' Returns the stored condition array itself, not a copy, so writes to its elements
            ' change this node.
            Return maoIfExpr
        End Get

        Set(ByVal value As CExprBase())
            maoIfExpr = value
        End Set
    End Property

    ''' <summary>
    ''' For each index, the condition, then its descendants, then the descendants of the matching
    ''' branch. The Else branch's descendants come last.
    ''' </summary>
    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase
            Dim nIndex As Integer

            ReDim aoExprs(-1)
            For nIndex = 0 To maoIfExpr.Length - 1
                AddExpressions(aoExprs, maoIfExpr(nIndex))
                AddExpressions(aoExprs, maoIfExpr(nIndex).Expressions)
                AddExpressions(aoExprs, maoThenStatement(nIndex).Expressions)
            Next nIndex
            If moElseStatement IsNot Nothing Then AddExpressions(aoExprs, moElseStatement.Expressions)

            Return aoExprs
        End Get
    End Property

    ''' <summary>
    ''' All branches in index order, then the Else branch if present. The setter below consumes
    ''' values in this same order.
    ''' </summary>
    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Dim nIndex As Integer
            Dim aoStatements() As CStatementBase

            ReDim aoStatements(-1)
            For nIndex = 0 To maoThenStatement.Length - 1
                AddStatements(aoStatements, maoThenStatement(nIndex))
            Next nIndex
            If moElseStatement IsNot Nothing Then AddStatements(aoStatements, moElseStatement)

            Return aoStatements
        End Get

        Set(ByVal value As CStatementBase())
            ' nSetIndex is threaded through each SetStatements call, so consecutive entries of
            ' value line up with the branches in getter order.
            Dim nSetIndex As Integer
            Dim nIndex As Integer

            nSetIndex = 0
            For nIndex = 0 To maoThenStatement.Length - 1
                SetStatements(value, nSetIndex, maoThenStatement(nIndex))
            Next nIndex
            If moElseStatement IsNot Nothing Then SetStatements(value, nSetIndex, moElseStatement)
        End Set
    End Property

    ''' <summary>
    ''' Each branch is followed by all its nested statements, then the Else branch and its nested
    ''' statements.
    ''' </summary>
    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim nIndex As Integer
            Dim aoStatements() As CStatementBase
            Dim aoThenStatements() As CStatementBase

            ReDim aoStatements(-1)
            For nIndex = 0 To maoThenStatement.Length - 1
                AddStatements(aoStatements, maoThenStatement(nIndex))
                aoThenStatements = maoThenStatement(nIndex).Statements
                AddStatements(aoStatements, maoThenStatement(nIndex).Statements)
            Next nIndex

            If moElseStatement IsNot Nothing Then
                AddStatements(aoStatements, moElseStatement)
                AddStatements(aoStatements, moElseStatement.Statements)
            End If

            Return aoStatements
        End Get
    End Property

    Public Property EndIfLineNumber() As Integer
        Get
            Return mnEndIfLineNumber
        End Get

        Set(ByVal value As Integer)
            mnEndIfLineNumber = value
        End Set
    End Property
End Class

''' <summary>
''' An ordered block of statements, which is itself a statement. Loops and Ifs use it as a body, and
''' blocks can be nested.
''' </summary>
Friend Class CStatements
    Inherits CStatementBase

    ''' <summary>
    ''' Direct children in render order. Insert and Remove use positions in this list.
    ''' </summary>
    Private maoStatements As List(Of CStatementBase)

    Public Sub New()
        MyBase.New()

        maoStatements = New List(Of CStatementBase)()
    End Sub

    ''' <summary>
    ''' A convenient form for a body of one statement. That statement is added as the first entry.
    ''' </summary>
    Public Sub New(ByVal oStatement As CStatementBase)
        MyBase.New()

        maoStatements = New List(Of CStatementBase)()
        Me.Add(oStatement)
    End Sub

    ''' <summary>
    ''' Each child is cloned in order into a fresh block, so the copy and the original can be edited
    ''' independently.
    ''' </summary>
    Public Overrides Function Clone() As CExprBase
        Dim nIndex As Integer
        Dim oExprRtnVal As CStatements
        oExprRtnVal = New CStatements
        For nIndex = 0 To maoStatements.Count - 1
            oExprRtnVal.Add(CType(maoStatements(nIndex).Clone, CStatementBase))
        Next nIndex
        InternalClone(oExprRtnVal)
        Return oExprRtnVal
    End Function

    'fix bug: turn this function into a function that accumlates the code string
    ' into a string vs generating it on the fly. This will make it possible to skip code that should not be rendered
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim nIndex As Integer
        Dim anEmpty() As Integer
        Dim sCode As String

        sCode = ""
        ' The block's own statement line number is never recorded. Only its children's numbers are
        ' gathered.
        ReDim anSourceLineNumbers(-1)

        'add comment if present
        If Me.Comment.Trim.Length > 0 Then
            ' A non-blank comment on the block becomes its own line at the block's indent, before
            ' the first child.
            sCode = GetIndentation(nIndent) & Comment & vbNewLine
        End If

        For nIndex = 0 To maoStatements.Count - 1
            ' Children render at the block's own indent. Callers that want nesting pass nIndent +
            ' 1, as the For and If nodes do.
            Dim sStatement As String = maoStatements(nIndex).GenerateCode(nIndent, anEmpty)
            ' Output of zero length is skipped together with its line numbers. This is how a
            ' comment-less CStatementEmpty disappears from both the text and the line list.
            If sStatement.Length > 0 Then
                sCode = sCode & sStatement
                anSourceLineNumbers = CombineLineNumbers(anSourceLineNumbers, anEmpty)
            End If
        Next nIndex

        Return sCode
    End Function
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get

        Set(ByVal value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase
            Dim nIndex As Integer

            ReDim aoExprs(-1)
            For nIndex = 0 To maoStatements.Count - 1
                AddExpressions(aoExprs, maoStatements(nIndex).Expressions)
            Next nIndex

            Return aoExprs
        End Get
    End Property


    ''' <summary>
    ''' Appends the given object itself. Clone is used when an independent copy is wanted.
    ''' </summary>
    Public Sub Add(ByVal oStatement As CStatementBase)
        maoStatements.Add(oStatement)
    End Sub

    Public Sub Insert(ByVal nIndex As Integer, ByVal oStatement As CStatementBase)
        maoStatements.Insert(nIndex, oStatement)
    End Sub

    ''' <summary>
    ''' Adds the other block's statement objects themselves, not copies, so after the call both
    ''' blocks hold the same nodes.
    ''' </summary>
    Public Sub Append(ByVal oStatements As CStatements)
        Dim nIndex As Integer
        Dim oStatement As CStatementBase
        Dim nCount As Integer
        nCount = oStatements.Count
        For nIndex = 0 To nCount - 1
            oStatement = oStatements(nIndex)
            Add(oStatement)
        Next nIndex
    End Sub

    Public Sub Remove(ByVal nIndex As Integer)
        ' Removes by position. Later statements shift down one index.
        maoStatements.RemoveAt(nIndex)
    End Sub

    Default Public ReadOnly Property Item(ByVal nIndex As Integer) As CStatementBase
        Get
            Return maoStatements(nIndex)
        End Get
    End Property

    Public Function Count() As Integer
        Return maoStatements.Count
    End Function


    'correction: add support for CStatements statements
    Public Function RemoveEmpty() As Boolean
        ' Deletes every CStatementEmpty at any depth of nested blocks, and also deletes blocks
        ' that become empty. It returns True if anything was removed anywhere.
        Dim bRtnVal As Boolean
        Dim nIndex As Integer

        bRtnVal = False
        nIndex = 0
        ' The index moves on only when nothing was removed, because RemoveAt shifts the next item
        ' into the current slot.
        While nIndex < maoStatements.Count
            If TypeOf maoStatements(nIndex) Is CStatementEmpty Then
                maoStatements.RemoveAt(nIndex)
                bRtnVal = True
            Else
                If TypeOf maoStatements(nIndex) Is CStatements Then
                    ' Recurses first so that a nested block is judged empty only after its own
                    ' empty statements are gone. For example, [Empty, [Empty], Call] becomes
                    ' [Call] and the call returns True.
                    bRtnVal = bRtnVal Or DirectCast(maoStatements(nIndex), CStatements).RemoveEmpty
                    'if .count() turns out to be zero, then get rid of it
                    If DirectCast(maoStatements(nIndex), CStatements).Count = 0 Then
                        ' A nested block left with zero statements is dropped too, instead of
                        ' being kept as an empty shell.
                        maoStatements.RemoveAt(nIndex)
                        bRtnVal = True
                    Else
                        nIndex = nIndex + 1
                    End If
                Else
                    nIndex = nIndex + 1
                End If
            End If
        End While

        Return bRtnVal
    End Function
    ''' <summary>
    ''' The direct children as an array, in list order.
    ''' </summary>
    Public Overrides Property TopStatements() As CStatementBase()
        Get
            Dim aoStatements() As CStatementBase
            Dim nIndex As Integer

            ReDim aoStatements(-1)
            For nIndex = 0 To maoStatements.Count - 1
                AddStatements(aoStatements, maoStatements(nIndex))
            Next nIndex

            Return aoStatements
        End Get

        Set(ByVal value As CStatementBase())
            Dim aoStatements() As CStatementBase
            Dim nIndex As Integer
            Dim nSetIndex As Integer
            Dim oStatement As CStatementBase

            ReDim aoStatements(-1)
            oStatement = Nothing
            nSetIndex = 0
            ' Each slot is overwritten in order with whatever SetStatements yields for the running
            ' nSetIndex, so value is read in the same order the getter produces.
            For nIndex = 0 To maoStatements.Count - 1
                SetStatements(value, nSetIndex, oStatement)
                maoStatements(nIndex) = oStatement
            Next nIndex
        End Set
    End Property

    ''' <summary>
    ''' Pre-order flattening: each child, then every statement nested within it, before moving to
    ''' the next child.
    ''' </summary>
    Public Overrides ReadOnly Property Statements() As CStatementBase()
        Get
            Dim nIndex As Integer
            Dim aoStatements() As CStatementBase
            Dim aoSubStatements() As CStatementBase

            ReDim aoStatements(-1)
            For nIndex = 0 To maoStatements.Count - 1
                AddStatements(aoStatements, maoStatements(nIndex))
                aoSubStatements = maoStatements(nIndex).Statements
                AddStatements(aoStatements, aoSubStatements)
            Next nIndex

            Return aoStatements
        End Get
    End Property
End Class

''' <summary>
''' Marker statements. Only the parameter kind renders as code, a typed Dim read from afParam. Every
''' other kind renders as a blank line.
''' </summary>
Friend Class CStatementPragma
    Inherits CStatementBase

    Friend Enum enuPragmaType
        enuParam
        enuDescription
        enuShortName
        enuOther
    End Enum

    Private mnPragmaType As enuPragmaType
    Private msPragma As String
    ''' <summary>
    ''' Position in afParam read by the generated Dim. It is used only by the parameter kind.
    ''' </summary>
    Private mnParamIndex As Integer
    Private masValues() As String

    ''' <summary>
    ''' A value of -1 (the default in every constructor that does not take it) means the caller's
    ''' indent is used.
    ''' </summary>
    Private mnForceIndent As Integer          'forced indent level so that pragma statements can be positioned to the left of the current code level

    Public Sub New(ByVal nPragmaType As enuPragmaType, ByVal sPragma As String)
        MyBase.New()

        mnPragmaType = nPragmaType
        msPragma = sPragma
        mnForceIndent = -1
    End Sub

    Public Sub New(ByVal sVariable As String, ByVal nParamIndex As Integer, ByVal asValues() As String)
        MyBase.New()

        mnPragmaType = enuPragmaType.enuParam
        msPragma = sVariable
        mnParamIndex = nParamIndex
        masValues = asValues
        mnForceIndent = -1
    End Sub

    'forced indent level so that pragma statements can be positioned to the left of the current code level
    Public Sub New(ByVal nPragmaType As enuPragmaType, ByVal sPragma As String, ByVal nForceIndent As Integer)
        MyBase.New()

        mnPragmaType = nPragmaType
        msPragma = sPragma
        mnForceIndent = nForceIndent
    End Sub

    'forced indent level so that pragma statements can be positioned to the left of the current code level
    Public Sub New(ByVal sVariable As String, ByVal nParamIndex As Integer, ByVal asValues() As String, ByVal nForceIndent As Integer)
        MyBase.New()

        mnPragmaType = enuPragmaType.enuParam
        msPragma = sVariable
        mnParamIndex = nParamIndex
        masValues = asValues
        mnForceIndent = nForceIndent
    End Sub

    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CExprBase

        If mnPragmaType = enuPragmaType.enuParam Then
            oExprRtnVal = New CStatementPragma(msPragma, mnParamIndex, CType(masValues.Clone, String()), mnForceIndent)
        Else
            oExprRtnVal = New CStatementPragma(mnPragmaType, msPragma, mnForceIndent)
        End If
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sRtnVal As String

        'add source line numbers
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        If mnPragmaType = enuPragmaType.enuParam Then
            'add forced indent logic to param declarations
            Dim sIndent As String
            If mnForceIndent >= 0 Then
                sIndent = GetIndentation(mnForceIndent)
            Else
                sIndent = GetIndentation(nIndent)
            End If

            Dim sPragValue As String = sIndent & "Dim " & msPragma
            ' Pads the declaration to 48 characters so that the "As Single" clauses line up in a
            ' column. Text already that long is left as it is.
            sPragValue = sPragValue.PadRight(48)
            ' For variable fGain at index 3, the line is the padded "Dim fGain" followed by " As
            ' Single = afParam(3)" and any comment.
            sRtnVal = sPragValue & " As Single = afParam(" & mnParamIndex & ")" & Comment & vbNewLine
        Else
            ' This code simply suppresses unaltered marked code
            sRtnVal = vbNewLine
        End If

        Return sRtnVal
    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return {}
        End Get

        Set(ByVal value As CExprBase())
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return {}
        End Get
    End Property

    Public Function PragmaType() As enuPragmaType
        Return mnPragmaType
    End Function

    Public Function Pragma() As String
        Return msPragma
    End Function

    'keep this pipeline capability
    Public Function ParamInfo() As String
        Dim sParam As String

        ' Joins the stored values with single spaces, so {"0", "1", "0.5"} gives "0 1 0.5". Any
        ' non-parameter kind gives an empty string.
        If mnPragmaType = enuPragmaType.enuParam Then
            sParam = String.Join(" ", masValues)
        Else
            sParam = ""
        End If

        Return sParam
    End Function

    Public Function ParamIndex() As Integer
        Return mnParamIndex
    End Function
End Class
''' <summary>
''' Keeps a line that could not be tokenized. It is emitted as a literal with a fixed prefix, and
''' the raw text is kept for cloning.
''' </summary>
Friend Class CStatementInvalidSyntax
    Inherits CStatementLiteral

    ''' <summary>
    ''' A separate copy of the raw text without the prefix. The base class's private literal is not
    ''' visible here.
    ''' </summary>
    Private msLiteral As String

    Public Sub New(ByVal sLiteral As String)
        MyBase.New("FAILED TO TOKENIZE: " & sLiteral)
        msLiteral = sLiteral
    End Sub
    Public Overrides Function Clone() As CExprBase
        Dim oExprRtnVal As CExprBase

        ' Rebuilds from the unprefixed text, so the clone's output carries the prefix only once
        ' and not twice.
        oExprRtnVal = New CStatementInvalidSyntax(msLiteral)
        InternalClone(oExprRtnVal)

        Return oExprRtnVal
    End Function

End Class
