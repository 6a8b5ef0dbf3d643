Option Strict On
Option Explicit On
Imports EldeLin

''' <summary>
''' Keeps the most recent confirmed high and low pivots with index 0 the newest. Also holds the
''' pivot still forming in fNewPivot and nNewPivotBar.
''' </summary>
Friend Class CPivots
    Public nPivotType As Integer
    Public fNewPivot As Single
    Public nNewPivotBar As Integer
    Public anLowBar() As Integer
    Public afLowPivot() As Single
    Public anHighBar() As Integer
    Public afHighPivot() As Single
    Public bSignalOk As Boolean
    Public PivotCount As Integer = 5
    Private TargetValue As Single

    Private fSense As Single

    ''' <summary>
    ''' The caller must ensure bar nStart + 1 exists in all three arrays, because the first
    ''' direction is taken from it.
    ''' </summary>
    Public Sub New(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nStart As Integer, ByVal Sensitivity As Single)
        Dim nCnt As Integer
        fSense = Sensitivity

        ' ReDim with PivotCount gives PivotCount + 1 slots, indices 0 to 5.
        ReDim Me.afHighPivot(PivotCount)
        ReDim Me.afLowPivot(PivotCount)
        ReDim Me.anHighBar(PivotCount)
        ReDim Me.anLowBar(PivotCount)

        For nCnt = 1 To PivotCount - 1
            Me.afHighPivot(nCnt) = afClose(nStart)
            Me.afLowPivot(nCnt) = afClose(nStart)
            Me.anLowBar(nCnt) = nStart
            Me.anHighBar(nCnt) = nStart
        Next nCnt

        'Set the initial values based on the next period's high being higher/lower than the first high.
        If afHigh(nStart + 1) > afHigh(nStart) Then
            ' A higher next high starts an up cycle, with that bar's low stored as the last low
            ' pivot.
            nPivotType = 1
            Me.anLowBar(0) = nStart + 1
            Me.afLowPivot(0) = afLow(nStart + 1)
            Me.fNewPivot = afHigh(nStart + 1)
            Me.nNewPivotBar = nStart + 1
        Else
            ' Otherwise a down cycle starts, with that bar's high stored as the last high pivot.
            nPivotType = -1
            Me.anHighBar(0) = nStart + 1
            Me.afHighPivot(0) = afHigh(nStart + 1)
            Me.fNewPivot = afLow(nStart + 1)
            Me.nNewPivotBar = nStart + 1
        End If
        bSignalOk = False
    End Sub

    ''' <summary>
    ''' Call once per bar with nRec increasing. afATR(nRec) must be valid. Returns +1 when a low
    ''' pivot is confirmed, -1 when a high pivot is confirmed, and 0 otherwise.
    ''' </summary>
    Public Function bCalculatePivots(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afATR() As Single, ByVal nRec As Integer) As Integer
        Dim nCnt As Integer, fHigh As Single, fLow As Single, fClose As Single, nNewPivotType As Integer
        Dim nArrayLen As Integer = Me.afLowPivot.Length
        nNewPivotType = 0

        fHigh = afHigh(nRec) : fLow = afLow(nRec) : fClose = afClose(nRec)
        Static fBOPP As Single

        If nPivotType > 0 Then
            'Previous cycle was an up cycle
            If fHigh > Me.fNewPivot Then
                ' A new extreme only moves the forming pivot; no reversal is reported.
                Me.fNewPivot = fHigh
                Me.nNewPivotBar = nRec
                nNewPivotType = 0
            ElseIf afHigh(nRec) < afHigh(Me.nNewPivotBar) - (fSense * afATR(nRec)) Or afLow(nRec) < Me.afLowPivot(0) Then
                'If either the new low is below the last cycle low or the high has dropped far enough from the pivot high.
                'Reset cycle, save old cycle.
                For nCnt = nArrayLen - 1 To 1 Step -1
                    ' Shifts older pivots one slot back, dropping the oldest at the last index.
                    Me.afHighPivot(nCnt) = Me.afHighPivot(nCnt - 1)
                    Me.anHighBar(nCnt) = Me.anHighBar(nCnt - 1)
                Next nCnt

                ' Example: pivot high 110, sense 2 and ATR 3 confirm this pivot once a high falls
                ' below 104 or a low breaks the last low pivot.
                Me.afHighPivot(0) = Me.fNewPivot
                Me.anHighBar(0) = Me.nNewPivotBar
                nNewPivotType = -1
                nPivotType = -1
                ' The new down cycle begins with this bar's low as its candidate pivot.
                Me.fNewPivot = fLow
                Me.nNewPivotBar = nRec
                fBOPP += 1
            End If
        ElseIf nPivotType < 0 Then
            'Previous cycle was a down cycle
            If fLow < Me.fNewPivot Then
                Me.fNewPivot = fLow
                Me.nNewPivotBar = nRec
                nNewPivotType = 0
            ElseIf afLow(nRec) > afLow(Me.nNewPivotBar) + (fSense * afATR(nRec)) Or afHigh(nRec) > Me.afHighPivot(0) Then
                'If either the new high is above the last cycle high or the low has risen far enough from the pivot low.
                'Reset cycle, save old cycle.
                For nCnt = nArrayLen - 1 To 1 Step -1
                    ' Same shift for lows, so index 0 is free for the just-confirmed low.
                    Me.afLowPivot(nCnt) = Me.afLowPivot(nCnt - 1)
                    Me.anLowBar(nCnt) = Me.anLowBar(nCnt - 1)
                Next nCnt

                Me.afLowPivot(0) = Me.fNewPivot
                Me.anLowBar(0) = Me.nNewPivotBar
                nNewPivotType = +1
                nPivotType = 1
                ' The new up cycle begins with this bar's high as its candidate pivot.
                Me.fNewPivot = fHigh
                Me.nNewPivotBar = nRec
                fBOPP += 1
            End If
        End If

        If fBOPP > 3 Then
            Me.bSignalOk = True
        End If

        Return nNewPivotType
    End Function

End Class
