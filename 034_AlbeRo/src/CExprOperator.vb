
''' <summary>
''' Binary operator over a left and a right expression (Not is unary: its left side is an empty
''' literal). x[n], the bar offset, stands here until the baronizer turns it into x(Bar - n).
''' The code is emitted with the parentheses VB's operator precedence needs.
''' </summary>
Friend Class CExprOperator
    Inherits CExprBase

    ''' <summary>
    ''' Operator kinds; Precedence and OperatorText map each one to its binding level and its VB
    ''' text.
    ''' </summary>
    Friend Enum enuOperator
        enuNone
        enuAdd
        enuSubstract
        enuMultiply
        enuDivide
        enuIntDivide
        enuPowerOf
        enuModulo
        enuBitwiseShiftLeft
        enuBitwiseShiftRight
        enuConcatenate
        enuAND
        enuANDALSO
        enuOR
        enuORELSE
        enuXOR
        enuNot
        enuLarger
        enuLargerOrEqual
        enuEqual
        enuSmaller
        enuSmallerOrEqual
        enuUnEqual
        enuBarOffset
        enuSelectCaseTo
    End Enum

    ''' <summary>
    ''' For Not, GenerateCode ignores this operand and emits only the right one.
    ''' </summary>
    Private moLeft As CExprBase
    Private moRight As CExprBase
    Private menuOperand As enuOperator

    Public Sub New()
        ' Empty literals on both sides keep the operands non-Nothing, so Clone and Expressions can
        ' call into them directly.
        Me.New(New CExprLiteral(""), enuOperator.enuNone, New CExprLiteral(""))
    End Sub

    Public Sub New(ByVal oLeft As CExprBase, ByVal enuOperand As enuOperator, ByVal oRight As CExprBase)
        moLeft = oLeft
        menuOperand = enuOperand
        moRight = oRight
    End Sub

    Public Overrides Function ToString() As String
        Return "CExprOperator: " & GenerateCode()
    End Function

    Public Overrides Function GenerateCode(ByVal nIndent As Integer, ByRef anSourceLineNumbers() As Integer) As String
        Dim sLeft As String, sRight As String

        ReDim anSourceLineNumbers(0)
        anSourceLineNumbers(0) = SourceLineNumber

        ' Formatted before the Select because both the Not branch and the general case use it; the
        ' BarOffset branch formats the right side again with its own precedence.
        sRight = OperandCode(moRight, False)
        Select Case menuOperand
            Case enuOperator.enuNot
                ' Not binds at level 5, so a comparison child stays bare (Not a > b, which VB
                ' reads as Not (a > b)), while an And child at level 4 is wrapped: Not (a And b).
                Return "Not " & sRight
            Case enuOperator.enuBarOffset
                ' x[n] is the value n bars back.
                Return moLeft.GenerateCode() & "(Bar - " & OperandCode(moRight, True, Precedence(enuOperator.enuSubstract)) & ")"
        End Select
        sLeft = OperandCode(moLeft, True)
        ' The operator text is padded with a space on each side, so word operators such as Mod and
        ' And never run into their operands.
        Return sLeft & " " & OperatorText(menuOperand) & " " & sRight
    End Function

    ''' <summary>An operand's code, in parentheses where it binds less tightly than this operator.</summary>
    Private Function OperandCode(ByVal oExpr As CExprBase, ByVal bRight As Boolean, Optional ByVal nPrecedence As Integer = -1) As String
        Dim nChild As Integer
        Dim sCode As String = oExpr.GenerateCode()

        ' Without an explicit level, the operand is measured against this node's own operator.
        If nPrecedence < 0 Then nPrecedence = Precedence(menuOperand)
        ' Only operator nodes can be wrapped here; literals, references and calls are emitted as
        ' they are.
        If TypeOf oExpr Is CExprOperator Then
            nChild = Precedence(DirectCast(oExpr, CExprOperator).Operand)
            ' The left side of a left-associative operator may share its level; the right side may not.
            If nChild < nPrecedence OrElse (nChild = nPrecedence AndAlso (bRight OrElse menuOperand = enuOperator.enuPowerOf)) Then
                sCode = "(" & sCode & ")"
            End If
        End If
        Return sCode
    End Function

    ''' <summary>VB's precedence: higher binds more tightly.</summary>
    Private Shared Function Precedence(ByVal enuOperand As enuOperator) As Integer
        ' BarOffset ranks highest, so an operand such as x[1] is never wrapped inside arithmetic.
        ' Not sits between the comparisons and And, and any kind not listed, such as enuNone or
        ' enuSelectCaseTo, gets 1.
        Select Case enuOperand
            Case enuOperator.enuBarOffset : Return 14
            Case enuOperator.enuPowerOf : Return 13
            Case enuOperator.enuMultiply, enuOperator.enuDivide : Return 12
            Case enuOperator.enuIntDivide : Return 11
            Case enuOperator.enuModulo : Return 10
            Case enuOperator.enuAdd, enuOperator.enuSubstract : Return 9
            Case enuOperator.enuConcatenate : Return 8
            Case enuOperator.enuBitwiseShiftLeft, enuOperator.enuBitwiseShiftRight : Return 7
            Case enuOperator.enuLarger, enuOperator.enuLargerOrEqual, enuOperator.enuEqual,
                 enuOperator.enuSmaller, enuOperator.enuSmallerOrEqual, enuOperator.enuUnEqual : Return 6
            Case enuOperator.enuNot : Return 5
            Case enuOperator.enuAND, enuOperator.enuANDALSO : Return 4
            Case enuOperator.enuOR, enuOperator.enuORELSE : Return 3
            Case enuOperator.enuXOR : Return 2
            Case Else : Return 1
        End Select
    End Function

    Private Shared Function OperatorText(ByVal enuOperand As enuOperator) As String
        ' enuNone and enuBarOffset fall to the empty string; GenerateCode prints the bar offset by
        ' itself.
        Select Case enuOperand
            Case enuOperator.enuAdd : Return "+"
            Case enuOperator.enuSubstract : Return "-"
            Case enuOperator.enuMultiply : Return "*"
            Case enuOperator.enuDivide : Return "/"
            Case enuOperator.enuIntDivide : Return "\"
            Case enuOperator.enuPowerOf : Return "^"
            Case enuOperator.enuModulo : Return "Mod"
            Case enuOperator.enuBitwiseShiftLeft : Return "<<"
            Case enuOperator.enuBitwiseShiftRight : Return ">>"
            Case enuOperator.enuConcatenate : Return "&"
            Case enuOperator.enuAND : Return "And"
            Case enuOperator.enuANDALSO : Return "AndAlso"
            Case enuOperator.enuOR : Return "Or"
            Case enuOperator.enuORELSE : Return "OrElse"
            Case enuOperator.enuXOR : Return "Xor"
            Case enuOperator.enuNot : Return "Not"
            Case enuOperator.enuLarger : Return ">"
            Case enuOperator.enuLargerOrEqual : Return ">="
            Case enuOperator.enuEqual : Return "="
            Case enuOperator.enuSmaller : Return "<"
            Case enuOperator.enuSmallerOrEqual : Return "<="
            Case enuOperator.enuUnEqual : Return "<>"
            Case enuOperator.enuSelectCaseTo : Return "To"
            Case Else : Return ""
        End Select
    End Function

    Public Overrides Function Clone() As CExprBase
        ' Both operands are cloned, so the copy owns its whole subtree; the operator kind is
        ' copied by value.
        Clone = New CExprOperator(moLeft.Clone(), menuOperand, moRight.Clone())
        InternalClone(Clone)
    End Function

    ''' <summary>The left, then the right expression.</summary>
    Public Overrides Property TopExpressions() As CExprBase()
        Get
            ' A fresh two-element array on each call; the setter reads index 0 as left and index 1
            ' as right, and needs at least two entries.
            Return New CExprBase() {moLeft, moRight}
        End Get
        Set(ByVal value As CExprBase())
            moLeft = value(0)
            moRight = value(1)
        End Set
    End Property

    Public Overrides ReadOnly Property Expressions() As CExprBase()
        Get
            Dim aoExprs() As CExprBase = New CExprBase() {}
            ' Pre-order listing: left, its descendants, right, its descendants; for Not, the empty
            ' left literal is included too.
            AddExpressions(aoExprs, moLeft)
            AddExpressions(aoExprs, moLeft.Expressions)
            AddExpressions(aoExprs, moRight)
            AddExpressions(aoExprs, moRight.Expressions)
            Return aoExprs
        End Get
    End Property

    Public Property Operand() As enuOperator
        Get
            Return menuOperand
        End Get
        Set(ByVal value As enuOperator)
            menuOperand = value
        End Set
    End Property

    Public Property LeftExpression() As CExprBase
        Get
            Return moLeft
        End Get
        Set(ByVal value As CExprBase)
            moLeft = value
        End Set
    End Property

    Public Property RightExpression() As CExprBase
        Get
            Return moRight
        End Get
        Set(ByVal value As CExprBase)
            moRight = value
        End Set
    End Property

    ''' <summary>Operators whose result is True or False: comparisons and logic.</summary>
    Public ReadOnly Property IsBooleanMath() As Boolean
        Get
            ' Concatenate, BarOffset, SelectCaseTo and None belong neither to this set nor to
            ' IsNumericMath.
            Select Case menuOperand
                Case enuOperator.enuAND, enuOperator.enuANDALSO, enuOperator.enuOR, enuOperator.enuORELSE, enuOperator.enuXOR, enuOperator.enuNot,
                     enuOperator.enuLarger, enuOperator.enuLargerOrEqual, enuOperator.enuEqual,
                     enuOperator.enuSmaller, enuOperator.enuSmallerOrEqual, enuOperator.enuUnEqual
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>Arithmetic operators, whose result is a number.</summary>
    Public ReadOnly Property IsNumericMath() As Boolean
        Get
            Select Case menuOperand
                ' The shifts count as numeric; Concatenate does not, since & yields a String.
                Case enuOperator.enuAdd, enuOperator.enuSubstract, enuOperator.enuMultiply, enuOperator.enuDivide, enuOperator.enuIntDivide,
                     enuOperator.enuPowerOf, enuOperator.enuModulo, enuOperator.enuBitwiseShiftLeft, enuOperator.enuBitwiseShiftRight
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
End Class
