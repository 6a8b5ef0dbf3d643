' Base for statements: it adds optional nested statements, a trailing comment and four-space
' indentation to the expression base.
#If Evretix <> 0 Or OTLib <> 1 Or PerformanceCenter <> 0 Then

Friend MustInherit Class CStatementBase
    Inherits CExprBase

    ''' <summary>
    ''' Defaults to empty for statements that have no nested statements, and the setter ignores
    ''' assignments.
    ''' </summary>
    Public Overridable Property TopStatements() As CStatementBase()
        Get
            Return New CStatementBase(-1) {}
        End Get
        Set(ByVal value As CStatementBase())

        End Set
    End Property

    Public Overridable ReadOnly Property Statements() As CStatementBase()
        Get
            Return New CStatementBase(-1) {}
        End Get
    End Property

    Public Overrides Function ToString() As String
        Dim anDummy() As Integer
        Return Me.GetType().ToString() & ": " & GenerateCode(1, anDummy)
    End Function

    ''' <summary>
    ''' Unlike the expression version, this also walks TopStatements, so nested statement bodies
    ''' receive the line number too.
    ''' </summary>
    Public Overrides Sub SetUnassignedLineNumbers(ByVal nLineNumber As Integer)
        If SourceLineNumber = -1 Then SourceLineNumber = nLineNumber
        For Each oStatement As CExprBase In TopExpressions
            oStatement.SetUnassignedLineNumbers(nLineNumber)
        Next

        For Each oStatement As CStatementBase In TopStatements
            oStatement.SetUnassignedLineNumbers(nLineNumber)
        Next
    End Sub

    Private msComment As String

    Public Property Comment() As String
        Get
            Dim sComment As String = ""

            ' Returns "" or the comment with one leading space, so GenerateCode can append it
            ' directly after the code.
            If Not msComment Is Nothing AndAlso msComment.Length > 0 Then sComment = " " & msComment
            Return sComment
        End Get
        Set(ByVal value As String)
            msComment = value
        End Set
    End Property

    ''' <summary>
    ''' Four spaces per level; for example, 3 gives 12 spaces.
    ''' </summary>
    Public Shared Function GetIndentation(ByVal nIndent As Integer) As String
        GetIndentation = New String(" "c, nIndent * 4)
    End Function
End Class
#End If
