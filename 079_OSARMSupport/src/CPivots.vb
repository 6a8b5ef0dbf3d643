''' <summary>
''' Tracks alternating swing highs and lows in arrays the caller owns and passes to every call.
''' bInitializePivots seeds them at bar nStart, which must be at least 1 because it reads nStart -
''' 1. bCalculatePivots is then called once per bar to extend the pending pivot. When afMeasure
''' moves past the pending pivot's measure by fPivotSense times that bar's ATR, it shifts the
''' history down one slot, stores the pending pivot at index 0 and flips nPivotType. nFindPivots
''' scans from index 0 for the first pivot within fCushion of a level.
''' </summary>
Public Class CPivots
    Friend Shared Function bInitializePivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
                  ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                  ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean

        Dim i As Integer

        For i = 1 To PivotCount - 1
            afHighPivot(i) = afClose(nStart) : afLowPivot(i) = afClose(nStart)
            anLowBar(i) = nStart : anHighBar(i) = nStart
        Next i

        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = 1 : anLowBar(0) = nStart : afLowPivot(0) = afLow(nStart) : fNewPivot = afHigh(nStart) : nNewPivotBar = nStart
        Else
            nPivotType = -1 : anHighBar(0) = nStart : afHighPivot(0) = afHigh(nStart) : fNewPivot = afLow(nStart) : nNewPivotBar = nStart
        End If

        bSignalOK = False
    End Function 'bInitializePivots

    Friend Shared Function bCalculatePivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, _
                  ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                  ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean

        Dim bConfirmedPivot As Boolean
        Dim nCount, nPivotCount As Integer

        nPivotCount = afLowPivot.Length
        bConfirmedPivot = False

        If nPivotType > 0 Then
            'Watch for New HighPivot
            If fHigh > fNewPivot Then
                fNewPivot = fHigh : nNewPivotBar = nRec
            Else
                'Look for a Reversal
                If afMeasure(nRec) < (afMeasure(nNewPivotBar) - fPivotSense * afATR(nRec)) Then
                    For nCount = (nPivotCount - 1) To 1 Step -1
                        afHighPivot(nCount) = afHighPivot(nCount - 1) : anHighBar(nCount) = anHighBar(nCount - 1)
                    Next nCount
                    afHighPivot(0) = fNewPivot : anHighBar(0) = nNewPivotBar : nPivotType = -1

                    'Find New LowPivot
                    fNewPivot = fLow : nNewPivotBar = nRec : bSignalOK = True
                End If
            End If
        Else
            If nPivotType < 0 Then
                'Watch for New LowPivot
                If fLow < fNewPivot Then
                    fNewPivot = fLow : nNewPivotBar = nRec
                Else
                    'Look for a Reversal
                    If afMeasure(nRec) > (afMeasure(nNewPivotBar) + fPivotSense * afATR(nRec)) Then
                        For nCount = (nPivotCount - 1) To 1 Step -1
                            afLowPivot(nCount) = afLowPivot(nCount - 1) : anLowBar(nCount) = anLowBar(nCount - 1)
                        Next nCount
                        afLowPivot(0) = fNewPivot : anLowBar(0) = nNewPivotBar : nPivotType = 1

                        'Find New HighPivot
                        fNewPivot = fHigh : nNewPivotBar = nRec : bSignalOK = True
                    End If
                End If
            End If
        End If

        If (anLowBar(nPivotCount - 1) <> anLowBar(nPivotCount - 2)) And (anHighBar(nPivotCount - 1) <> anHighBar(nPivotCount - 2)) Then bConfirmedPivot = True
        Return bConfirmedPivot
    End Function 'bCalculatePivots

    Friend Shared Function nFindPivots(ByVal nRec As Integer, ByVal fLevel As Single, ByRef afLowPivot() As Single, ByRef afHighPivot() As Single, ByRef anLowBar() As Integer, ByRef anHighBar() As Integer, _
                       ByVal fCushion As Single, ByVal nLookback As Integer, ByVal nPivotCount As Integer, ByRef fFoundPivot As Single) As Integer
        Dim nCount, nFoundBar As Integer
        Dim bDone As Boolean

        nCount = 0 : bDone = False : nFoundBar = -1
        While nCount < nPivotCount And bDone = False
            If (afHighPivot(nCount) < (fLevel + fCushion) And afHighPivot(nCount) > (fLevel - fCushion)) Then
                nFoundBar = anHighBar(nCount) : fFoundPivot = afHighPivot(nCount) : bDone = True
            Else
                If (afLowPivot(nCount) < (fLevel + fCushion) And afLowPivot(nCount) > (fLevel - fCushion)) Then
                    nFoundBar = anLowBar(nCount) : fFoundPivot = afLowPivot(nCount) : bDone = True
                Else
                    If (anLowBar(nCount) < (nRec - nLookback) And (anHighBar(nCount) < nRec - nLookback)) Then bDone = True
                End If
            End If
            nCount += 1
        End While

        Return nFoundBar
    End Function
End Class
