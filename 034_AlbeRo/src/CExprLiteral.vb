' Leaf expression that holds a constant's text, emits it unchanged, and has no child expressions.
#If Evretix <> 0 Or OTLib <> 1 Or PerformanceCenter <> 0 Then

Friend Class CExprLiteral
    Inherits CExprBase
    Private msConstant As String

    Public Sub New(ByVal sConstant As String)
        msConstant = sConstant
    End Sub

    Public Overrides Function ToString() As String
        Return "CExprLiteral: " & GenerateCode()
    End Function

    ''' <summary>
    ''' Returns exactly one line number, the node's own, so a literal whose line is still unset
    ''' reports {-1}.
    ''' </summary>
    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return msConstant
    End Function

    Public Overrides Function Clone() As CExprBase
        Clone = New CExprLiteral(msConstant)
        InternalClone(Clone)
    End Function

    ''' <summary>
    ''' Always returns an empty array and ignores assignments, so tree walks such as SourceCode
    ''' propagation stop at this node.
    ''' </summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            Return New CExprBase(-1) {}
        End Get
        Set(ByVal value As CExprBase())

        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Return New CExprBase(-1) {}
        End Get
    End Property

    Public ReadOnly Property LiteralData() As String
        Get
            Return msConstant
        End Get
    End Property
End Class
#End If
