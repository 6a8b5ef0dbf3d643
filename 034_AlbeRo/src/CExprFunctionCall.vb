
''' <summary>
''' Call of a function with its arguments, emitted as "Name(arg1, arg2)".
''' </summary>
Friend Class CExprFunctionCall
    Inherits CExprBase
    Private msFunctionName As String
    ''' <summary>
    ''' Never Nothing, because the constructor and the TopExpressions setter replace Nothing with an
    ''' empty array, so Length and the loops below need no null check.
    ''' </summary>
    Private maoArguments As CExprBase()

    Public Sub New(ByVal sFunctionName As String, ByVal aoArguments As CExprBase())
        msFunctionName = sFunctionName
        If aoArguments Is Nothing Then aoArguments = New CExprBase(-1) {}
        maoArguments = aoArguments
    End Sub

    Public Overrides Function ToString() As String
        Return "CExprFunctionCall: " & GenerateCode()
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        ' With no arguments the upper bound is -1, which gives an empty array and the code Name().
        Dim asArgs(maoArguments.Length - 1) As String
        For nIndex As Integer = 0 To maoArguments.Length - 1
            asArgs(nIndex) = maoArguments(nIndex).GenerateCode()
        Next
        ' Only this call's own line number is reported; the arguments' numbers are not added.
        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber
        Return msFunctionName & "(" & String.Join(", ", asArgs) & ")"
    End Function

    Public Overrides Function Clone() As CExprBase
        ' Each argument is cloned, so the copy's argument tree is separate from this one.
        Dim aoArgs(maoArguments.Length - 1) As CExprBase
        For nIndex As Integer = 0 To maoArguments.Length - 1
            aoArgs(nIndex) = maoArguments(nIndex).Clone()
        Next
        Clone = New CExprFunctionCall(msFunctionName, aoArgs)
        InternalClone(Clone)
    End Function

    ''' <summary>The arguments, in order.</summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' A shallow copy of the array: replacing an entry in it leaves this call unchanged,
            ' but the argument objects themselves are shared.
            Return CType(maoArguments.Clone(), CExprBase())
        End Get
        Set(ByVal value As CExprBase())
            If value Is Nothing Then value = New CExprBase(-1) {}
            ' The given array is stored as it is, not copied, so later changes the caller makes to
            ' it show up in this call.
            maoArguments = value
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            ' Each argument followed by its descendants.
            Dim aoExprs() As CExprBase = New CExprBase() {}
            For Each oArg As CExprBase In maoArguments
                AddExpressions(aoExprs, oArg)
                AddExpressions(aoExprs, oArg.Expressions)
            Next
            Return aoExprs
        End Get
    End Property

    Public Property FunctionName() As String
        Get
            Return msFunctionName
        End Get
        Set(ByVal value As String)
            msFunctionName = value
        End Set
    End Property

    ''' <summary>
    ''' Counts only the top-level arguments; arguments of nested calls are not included.
    ''' </summary>
    Public ReadOnly Property NumParameters() As Integer
        Get
            Return maoArguments.Length
        End Get
    End Property
End Class
