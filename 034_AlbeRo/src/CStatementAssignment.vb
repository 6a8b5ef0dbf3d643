' Statement node for "left = right", with both sides as expression trees emitted on one line
' together with any trailing comment.
#If Evretix <> 0 Or OTLib <> 1 Or PerformanceCenter <> 0 Then

Friend Class CStatementAssignment
    Inherits CStatementBase
    Private moExprLeft As CExprBase
    Private moExprRight As CExprBase

    Public Sub New(ByVal oExprLeft As CExprBase, ByVal oExprRight As CExprBase)
        moExprLeft = oExprLeft
        moExprRight = oExprRight
    End Sub

    Public Overrides Function Clone() As CExprBase
        ' Makes a deep copy: both sides are cloned, and then the source text and line number are
        ' copied.
        Clone = New CStatementAssignment(moExprLeft.Clone, moExprRight.Clone)
        InternalClone(Clone)
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' The whole statement reports one line number, its own. The sides are generated through
        ' the single-argument overload, so their own line numbers are dropped.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return GetIndentation(nIndent) _
           & moExprLeft.GenerateCode _
           & " = " _
           & moExprRight.GenerateCode _
           & Comment _
           & vbCrLf
    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' The order is left then right; the setter reads value(0) and value(1), so the array
            ' needs at least two elements.
            Return New CExprBase() {moExprLeft, moExprRight}
        End Get
        Set(ByVal value As CExprBase())
            moExprLeft = value(0)
            moExprRight = value(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            ' Flattens the tree in pre-order: left, the left side's descendants, right, then the
            ' right side's descendants.
            Dim aoExprFinal() As CExprBase = New CExprBase() {}
            AddExpressions(aoExprFinal, moExprLeft)
            AddExpressions(aoExprFinal, moExprLeft.Expressions)
            AddExpressions(aoExprFinal, moExprRight)
            AddExpressions(aoExprFinal, moExprRight.Expressions)
            Return aoExprFinal
        End Get
    End Property

    Public Property LeftExpression() As CExprBase
        Get
            LeftExpression = moExprLeft
        End Get
        Set(ByVal value As CExprBase)
            moExprLeft = value
        End Set
    End Property

    Public Property RightExpression() As CExprBase
        Get
            RightExpression = moExprRight
        End Get
        Set(ByVal value As CExprBase)
            moExprRight = value
        End Set
    End Property


End Class
#End If
