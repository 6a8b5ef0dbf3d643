' Base class for every node in an expression tree; the node's children are whatever TopExpressions
' returns. Code generation, source-text and line-number propagation, and cloning all walk that
' tree, and CStatementBase builds statements on top of this class. GenerateCode returns VB text
' and, through its ByRef array, one source line number per emitted line. CombineLineNumbers and
' AddLineNumber merge those arrays. The shared helpers grow flat arrays of expressions and
' statements with ReDim Preserve, and read them back in the same order.
#If Evretix <> 0 Or OTLib <> 1 Or PerformanceCenter <> 0 Then
Imports System.Collections.Generic
Imports Microsoft.VisualBasic

Friend MustInherit Class CExprBase
    Implements IComparable(Of CExprBase)
    Implements IComparer(Of CExprBase)

    ''' <summary>
    ''' Convenience overload: it uses indent 0 and discards the per-line numbers, so only the text
    ''' comes back.
    ''' </summary>
    Public Function GenerateCode() As String
        Dim anDummy() As Integer
        GenerateCode = GenerateCode(0, anDummy)
    End Function
    Public MustOverride Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
    Public MustOverride Overrides Function ToString() As String

    ''' <summary>
    ''' -1 means the line number has not been assigned yet, and SetUnassignedLineNumbers fills only
    ''' nodes that still hold -1.
    ''' </summary>
    Private mnSourceLineNumber As Integer = -1
    Private msSourceCode As String = ""


    Public Property SourceCode() As String
        Get
            Return msSourceCode
        End Get
        Set(ByVal sSourceCode As String)
            msSourceCode = sSourceCode
            ' The setter pushes the text down through TopExpressions recursively, so setting it on
            ' a root covers the whole tree.
            For Each oExpr As CExprBase In TopExpressions
                oExpr.SourceCode = sSourceCode
            Next
        End Set
    End Property

    Public Property SourceLineNumber() As Integer
        Get
            Return mnSourceLineNumber
        End Get
        Set(ByVal nLine As Integer)
            mnSourceLineNumber = nLine
        End Set
    End Property

    ''' <summary>
    ''' Fills line numbers top-down but never overwrites one already set. For example, called with 9
    ''' on a parent set to 4 that has an unset child, the parent stays at 4 and the child becomes 9.
    ''' </summary>
    Public Overridable Sub SetUnassignedLineNumbers(ByVal nLineNumber As Integer)
        If mnSourceLineNumber = -1 Then mnSourceLineNumber = nLineNumber
        For Each oExpr As CExprBase In TopExpressions
            oExpr.SetUnassignedLineNumbers(nLineNumber)
        Next

    End Sub

    ''' <summary>
    ''' Clone overrides call this on the new copy; the SourceCode assignment also spreads to the
    ''' copy's children through the setter.
    ''' </summary>
    Protected Sub InternalClone(ByVal oExpr As CExprBase)
        oExpr.SourceCode = SourceCode
        oExpr.SourceLineNumber = SourceLineNumber
    End Sub

    Public Shared Sub AddExpressions(ByRef aoExprFinal As CExprBase(), ByVal oExpr As CExprBase) 'Merge oExpr into aoExprFinal
        Dim nStart As Integer

        If aoExprFinal Is Nothing Then nStart = 0 Else nStart = aoExprFinal.Length
        ' Grows the array by one slot, and a Nothing array becomes length 1; for example, length 3
        ' becomes indices 0 to 3 with oExpr at 3.
        ReDim Preserve aoExprFinal(0 To nStart)
        aoExprFinal(nStart) = oExpr
    End Sub

    Public Shared Sub AddExpressions(ByRef aoExprFinal As CExprBase(), ByVal aoExpr As CExprBase()) 'Merge aExpr into aoExprFinal
        Dim nStart As Integer

        ' A Nothing source adds nothing. An empty source makes the ReDim run to nStart - 1, which
        ' leaves the length unchanged.
        If Not aoExpr Is Nothing Then
            If aoExprFinal Is Nothing Then nStart = 0 Else nStart = aoExprFinal.Length
            ReDim Preserve aoExprFinal(0 To nStart + aoExpr.Length - 1)
            Array.Copy(aoExpr, 0, aoExprFinal, nStart, aoExpr.Length)
        End If
    End Sub

    Public Shared Sub AddStatements(ByRef aoStatementsFinal As CStatementBase(), ByVal oStatement As CStatementBase) 'Merge oStatement into aStatements
        Dim nStart As Integer = aoStatementsFinal.Length

        ReDim Preserve aoStatementsFinal(0 To nStart)
        aoStatementsFinal(nStart) = oStatement
    End Sub

    Public Shared Sub AddStatements(ByRef aoStatementsFinal As CStatementBase(), ByVal aoStatements As CStatementBase()) 'Merge aStatements into aDestStatements
        Dim nStart As Integer = aoStatementsFinal.Length

        ReDim Preserve aoStatementsFinal(0 To nStart + aoStatements.Length - 1)
        System.Array.Copy(aoStatements, 0, aoStatementsFinal, nStart, aoStatements.Length)
    End Sub

    ''' <summary>
    ''' Works as a cursor: each call takes the next element or elements and advances nStart, so
    ''' consecutive calls unpack a flat array in the order it was filled.
    ''' </summary>
    Public Shared Sub SetStatements(ByVal aoStatementsFinal As CStatementBase(), ByRef nStart As Integer, ByRef oStatement As CStatementBase) 'Set oStatement to appropriate subset of aoStatements
        oStatement = aoStatementsFinal(nStart)
        nStart += 1
    End Sub

    Public Shared Sub SetStatements(ByVal aoStatementsFinal As CStatementBase(), ByRef nStart As Integer, ByRef aoStatements As CStatementBase()) 'Set aoStatements to appropriate subset of aStatementsFinal
        ' The destination must already be sized, because its length decides how many statements
        ' are copied and how far the cursor moves.
        System.Array.Copy(aoStatementsFinal, nStart, aoStatements, 0, aoStatements.Length)
        nStart += aoStatements.Length
    End Sub

    Public Shared Function CombineLineNumbers(ByVal anLineNumbers1() As Integer, ByVal anLineNumbers2() As Integer) As Integer()
        ' Concatenates the two arrays in order; for example, {3,4} and {-1,-1} give {3,4,-1,-1}.
        CombineLineNumbers = New Integer(0 To anLineNumbers1.Length + anLineNumbers2.Length - 1) {}
        Array.Copy(anLineNumbers1, 0, CombineLineNumbers, 0, anLineNumbers1.Length)
        Array.Copy(anLineNumbers2, 0, CombineLineNumbers, anLineNumbers1.Length, anLineNumbers2.Length)
    End Function

    Public Shared Sub AddLineNumber(ByRef anSourceLineNumbers() As Integer, ByVal nLineNumber As Integer)
        ' Appends one entry; for example, {5} with 7 becomes {5,7}.
        ReDim Preserve anSourceLineNumbers(UBound(anSourceLineNumbers) + 1)
        anSourceLineNumbers(UBound(anSourceLineNumbers)) = nLineNumber
    End Sub

    Public MustOverride ReadOnly Property Expressions() As CExprBase()

    Public MustOverride Function Clone() As CExprBase

    Public MustOverride Property TopExpressions() As CExprBase()

    Public Function CompareTo(oExpr As CExprBase) As Integer Implements IComparable(Of CExprBase).CompareTo
        CompareTo = Compare(Me, oExpr)
    End Function

    ''' <summary>
    ''' Nodes of different types are ordered by full type name, and same-type nodes by generated
    ''' code compared with CompareMethod.Text, so nodes that differ only in letter case compare
    ''' equal.
    ''' </summary>
    Public Function Compare(oExpr1 As CExprBase, oExpr2 As CExprBase) As Integer Implements System.Collections.Generic.IComparer(Of CExprBase).Compare
        'First make sure expressions are of same type
        If Not oExpr1.GetType.Equals(oExpr2.GetType) Then
            Return oExpr1.GetType.ToString.CompareTo(oExpr2.GetType.ToString)
        End If

        Return StrComp(oExpr1.GenerateCode, oExpr2.GenerateCode, CompareMethod.Text)
    End Function

End Class
#End If
