Public Class CLeastSquares
    ''' <summary>
    ''' Fits y = A + B*x. Each x is an index into afData, taken from anPoints(0) through
    ''' anPoints(nNdxLastPoint) inclusive. fCorrelationCoef is r squared, S12^2 / (S11*S22).
    ''' </summary>
    Public Shared Sub LinearFit(ByVal afData() As Single, ByVal anPoints As List(Of Integer), ByVal nNdxLastPoint As Integer, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelationCoef As Single)
        Dim fSumX As Double
        Dim fSumXSqr As Double
        Dim fSumY As Double
        Dim fSumYSqr As Double
        Dim fSumXY As Double
        Dim fAvgX As Double
        Dim fAvgY As Double
        Dim fS11 As Double
        Dim fS22 As Double
        Dim fS12 As Double
        Dim nNumPnts As Integer
        Dim nIndex As Integer
        Dim nLabel As Integer
        Dim fY As Single

        Debug.Assert(nNdxLastPoint < anPoints.Count)
        ' Fewer than two points, or no data, gives all zeros.
        If (nNdxLastPoint < 1) OrElse (anPoints.Count < 2) OrElse (afData Is Nothing) OrElse (UBound(afData) < anPoints(0)) OrElse (UBound(afData) < anPoints(1)) Then
            fCoefA = 0
            fCoefB = 0
            fCorrelationCoef = 0
        ElseIf nNdxLastPoint = 1 Then
            ' Two points give an exact line with r squared of 1.
            PointSlope(anPoints(0), afData(anPoints(0)), anPoints(1), afData(anPoints(1)), fCoefA, fCoefB, fCorrelationCoef)
        Else
            'http://www.psu.edu/dept/medc/ompc/KSEFIT.HTM#LEASTSQ
            nNumPnts = 0
            fSumYSqr = 0
            fSumXSqr = 0
            fSumY = 0
            fSumX = 0
            fSumXY = 0
            For nIndex = 0 To nNdxLastPoint
                nLabel = anPoints(nIndex)
                fY = afData(nLabel)
                nNumPnts += 1
                fSumX += nLabel
                fSumXSqr += nLabel ^ 2
                fSumY += fY
                fSumYSqr += fY * fY
                fSumXY += nLabel * fY
            Next
            Debug.Assert(nNumPnts > 0, "Divide by zero")
            fAvgX = fSumX / nNumPnts
            fAvgY = fSumY / nNumPnts
            ' Example: x of 0,1,2 and y of 1,3,5 give S11 = 2, S12 = 4 and S22 = 8. That makes B =
            ' 2, A = 1 and r squared = 16 / 16 = 1.
            fS11 = fSumXSqr - nNumPnts * fAvgX * fAvgX
            fS22 = fSumYSqr - nNumPnts * fAvgY * fAvgY
            fS12 = fSumXY - nNumPnts * fAvgX * fAvgY
            ' S11 is zero when every x is the same.
            Debug.Assert(fS11 <> 0, "Divide by zero")
            ' CSng rounds the results to Single precision even though they are returned as Double.
            fCoefB = CSng(fS12 / fS11)
            fCoefA = CSng(fAvgY - fCoefB * fAvgX)
            ' Flat data counts as a perfect fit.
            If fS22 = 0 Then
                'All the points in Y were the same value, so they were all on one line. It is a bit redundant to check this.
                fCorrelationCoef = 1
            Else
                fCorrelationCoef = CSng((fS12 * fS12) / (fS11 * fS22))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fits consecutive indices from nStartRec through nEndRec inclusive. nNumPnts first holds the
    ''' span, one less than the point count. For example, 10 to 12 is a span of 2 and 3 points.
    ''' </summary>
    Public Shared Sub LinearFit(ByVal afData() As Single, ByVal nStartRec As Integer, ByVal nEndRec As Integer, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelationCoef As Single)
        Dim fSumX As Double
        Dim fSumXSqr As Double
        Dim fSumY As Double
        Dim fSumYSqr As Double
        Dim fSumXY As Double
        Dim fAvgX As Double
        Dim fAvgY As Double
        Dim fS11 As Double
        Dim fS22 As Double
        Dim fS12 As Double
        Dim nNumPnts As Integer
        Dim nLabel As Integer
        Dim nIndex As Integer
        Dim fY As Single

        nNumPnts = nEndRec - nStartRec
        Debug.Assert(nEndRec <= UBound(afData))
        ' An end at or before the start gives all zeros.
        If nNumPnts < 1 Then
            fCoefA = 0
            fCoefB = 0
            fCorrelationCoef = 0
        ElseIf nNumPnts = 1 Then
            PointSlope(nStartRec, afData(nStartRec), nEndRec, afData(nEndRec), fCoefA, fCoefB, fCorrelationCoef)
        Else
            'http://www.psu.edu/dept/medc/ompc/KSEFIT.HTM#LEASTSQ
            nNumPnts = 0
            fSumYSqr = 0
            fSumXSqr = 0
            fSumY = 0
            fSumX = 0
            fSumXY = 0
            For nIndex = nStartRec To nEndRec
                nLabel = nIndex
                fY = afData(nIndex)
                nNumPnts += 1
                fSumX += nLabel
                fSumXSqr += CDbl(nLabel) * nLabel
                fSumY += fY
                fSumYSqr += fY * fY
                fSumXY += nLabel * fY
            Next
            Debug.Assert(nNumPnts > 0, "Divide by zero")
            fAvgX = fSumX / nNumPnts
            fAvgY = fSumY / nNumPnts
            fS11 = fSumXSqr - nNumPnts * fAvgX * fAvgX
            fS22 = fSumYSqr - nNumPnts * fAvgY * fAvgY
            fS12 = fSumXY - nNumPnts * fAvgX * fAvgY
            Debug.Assert(fS11 <> 0, "Divide by zero")
            fCoefB = CSng(fS12 / fS11)
            fCoefA = CSng(fAvgY - fCoefB * fAvgX)
            If fS22 = 0 Then
                'All the points in Y were the same value, so they were all on one line. It is a bit redundant to check this.
                fCorrelationCoef = 1
            Else
                fCorrelationCoef = CSng((fS12 * fS12) / (fS11 * fS22))
            End If
        End If


    End Sub
    Public Shared Sub PointSlope(ByVal nX1 As Integer, ByVal fY1 As Single, ByVal nX2 As Integer, ByVal fY2 As Single, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelationCoef As Single)
        'This assumes that the points are on the same line (i.e., pick the max of something)
        'y = mx + b (coef b = slope and coef a = intercept If you are using y=a+bx) b is the intercept
        fCoefB = (fY1 - fY2) / (nX1 - nX2)
        ' Equal x values give an infinite or NaN slope rather than an exception.
        fCoefA = fY1 - fCoefB * nX1
        fCorrelationCoef = 1
    End Sub
    ''' <summary>
    ''' Line through one point with a given slope. Returns the intercept.
    ''' </summary>
    Public Shared Function PointSlope(ByVal nX1 As Single, ByVal fY1 As Single, ByVal fSlope As Double, ByRef fCoefA As Double, ByRef fCoefB As Double, ByRef fCorrelationCoef As Single) As Double
        'This assumes that the points are on the same line (i.e., pick the max of something)
        'y = mx + b (coef b = slope and coef a = intercept If you are using y=a+bx) b is the intercept
        fCoefB = fSlope
        fCoefA = fY1 - fCoefB * nX1
        fCorrelationCoef = 1
        Return (fCoefA)
    End Function
    Public Shared Function Value(ByVal fCoefA As Double, ByVal fCoefB As Double, ByVal fX As Single) As Double
        ' Evaluates the line A + B*x.
        Return (fCoefA + fCoefB * fX)
    End Function
    Public Shared Function Value(ByVal fCoefA As Single, ByVal fCoefB As Single, ByVal fCoefC As Single, ByVal nX As Integer) As Single
        ' Evaluates the quadratic A + B*x + C*x^2. For example, A = 1, B = 2, C = 3 at x = 2 gives
        ' 17.
        Return (fCoefA + fCoefB * nX + fCoefC * nX * nX)
    End Function
End Class
