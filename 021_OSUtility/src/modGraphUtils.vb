' Geometry tests and helpers that work on points given either as separate Single coordinates or as
' TypePoint values read through dX and dY: nearness to a line, segment or ellipse, point in
' triangle or rectangle, distance, and line and ray intersections, plus a colour highlighter and
' byte/string copying. IntersectLineRect is built on PointInRect, IntersectRayLine and
' DisTypePoints, and IntersectRayLine in turn calls PointOnSegmentEx with a fixed 0.005 tolerance.
' No state is kept between calls. Each routine wraps its body in the same Try block, whose filter
' collects native exception details for modOTError before the error is logged.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

Public Module modGraphUtils
    ''' <summary>
    ''' Largest finite Single value. IntersectLineRect starts its nearest-distance search from it,
    ''' so any real distance is smaller. FLT_FLOOR is its negation.
    ''' </summary>
    Public Const FLT_CEIL As Single = 3.4028235E+38
    Public Const FLT_FLOOR As Single = -3.4028235E+38
    Public Const GWL_HWNDPARENT As Short = -8
    Public Const BOX_DIM As Short = 3
    Public Const SELECTEDCOLOR As Integer = &HFFFFFF40

    ''' <summary>
    ''' Tests whether (x, y) lies within fTolerance of the infinite line through (x0, y0) and (x1,
    ''' y1), using |a*x + b*y + c| / sqrt(a^2 + b^2). Example: line (0,0)-(10,0) and point (5, 0.3)
    ''' give 3 / 10 = 0.3, which is True for tolerance 0.5. The point (50, 0.3) is also True,
    ''' because the line is not cut off at its ends.
    ''' </summary>
    Public Function PointOnLine(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' When both endpoints are the same, only an exact coordinate match counts and
            ' fTolerance is ignored.
            If x1 = x0 And y1 = y0 Then
                PointOnLine = x = x0 And y = y0
            Else
                PointOnLine = Math.Abs((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / _
                              System.Math.Sqrt(CDbl((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))) <= fTolerance
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Treats the box from (xLeft, yTOp) to (xRight, yBottom) as an ellipse. It draws a line from
    ''' the centre through the point, finds the two places where that line crosses the ellipse, and
    ''' passes if the point is within fTolerance of either crossing. Example: box (0,0)-(10,10) has
    ''' centre (5,5) and radii 5 and 5. For the point (0,5) the first crossing is (10,5), which
    ''' fails at distance 10. The opposite crossing (0,5) matches, so the result is True.
    ''' </summary>
    Public Function PointOnArc(ByVal x As Single, ByVal y As Single, ByVal xLeft As Single, ByVal yTOp As Single, ByVal xRight As Single, ByVal yBottom As Single, ByVal fTolerance As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim xCenter As Single
            Dim yCenter As Single
            Dim xRad As Single
            Dim yRad As Single
            Dim fSlope As Single
            Dim x1 As Single
            Dim y1 As Single
            Dim fTemp As Single

            ' Only a box with zero width and zero height is rejected. A box with just one zero
            ' side still goes on to the ellipse maths.
            If xLeft = xRight And yTOp = yBottom Then
                PointOnArc = False
                Exit Function
            End If

            xCenter = (xLeft + xRight) / 2
            yCenter = (yTOp + yBottom) / 2
            xRad = Math.Abs(xCenter - xLeft)
            yRad = Math.Abs(yCenter - yTOp)
            ' Directly above or below the centre the slope is undefined, so the two vertical
            ' extremes of the ellipse are tested instead.
            If x = xCenter Then
                PointOnArc = Math.Abs(Math.Abs(y - yCenter) - yRad) <= fTolerance
                Exit Function
            End If
            ' The divisor cannot be zero here, because x = xCenter has already returned.
            fSlope = (yCenter - y) / (xCenter - x)

            ' Horizontal offset from the centre where the line y = slope*x meets x^2/xRad^2 +
            ' y^2/yRad^2 = 1, that is xRad*yRad / sqrt(yRad^2 + xRad^2*slope^2).
            fTemp = CSng(Math.Sqrt((xRad * yRad) ^ 2 / (yRad ^ 2 + (xRad * fSlope) ^ 2)))
            y1 = fSlope * fTemp + yCenter
            x1 = xCenter + fTemp

            PointOnArc = Math.Sqrt((x - x1) ^ 2 + (y - y1) ^ 2) <= fTolerance

            If Not PointOnArc Then
                ' The second candidate is the crossing on the opposite side of the centre, tried
                ' only when the first one misses.
                y1 = yCenter - fSlope * fTemp
                x1 = xCenter - fTemp
                PointOnArc = Math.Sqrt((x - x1) ^ 2 + (y - y1) ^ 2) <= fTolerance
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same distance test as PointOnLine, but first rejects points outside the segment's bounding
    ''' box grown by fTolerance on every side. Example: segment (0,0)-(10,0) and point (50, 0.3)
    ''' with tolerance 0.5 fail because 50 &gt; 10.5, although PointOnLine accepts that point.
    ''' </summary>
    Public Function PointOnSegment(ByVal x As Single, ByVal y As Single, ByVal x0 As Single, ByVal y0 As Single, ByVal x1 As Single, ByVal y1 As Single, ByVal fTolerance As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If x0 = x1 And y0 = y1 Then
                PointOnSegment = x = x0 And y = y0
                Exit Function
            End If

            If Not (x >= Math.Min(x0, x1) - fTolerance And x <= Math.Max(x0, x1) + fTolerance And _
                    (y >= Math.Min(y0, y1) - fTolerance And y <= Math.Max(y0, y1) + fTolerance)) Then
                ' Leaving here returns the default, False.
                Exit Function
            End If

            ' The Double distance is narrowed to Single before it is compared with the tolerance.
            PointOnSegment = CSng(Math.Abs(((y0 - y1) * x + (x1 - x0) * y + (x0 * y1 - x1 * y0)) / _
                System.Math.Sqrt(CDbl((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0))))) <= fTolerance

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Double-precision counterpart of PointOnSegment for TypePoint values. The arguments are
    ''' passed ByRef but are only read.
    ''' </summary>
    Public Function PointOnSegmentEx(ByRef tyP As TypePoint, ByRef tyP1 As TypePoint, ByRef tyP2 As TypePoint, ByVal dTolerance As Double) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim dMinX As Double
            Dim dMinY As Double
            Dim dMaxX As Double
            Dim dMaxY As Double

            If tyP1.dX = tyP2.dX And tyP1.dY = tyP2.dY Then
                PointOnSegmentEx = tyP.dX = tyP1.dX And tyP.dY = tyP1.dY
                Exit Function
            End If

            ' Coordinates are narrowed to Single before Min and Max, so the bounding-box edges
            ' have Single precision while the distance test below uses full Doubles.
            dMinX = System.Math.Min(CSng(tyP1.dX), CSng(tyP2.dX))
            dMaxX = System.Math.Max(CSng(tyP1.dX), CSng(tyP2.dX))
            dMinY = System.Math.Min(CSng(tyP1.dY), CSng(tyP2.dY))
            dMaxY = System.Math.Max(CSng(tyP1.dY), CSng(tyP2.dY))

            If Not (tyP.dX >= dMinX - dTolerance And tyP.dX <= dMaxX + dTolerance And _
                    tyP.dY >= dMinY - dTolerance And tyP.dY <= dMaxY + dTolerance) Then
                PointOnSegmentEx = False
                Exit Function
            End If

            PointOnSegmentEx = Math.Abs((tyP1.dY - tyP2.dY) * tyP.dX + _
                                        (tyP2.dX - tyP1.dX) * tyP.dY + _
                                       (tyP1.dX * tyP2.dY - tyP2.dX * tyP1.dY)) / _
                               Math.Sqrt((tyP2.dX - tyP1.dX) * (tyP2.dX - tyP1.dX) + _
                                         (tyP2.dY - tyP1.dY) * (tyP2.dY - tyP1.dY)) <= dTolerance

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Rounds both X values to whole numbers. When the line is sloped, it then moves fY1 so the
    ''' line keeps its original slope over the new X span. fY0 is recomputed from the new fY1 and
    ''' comes back to its old value, apart from float error. Example: (0.4, 0)-(10.6, 10) gives
    ''' fPten = 1.02 and X values 0 and 11, so fY1 becomes 11 / 1.02 ≈ 10.78 and fY0 stays about 0.
    ''' Math.Round rounds halves to even, so 2.5 becomes 2.
    ''' </summary>
    Public Sub RoundLineX(ByRef fX0 As Single, ByRef fY0 As Single, ByRef fX1 As Single, ByRef fY1 As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim fPten As Double

            ' For a horizontal line, or one whose X values round to the same number, only X is
            ' rounded. In the second case this also avoids dividing by a zero X span.
            If fY1 = fY0 Or Math.Round(fX1) = Math.Round(fX0) Then
                fX0 = CSng(Math.Round(fX0))
                fX1 = CSng(Math.Round(fX1))
            Else
                fPten = (fX1 - fX0) / (fY1 - fY0)
                fX0 = CSng(Math.Round(fX0))
                fX1 = CSng(Math.Round(fX1))
                fY1 = CSng((fX1 - fX0 + fY0 * fPten) / fPten)
                fY0 = CSng((fX0 - fX1 + fY1 * fPten) / fPten)
            End If

            Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Computes the cross product of each edge with the vector to the point. The point is inside
    ''' only when all three have the same sign, which works for either vertex order. A point on an
    ''' edge or vertex, or a flat triangle, gives a zero product and so returns False. Example:
    ''' triangle (0,0), (10,0), (0,10) and point (1,1) give 10, 10 and 80, all positive, so the
    ''' result is True.
    ''' </summary>
    Public Function PointInsideTriangle(ByVal fX As Single, ByVal fY As Single, ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fX3 As Single, ByVal fY3 As Single) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim fResult1 As Single
            Dim fResult2 As Single
            Dim fResult3 As Single

            fResult1 = (fY - fY1) * (fX2 - fX1) - (fX - fX1) * (fY2 - fY1)
            fResult2 = (fY - fY3) * (fX1 - fX3) - (fX - fX3) * (fY1 - fY3)
            fResult3 = (fY - fY2) * (fX3 - fX2) - (fX - fX2) * (fY3 - fY2)

            If fResult1 * fResult3 > 0 And fResult3 * fResult2 > 0 Then
                PointInsideTriangle = True
            Else
                PointInsideTriangle = False
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Writes each character's Asc code into abyVal from index 0 and then a 0 terminator. A string
    ''' longer than UBound is first cut to UBound - 1 characters. Example: with UBound 4, "ABCDEF"
    ''' is stored as "ABC" plus a 0 at index 3, while a 4-character string fills indexes 0-3 and
    ''' gets its 0 at index 4. An Asc value above 255 makes CByte throw.
    ''' </summary>
    Public Sub StringToByteArray(ByVal sVal As String, ByRef abyVal As Byte())
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lCount As Integer

            If Len(sVal) > UBound(abyVal) Then sVal = Mid$(sVal, 1, UBound(abyVal) - 1)

            For lCount = 1 To Len(sVal)
                abyVal(lCount - 1) = CByte(Asc(Mid$(sVal, lCount, 1)))
            Next
            ' After a full loop lCount is Len + 1, so the terminator lands just past the last
            ' character. For an empty string the loop never runs and index 0 gets the 0.
            abyVal(lCount - 1) = 0

            Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the string character by character with Chr until the first 0 byte. Only indexes 0
    ''' through UBound - 1 are read, so the last element is never included. An empty array gives "".
    ''' </summary>
    Public Function ByteArrayToString(ByRef abyVal As Byte()) As String
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lCount As Integer
            Dim sVal As String

            sVal = ""
            For lCount = 0 To UBound(abyVal) - 1
                If abyVal(lCount) = 0 Then Exit For
                sVal = sVal & Chr(abyVal(lCount))
            Next

            ByteArrayToString = sVal

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Assumes tyR1 is the minimum corner and tyR2 the maximum corner; with the corners reversed no
    ''' point passes. When bBorders is True, points on the edges count as inside; when it is False,
    ''' only strictly interior points count.
    ''' </summary>
    Public Function PointInRect(ByRef tyP As TypePoint, ByRef tyR1 As TypePoint, ByRef tyR2 As TypePoint, ByVal bBorders As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            If bBorders Then
                PointInRect = (tyP.dX >= tyR1.dX And tyP.dX <= tyR2.dX And tyP.dY >= tyR1.dY And tyP.dY <= tyR2.dY)
            Else
                PointInRect = (tyP.dX > tyR1.dX And tyP.dX < tyR2.dX And tyP.dY > tyR1.dY And tyP.dY < tyR2.dY)
            End If
            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Euclidean distance between the two points, returned as Single.
    ''' </summary>
    Public Function DisTypePoints(ByRef p1 As TypePoint, ByRef p2 As TypePoint) As Single
        Dim sNativeInfo As String = String.Empty
        Try
            DisTypePoints = CSng(Math.Sqrt(Math.Abs((p2.dX - p1.dX) ^ 2 + (p2.dY - p1.dY) ^ 2)))

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Solves A1 + ua*(A2 - A1) = B1 + ub*(B2 - B1). The segments meet only when both parameters
    ''' lie in [0, 1]. A zero denominator d means the segments are parallel or collinear and gives
    ''' False. tyIP is written only on success. Example: A (0,0)-(10,10) and B (0,10)-(10,0) give tb
    ''' = ta = -100 and d = -200, so ua = ub = 0.5 and the point is (5,5).
    ''' </summary>
    Public Function IntersectLineLine(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim d As Double
            Dim tb As Double
            Dim ta As Double

            tb = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
            ta = (tyA2.dX - tyA1.dX) * (tyA1.dY - tyB1.dY) - (tyA2.dY - tyA1.dY) * (tyA1.dX - tyB1.dX)
            d = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)

            If d <> 0 Then
                Dim ua As Double, ub As Double

                ua = tb / d
                ub = ta / d
                If 0 <= ua And ua <= 1 And 0 <= ub And ub <= 1 Then
                    tyIP.dX = tyA1.dX + ua * (tyA2.dX - tyA1.dX)
                    tyIP.dY = tyA1.dY + ua * (tyA2.dY - tyA1.dY)
                    IntersectLineLine = True
                Else
                    IntersectLineLine = False
                End If
            Else
                IntersectLineLine = False
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Same solution without any range check on the parameters, so it intersects the infinite lines
    ''' through both pairs. It is True whenever they are not parallel.
    ''' </summary>
    Public Function IntersectRayRay(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim d As Double
            Dim tb As Double

            tb = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
            d = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)

            If d <> 0 Then
                Dim ua As Double
                ua = tb / d

                tyIP.dX = tyA1.dX + ua * (tyA2.dX - tyA1.dX)
                tyIP.dY = tyA1.dY + ua * (tyA2.dY - tyA1.dY)
                IntersectRayRay = True
            Else
                IntersectRayRay = False
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Intersects the infinite line through A with line B, then accepts the point only if it lies
    ''' on segment B1-B2 within 0.005. tyIP is written even when the result is False.
    ''' </summary>
    Public Function IntersectRayLine(ByRef tyA1 As TypePoint, ByRef tyA2 As TypePoint, ByRef tyB1 As TypePoint, ByRef tyB2 As TypePoint, ByRef tyIP As TypePoint) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            Dim d As Double
            Dim tb As Double

            tb = (tyB2.dX - tyB1.dX) * (tyA1.dY - tyB1.dY) - (tyB2.dY - tyB1.dY) * (tyA1.dX - tyB1.dX)
            d = (tyB2.dY - tyB1.dY) * (tyA2.dX - tyA1.dX) - (tyB2.dX - tyB1.dX) * (tyA2.dY - tyA1.dY)

            If d <> 0 Then
                Dim ua As Double

                ua = tb / d

                tyIP.dX = tyA1.dX + ua * (tyA2.dX - tyA1.dX)
                tyIP.dY = tyA1.dY + ua * (tyA2.dY - tyA1.dY)
                IntersectRayLine = PointOnSegmentEx(tyIP, tyB1, tyB2, 0.005)
            Else
                IntersectRayLine = False
            End If

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Clips segment P1-P2 to the rectangle with minimum corner R1 and maximum corner R2, returning
    ''' the clipped ends in tyPI1 and tyPI2. An endpoint strictly inside is kept as it is. An
    ''' endpoint outside is replaced by the nearest crossing of the line through P1 and P2 with a
    ''' rectangle edge. These crossings come from the extended line, not just the segment. Example:
    ''' P1 (-5,5), P2 (5,5) and rectangle (0,0)-(10,10) give tyPI1 = (0,5) and tyPI2 = (5,5).
    ''' </summary>
    Public Function IntersectLineRect(ByRef tyP1 As TypePoint, ByRef tyP2 As TypePoint, ByRef tyR1 As TypePoint, ByRef tyR2 As TypePoint, ByRef tyPI1 As TypePoint, ByRef tyPI2 As TypePoint) As Boolean
        ' Declared outside the Try block. As a Short it starts at 0 and is increased once for each
        ' edge the line crosses.
        Dim iIntersectCount As Short
        Dim sNativeInfo As String = String.Empty
        Try
            Dim bPoint1 As Boolean
            Dim bPoint2 As Boolean
            Dim atyR(4) As TypePoint
            Dim atyPI(3) As TypePoint
            Dim abPI(3) As Boolean
            Dim i As Short
            Dim iLastIntersect As Short
            Dim dDistance As Double
            Dim dDisMin As Double

            bPoint1 = PointInRect(tyP1, tyR1, tyR2, False)
            bPoint2 = PointInRect(tyP2, tyR1, tyR2, False)

            If bPoint1 And bPoint2 Then
                tyPI1.dX = tyP1.dX
                tyPI1.dY = tyP1.dY
                tyPI2.dX = tyP2.dX
                tyPI2.dY = tyP2.dY
                IntersectLineRect = True
                Exit Function
            End If

            ' Corner 0 is repeated at index 4 to close the outline, so atyR(i) to atyR(i + 1)
            ' covers all four edges in the loop.
            atyR(0).dX = tyR1.dX
            atyR(0).dY = tyR1.dY
            atyR(1).dX = tyR1.dX
            atyR(1).dY = tyR2.dY
            atyR(2).dX = tyR2.dX
            atyR(2).dY = tyR2.dY
            atyR(3).dX = tyR2.dX
            atyR(3).dY = tyR1.dY
            atyR(4).dX = tyR1.dX
            atyR(4).dY = tyR1.dY

            For i = 0 To 3
                abPI(i) = IntersectRayLine(tyP1, tyP2, atyR(i), atyR(i + 1), atyPI(i))
                If abPI(i) Then iIntersectCount = CShort(iIntersectCount + 1)
            Next i

            If iIntersectCount = 0 Then
                IntersectLineRect = False
                Exit Function
            Else
                iLastIntersect = -1
            End If

            ' When P1 is inside, iLastIntersect stays -1, so no edge is excluded when P2's end is
            ' chosen.
            If Not bPoint1 Then
                dDisMin = FLT_CEIL
                For i = 0 To 3
                    If abPI(i) Then
                        dDistance = DisTypePoints(tyP1, atyPI(i))
                        If dDistance < dDisMin Then
                            dDisMin = dDistance
                            tyPI1.dX = atyPI(i).dX
                            tyPI1.dY = atyPI(i).dY
                            iLastIntersect = i
                        End If
                    End If
                Next
            Else
                tyPI1.dX = tyP1.dX
                tyPI1.dY = tyP1.dY
            End If

            If Not bPoint2 Then
                dDisMin = FLT_CEIL
                For i = 0 To 3
                    ' The edge already used for tyPI1 is skipped so both ends do not land on the
                    ' same crossing. It is allowed only when it is the single crossing.
                    If abPI(i) And (iIntersectCount = 1 Or i <> iLastIntersect) Then
                        dDistance = DisTypePoints(tyP2, atyPI(i))
                        If dDistance < dDisMin Then
                            dDisMin = dDistance
                            tyPI2.dX = atyPI(i).dX
                            tyPI2.dY = atyPI(i).dY
                        End If
                    End If
                Next
            Else
                tyPI2.dX = tyP2.dX
                tyPI2.dY = tyP2.dY
            End If

            IntersectLineRect = True

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function
    ''' <summary>
    ''' Reads the colour with red in bits 16-23 and blue in bits 0-7, and sets each channel to 255
    ''' if it is below 128 or to 0 otherwise. The result is reassembled with blue in bits 16-23, red
    ''' in bits 0-7 and the top byte FF. All zeros become pure blue, and all 255s get red 64.
    ''' Example: 0 gives &amp;HFFFFFF40, the same value as SELECTEDCOLOR, and &amp;HFFFFFF gives
    ''' &amp;HFFFF0000.
    ''' </summary>
    Public Function HighLightColor(ByVal lColor As Integer) As Integer
        '---Changes Image attributes to highlight them with color.
        Dim sNativeInfo As String = String.Empty
        Try
            Dim lRed As Integer
            Dim lGreen As Integer
            Dim lBlue As Integer

            ' Clearing the top byte keeps the value non-negative, so the \ and Mod below extract
            ' each channel correctly even for colours with the high bit set.
            lColor = lColor And &HFFFFFF

            lRed = (lColor \ 65536) Mod 256
            lGreen = (lColor \ 256) Mod 256
            lBlue = (lColor \ 1) Mod 256

            lBlue = CInt(IIf(lBlue < 128, 255, 0))
            lGreen = CInt(IIf(lGreen < 128, 255, 0))
            lRed = CInt(IIf(lRed < 128, 255, 0))

            If lRed = 0 And lGreen = 0 And lBlue = 0 Then
                lBlue = 255
            ElseIf lBlue = 255 And lGreen = 255 And lRed = 255 Then
                lRed = 64
            End If

            HighLightColor = &HFF000000 + lBlue * 65536 + lGreen * 256 + lRed

            Exit Function
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Module
