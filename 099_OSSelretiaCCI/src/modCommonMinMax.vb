''' <summary>
''' Thins a series in place down to its turning points and overwrites each discarded element with
''' Single.MinValue as a marker. FindMaximaFirstEq keeps the last value of each rising run and the
''' first value of each equal plateau. FindMinimaFirstEq mirrors this for falling runs, and one
''' overload limits the scan to a given upper index. Both skip elements that already hold the
''' marker, so they can run over arrays cleared by earlier passes.
''' </summary>
Public Module modCommonMinMax

    ''' <summary>
    ''' Marker for removed entries, detected through IsZero with a 0.000001 tolerance rather than
    ''' exact equality.
    ''' </summary>
    Const FLT_FLOOR As Single = System.Single.MinValue
    Const ALMOST_ZERO As Double = 0.000001

    Public Sub FindMaximaFirstEq(ByRef afDataHi() As Single)

    Dim lC As Integer
    Dim lUB As Integer
    Dim fMax As Double
    Dim lMaxFirstEq As Integer
    Dim lMax As Integer
    Dim lLast As Integer
    Dim bFirst As Boolean
    Dim bFallCheck As Boolean


        lUB = UBound(afDataHi)
        lC = 0
        lLast = -1
        bFirst = True
        ' Leading markers are skipped. If all entries are markers, the main loop does nothing. An
        ' empty array has upper bound -1, so the read at index 0 throws.
        Do While lC < lUB
            If IsZero(afDataHi(lC) - FLT_FLOOR) Then
                lC = lC + 1
            Else
                Exit Do
            End If
        Loop
        fMax = afDataHi(lC)
        lMaxFirstEq = lC
        lMax = lC
        ' {1,2,3,2,1,2} ends as {floor,floor,3,floor,floor,2}: each rise clears the previous
        ' point, and each fall clears the falling value itself. fMax follows the latest value even
        ' after that value is cleared.
        For lC = lC + 1 To lUB
            If IsZero(afDataHi(lC) - FLT_FLOOR) <> True Then
                If afDataHi(lC) < fMax OrElse (afDataHi(lC) = fMax And bFirst) Then
                    If afDataHi(lC) < fMax Then
                        lMaxFirstEq = -1
                    End If
                    fMax = afDataHi(lC)
                    afDataHi(lC) = FLT_FLOOR
                    lLast = -1
                    lMax = lC
                    bFirst = True
                Else
                    ' A repeat after a rise is cleared and lLast keeps the plateau's first index,
                    ' so {1,3,3,2} keeps the first 3; a later higher value clears that index too.
                    If afDataHi(lC) = fMax Then
                        If lLast = -1 Then
                            lLast = lC - 1
                        End If
                        afDataHi(lC) = FLT_FLOOR
                    Else
                        If Not lLast = -1 Then
                            afDataHi(lLast) = FLT_FLOOR
                            lLast = -1
                        ElseIf Not lMaxFirstEq = -1 Then
                            afDataHi(lMaxFirstEq) = FLT_FLOOR
                            lMaxFirstEq = -1
                        End If
                        fMax = afDataHi(lC)
                        If bFallCheck Then
                            bFallCheck = False
                        Else
                            afDataHi(lMax) = FLT_FLOOR
                        End If
                    End If
                    lMax = lC
                    bFirst = False

                End If
            End If
        Next

End Sub

    Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single)
        FindMinimaFirstEq(afDataLo, UBound(afDataLo))
    End Sub

    ''' <summary>
    ''' Same rules with the comparisons reversed, keeping the last value of each falling run; fMax
    ''' tracks the running low, and elements past nUBound are left unread.
    ''' </summary>
    Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single, ByVal nUBound As Integer)

    Dim lC As Integer
    Dim fMax As Double
    Dim lMaxFirstEq As Integer
    Dim lMax As Integer
    Dim lLast As Integer
    Dim bFirst As Boolean
    
        
        lC = 0
        lLast = -1
        bFirst = True
        Do While lC < nUBound
            If IsZero(afDataLo(lC) - FLT_FLOOR) Then
                lC = lC + 1
            Else
                Exit Do
            End If
        Loop
        fMax = afDataLo(lC)
        lMaxFirstEq = lC
        lMax = lC
        For lC = lC + 1 To nUBound
            If IsZero(afDataLo(lC) - FLT_FLOOR) <> True Then
                If afDataLo(lC) > fMax OrElse (afDataLo(lC) = fMax And bFirst) Then
                    If afDataLo(lC) > fMax Then
                        lMaxFirstEq = -1
                    End If
                    fMax = afDataLo(lC)
                    afDataLo(lC) = FLT_FLOOR
                    lLast = -1
                    lMax = lC
                    bFirst = True
                Else
                    If afDataLo(lC) = fMax Then
                        If lLast = -1 Then
                            lLast = lC - 1
                        End If
                        afDataLo(lC) = FLT_FLOOR
                    Else
                        If Not lLast = -1 Then
                            afDataLo(lLast) = FLT_FLOOR
                            lLast = -1
                        ElseIf Not lMaxFirstEq = -1 Then
                            afDataLo(lMaxFirstEq) = FLT_FLOOR
                            lMaxFirstEq = -1
                        End If
                        fMax = afDataLo(lC)
                        afDataLo(lMax) = FLT_FLOOR
                    End If
                    lMax = lC
                    bFirst = False

                End If
            End If
        Next


    End Sub

    Private Function IsZero(ByVal fArg As Double) As Boolean
        IsZero = System.Math.Abs(fArg) < ALMOST_ZERO
    End Function
End Module
