
''' <summary>
''' One element of an array expression, emitted as "array(index)"; x(Bar) reads x at the current bar.
''' </summary>
Friend Class CExprArrayIndexer
    Inherits CExprBase
    ''' <summary>
    ''' Expression yielding the array; it is emitted first, without parentheses around it.
    ''' </summary>
    Private moArray As CExprBase
    ''' <summary>
    ''' Expression yielding the position; it is emitted inside the parentheses.
    ''' </summary>
    Private moIndex As CExprBase

    Public Sub New(ByVal oArray As CExprBase, ByVal oIndex As CExprBase)
        moArray = oArray
        moIndex = oIndex
    End Sub

    Public Overrides Function ToString() As String
        Return "CExprArrayIndexer: " & GenerateCode()
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' Only this node's own SourceLineNumber is reported, as a single entry; the children's
        ' numbers are not collected.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return moArray.GenerateCode() & "(" & moIndex.GenerateCode() & ")"
    End Function

    Public Overrides Function Clone() As CExprBase
        ' Both children are cloned as well, so the copy shares no subtree with the original.
        Clone = New CExprArrayIndexer(moArray.Clone(), moIndex.Clone())
        InternalClone(Clone)
    End Function

    ''' <summary>The array, then the index.</summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' A new array on each call, so writing into it does not replace the children; the
            ' setter expects at least two entries.
            Return New CExprBase() {moArray, moIndex}
        End Get
        Set(ByVal value As CExprBase())
            moArray = value(0)
            moIndex = value(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase = New CExprBase() {}
            ' Pre-order: the array, its descendants, then the index and its descendants.
            AddExpressions(aoExprs, moArray)
            AddExpressions(aoExprs, moArray.Expressions)
            AddExpressions(aoExprs, moIndex)
            AddExpressions(aoExprs, moIndex.Expressions)
            Return aoExprs
        End Get
    End Property

    ''' <summary>
    ''' True when the index reads the Bar variable (x(Bar), x(Bar - 1)): the element is the one of a bar.
    ''' </summary>
    Public ReadOnly Property IsBarExpression() As Boolean
        Get
            If TypeOf moIndex Is CExprVariableReference Then
                ' CompareMethod.Text makes the match case-insensitive, so x(bar) counts; a direct
                ' reference to any other variable returns False at once.
                Return StrComp(DirectCast(moIndex, CExprVariableReference).VariableName, "Bar", CompareMethod.Text) = 0
            End If
            ' Otherwise a Bar reference anywhere under the index counts. In x(Bar - 1), Bar is the
            ' left side of the subtraction, and x(y(Bar)) also gives True, while x(5) gives False.
            For Each oExpr As CExprBase In moIndex.Expressions
                If TypeOf oExpr Is CExprVariableReference AndAlso StrComp(DirectCast(oExpr, CExprVariableReference).VariableName, "Bar", CompareMethod.Text) = 0 Then Return True
            Next
            Return False
        End Get
    End Property
End Class
