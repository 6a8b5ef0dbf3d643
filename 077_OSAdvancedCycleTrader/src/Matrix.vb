''' <summary>
''' Shared numeric routines on zero-based Double arrays, where every size is handled as an upper
''' bound rather than a length. Each routine returns a new array, and Det eliminates on a clone.
''' CholeskyDecomp returns a lower factor L. Solving L·y = b with LowerSolve and then Lᵀ·x = y with
''' UpperSolve on Transpose(L) therefore solves the original system.
''' </summary>
Public Class Matrix

    ''' <summary>
    ''' Reports upper bounds, so a 3-by-4 matrix gives Row 2 and Col 3; any exception here, such as
    ''' from a Nothing array, is turned into MatrixNullException by the callers.
    ''' </summary>
    Private Shared Sub Find_R_C(ByVal Mat() As Double, ByRef Row As Integer)
        Row = Mat.GetUpperBound(0)
    End Sub

    Private Shared Sub Find_R_C(ByVal Mat(,) As Double, ByRef Row As Integer, ByRef Col As Integer)
        Row = Mat.GetUpperBound(0)
        Col = Mat.GetUpperBound(1)
    End Sub

    Public Shared Function Multiply(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)

        Dim col1, col2 As Integer
        Dim row1, row2 As Integer
        Dim row, col As Integer
        Dim i As Integer
        Dim tot As Double = 0

        Try
            Find_R_C(Mat1, row1, col1)
            Find_R_C(Mat2, row2, col2)
        Catch
            Throw New MatrixNullException
        End Try

        ' Inner bounds must match: 2-by-3 times 3-by-2 gives bounds (1,2) and (2,1), so col1 =
        ' row2 = 2 and the result is 2-by-2.
        If col1 <> row2 Then
            Throw New MatrixDimensionException
        End If

        Dim productMat(row1, col2) As Double

        For row = 0 To row1
            For col = 0 To col2
                For i = 0 To col1
                    tot = tot + Mat1(row, i) * Mat2(i, col)
                Next
                productMat(row, col) = tot
                tot = 0
            Next
        Next

        Return productMat

    End Function

    Public Shared Function Multiply(ByVal Mat1(,) As Double, ByVal Mat2() As Double) As Double()

        Dim col1, row1, row2 As Integer
        Dim row, i As Integer
        Dim tot As Double = 0


        Try
            Find_R_C(Mat1, row1, col1)
            row2 = Mat2.GetUpperBound(0)
        Catch
            Throw New MatrixNullException
        End Try

        ' The vector is treated as a column whose upper bound must equal the matrix column bound;
        ' the result has one entry per matrix row.
        If col1 <> row2 Then
            Throw New MatrixDimensionException()
        End If

        Dim productMat(row1) As Double

        For row = 0 To row1
            For i = 0 To col1
                tot = tot + Mat1(row, i) * Mat2(i)
            Next
            productMat(row) = tot
            tot = 0
        Next

        Return productMat

    End Function

    Public Shared Function Det(ByVal Mat(,) As Double) As Double

        Dim Mat1(,) As Double
        Dim row, col As Integer
        Dim temp, pivot As Double
        Dim i, j, k, m, n, tot As Integer
        Dim diagprod As Double

        Try
            Mat1 = DirectCast(Mat.Clone(), Double(,))
            Find_R_C(Mat, row, col)
        Catch
            Throw New MatrixNullException
        End Try

        If row <> col Then
            Throw New MatrixNotSquare
        End If

        tot = row
        diagprod = 1
        For k = 0 To tot
            ' A zero pivot is replaced by swapping in the first later nonzero column of row k, for
            ' rows k onward, and the sign is flipped; if row k is all zero from k on, the
            ' determinant is 0. For example, [[0,1],[2,3]] swaps its columns, then pivots 1 and 2
            ' give -1·2 = -2.
            If Mat1(k, k) = 0 Then
                n = k
                Do While n < tot AndAlso Mat1(k, n) = 0
                    n = n + 1
                Loop
                If Mat1(k, n) = 0 Then
                    Return 0
                End If
                For m = k To tot
                    temp = Mat1(m, n)
                    Mat1(m, n) = Mat1(m, k)
                    Mat1(m, k) = temp
                Next m
                diagprod = -diagprod
            End If

            ' Only the lower-right block is updated, because column k below the pivot is never
            ' read again.
            pivot = Mat1(k, k)
            diagprod = diagprod * pivot
            If k < tot Then
                For i = k + 1 To tot
                    For j = k + 1 To tot
                        Mat1(i, j) = Mat1(i, j) - Mat1(i, k) * (Mat1(k, j) / pivot)
                    Next
                Next
            End If
        Next

        Return diagprod

    End Function

    Public Shared Function Transpose(ByVal Mat(,) As Double) As Double(,)

        Dim row, col As Integer
        Dim i, j As Integer

        Try
            ' The bounds are read into swapped variables, so row and col already describe the
            ' result: an m-by-n input yields an n-by-m output.
            Find_R_C(Mat, col, row)
        Catch
            Throw New MatrixNullException
        End Try


        Dim transMat(row, col) As Double

        For j = 0 To col
            For i = 0 To row
                transMat(i, j) = Mat(j, i)
            Next
        Next

        Return transMat

    End Function

    Public Shared Function CholeskyDecomp(ByVal MatIn(,) As Double) As Double(,)

        Dim sum As Double
        Dim i, j, k As Integer
        Dim Mat As Double(,)

        Mat = DirectCast(MatIn.Clone, Double(,))
        Dim decompMat(Mat.GetUpperBound(0), Mat.GetUpperBound(1)) As Double


        ' Builds lower-triangular L column by column from the input's diagonal and below; e.g.
        ' [[4,2],[2,3]] gives L00 = 2, L10 = 1, L11 = √2. A negative remainder on the diagonal
        ' zeroes that whole column.
        For i = 0 To Mat.GetUpperBound(1)
            sum = 0
            For k = 0 To i - 1
                sum = sum + decompMat(i, k) * decompMat(i, k)
            Next k
            If Mat(i, i) >= sum Then
                decompMat(i, i) = Math.Sqrt(Mat(i, i) - sum)
                For j = i + 1 To Mat.GetUpperBound(0)
                    sum = 0
                    For k = 0 To i - 1
                        sum = sum + decompMat(i, k) * decompMat(j, k)
                    Next k
                    decompMat(j, i) = (Mat(j, i) - sum) / decompMat(i, i)
                Next j
            Else
                decompMat(i, i) = 0
                For j = i + 1 To Mat.GetUpperBound(0)
                    decompMat(j, i) = 0
                Next j
            End If
        Next i

        Return decompMat

    End Function

    Public Shared Function SpecialMultiply(ByVal Mat1(,) As Double, ByVal Mat2(,) As Double) As Double(,)

        Dim col1, col2 As Integer
        Dim row1, row2 As Integer
        Dim row, col As Integer
        Dim i As Integer
        Dim tot As Double = 0

        Try
            Find_R_C(Mat1, row1, col1)
            Find_R_C(Mat2, row2, col2)
        Catch
            Throw New MatrixNullException
        End Try

        If col1 <> row2 Then
            Throw New MatrixDimensionException
        End If

        Dim productMat(row1, col2) As Double

        For row = 0 To row1
            ' Only entries with col ≥ row are computed, and each is mirrored. This gives the full
            ' product only when it is symmetric, such as A times its transpose, and the mirrored
            ' write needs a square result.
            For col = row To col2
                For i = 0 To col1
                    tot = tot + Mat1(row, i) * Mat2(i, col)
                Next
                productMat(row, col) = tot
                productMat(col, row) = tot
                tot = 0
            Next
        Next

        Return productMat

    End Function


    Public Shared Function UpperSolve(ByVal Mat(,) As Double, ByVal Vec() As Double) As Double()

        Dim ans(Vec.GetUpperBound(0)), sum As Double
        Dim i, j As Integer

        ' Back substitution from the last row up, reading the diagonal and above; e.g.
        ' [[2,1],[0,4]] with [5,8] gives x1 = 2, then x0 = 1.5. A zero diagonal gives Infinity or
        ' NaN rather than an exception.
        For i = Vec.GetUpperBound(0) To 0 Step -1
            sum = 0
            For j = i + 1 To Vec.GetUpperBound(0)
                sum = sum + Mat(i, j) * ans(j)
            Next
            ans(i) = (Vec(i) - sum) / Mat(i, i)
        Next
        Return ans

    End Function

    Public Shared Function LowerSolve(ByVal Mat(,) As Double, ByVal Vec() As Double) As Double()

        Dim ans(Vec.GetUpperBound(0)), sum As Double
        Dim i, j As Integer

        ' Forward substitution from the first row down, reading the diagonal and below; the size
        ' comes from Vec.
        For i = 0 To Vec.GetUpperBound(0)
            sum = 0
            For j = 0 To i - 1
                sum = sum + Mat(i, j) * ans(j)
            Next
            ans(i) = (Vec(i) - sum) / Mat(i, i)
        Next
        Return ans

    End Function

End Class
