
''' <summary>
''' Leaf expression naming a variable; emitted as the name.
''' </summary>
Friend Class CExprVariableReference
    Inherits CExprBase
    ''' <summary>
    ''' Returned verbatim by GenerateCode as the whole emitted text for this node.
    ''' </summary>
    Private msVariableName As String

    Public Sub New(ByVal sVariableName As String)
        msVariableName = sVariableName
    End Sub

    Public Overrides Function ToString() As String
        Return "CExprVariableReference: " & GenerateCode()
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' A name emits as a single piece of text, so one source line number, this node's
        ' SourceLineNumber, is reported in a fresh one-element array.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return msVariableName
    End Function

    Public Overrides Function Clone() As CExprBase
        Clone = New CExprVariableReference(msVariableName)
        ' The copy is built with the same name, then passed to InternalClone.
        InternalClone(Clone)
    End Function

    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' A leaf has no sub-expressions, so both properties give an empty array (upper bound
            ' -1), not Nothing, and the setter ignores whatever it is given.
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

    Public Property VariableName() As String
        Get
            Return msVariableName
        End Get
        Set(ByVal value As String)
            msVariableName = value
        End Set
    End Property
End Class
