Option Strict On
Option Explicit On
Imports EldeLin

''' <summary>
''' The base intrinsic trend every system and indicator of this library is built on. Major pivots
''' (CPivots, confirmed by a move of fMajorPivotSense times the ATR) set the trend: long from a
''' confirmed low pivot, short from a confirmed high pivot. The centre line is the least-squares
''' line through the closes from that pivot's bar to each bar, its end value on that bar; the bands
''' lie fMinorPivotSense times the ATR either side of it.
''' </summary>
Friend Class CIntrinsicTrendBase

    ''' <summary>
    ''' Periods of the Wilder ATR that scales the pivot sense and the bands.
    ''' </summary>
    Private Const ATR_PERIODS As Integer = 14

    ''' <summary>
    ''' Fills, for every bar: afCenter, afUpper and afLower (the line and bands), abLong (trend
    ''' direction), anPivotBar (the bar the current trend began on, where abLong last changed) and afR
    ''' (R squared of the centre line's fit, 0 to 1). Returns False when the ATR cannot be computed
    ''' (too few bars).
    ''' </summary>
    Public Shared Function CalculateIndicator(ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase,
                                              ByVal fMajorPivotSense As Single, ByVal fMinorPivotSense As Single,
                                              ByRef afCenter() As Single, ByRef afUpper() As Single, ByRef afLower() As Single,
                                              ByRef abLong() As Boolean, ByRef anPivotBar() As Integer, ByRef afR() As Single) As Boolean
        Dim nLast As Integer = oDP.NumRec - 1
        Dim afHigh() As Single = oDP.ArrHigh
        Dim afLow() As Single = oDP.ArrLow
        Dim afClose() As Single = oDP.ArrClose
        Dim afATR() As Single = Nothing
        Dim oPivots As CPivots
        Dim nAnchor As Integer
        Dim nFlip As Integer
        Dim i As Integer

        If nLast < 1 Then Return False
        If Not oIndicators.indWildersVolatility(0, nLast + 1, afHigh, afLow, afClose, ATR_PERIODS, afATR) Then Return False

        ReDim afCenter(nLast)
        ReDim afUpper(nLast)
        ReDim afLower(nLast)
        ReDim abLong(nLast)
        ReDim anPivotBar(nLast)
        ReDim afR(nLast)

        ' The pivots start where the ATR does (bar ATR_PERIODS - 1); the trend before that runs from bar 0.
        oPivots = New CPivots(afHigh, afLow, afClose, ATR_PERIODS - 1, fMajorPivotSense)
        For i = 0 To nLast
            If i > ATR_PERIODS Then
                Select Case oPivots.bCalculatePivots(afHigh, afLow, afClose, afATR, i)
                    Case 1
                        nAnchor = oPivots.anLowBar(0)
                        nFlip = i
                    Case -1
                        nAnchor = oPivots.anHighBar(0)
                        nFlip = i
                End Select
            End If
            abLong(i) = oPivots.nPivotType > 0
            anPivotBar(i) = nFlip
            FitLine(afClose, nAnchor, i, afCenter(i), afR(i))
            afUpper(i) = afCenter(i) + fMinorPivotSense * afATR(i)
            afLower(i) = afCenter(i) - fMinorPivotSense * afATR(i)
        Next i

        Return True
    End Function

    ''' <summary>
    ''' Least-squares line through afClose(nFrom) to afClose(nTo): its value at nTo and its R squared
    ''' (0 when the closes do not vary or only one bar is given).
    ''' </summary>
    Private Shared Sub FitLine(ByVal afClose() As Single, ByVal nFrom As Integer, ByVal nTo As Integer, ByRef fEnd As Single, ByRef fR As Single)
        Dim n As Integer = nTo - nFrom + 1
        Dim fSumX, fSumY, fSumXX, fSumXY, fSumYY As Double
        Dim x As Integer

        fR = 0
        If n < 2 Then
            fEnd = afClose(nTo)
            Return
        End If
        For x = 0 To n - 1
            fSumX += x
            fSumY += afClose(nFrom + x)
            fSumXX += CDbl(x) * x
            fSumXY += x * CDbl(afClose(nFrom + x))
            fSumYY += CDbl(afClose(nFrom + x)) * afClose(nFrom + x)
        Next x
        Dim fSxx As Double = fSumXX - fSumX * fSumX / n
        Dim fSxy As Double = fSumXY - fSumX * fSumY / n
        Dim fSyy As Double = fSumYY - fSumY * fSumY / n
        Dim fSlope As Double = fSxy / fSxx
        fEnd = CSng(fSumY / n + fSlope * (n - 1 - fSumX / n))
        If fSyy > 0 Then fR = CSng(fSxy * fSxy / (fSxx * fSyy))
    End Sub

End Class
