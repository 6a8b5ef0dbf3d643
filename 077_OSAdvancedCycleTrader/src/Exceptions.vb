''' <summary>
''' Application exceptions with fixed messages and only parameterless constructors; Matrix throws
''' the null, dimension and not-square kinds when an input array is missing, inner sizes differ or a
''' determinant input is not square.
''' </summary>
Friend Class MatrixNullException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("To do this operation, matrix can not be null")
    End Sub
End Class

Friend Class MatrixDimensionException
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("Dimension of the two matrices not suitable for this operation !")
    End Sub
End Class

Friend Class MatrixNotSquare
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("To do this operation, matrix must be a square matrix !")
    End Sub
End Class

Friend Class MatrixDeterminentZero
    Inherits ApplicationException

    Public Sub New()
        MyBase.New("Determinent of matrix equals zero, inverse can't be found !")
    End Sub
End Class
