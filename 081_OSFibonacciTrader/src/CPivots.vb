''' <summary>
''' Tracks alternating swing highs and lows one bar at a time. A candidate extreme follows price
''' until price pulls back from it by Sensitivity times the bar's ATR, or breaks the newest opposite
''' pivot. The candidate is then stored at index 0 of its history arrays, with older entries
''' shifting toward the end. The constructor seeds the state from the first two bars, and
''' bCalculatePivots must then be called for consecutive bars, since the candidate and arrays carry
''' over between calls.
''' </summary>
Class CPivots

    ''' <summary>
    ''' 1 while following a rise toward a high pivot, -1 while following a fall toward a low pivot.
    ''' </summary>
    Public nPivotType As Integer
    ''' <summary>
    ''' Running extreme of the current swing and its bar; callers read these to draw the unconfirmed
    ''' leg.
    ''' </summary>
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

    Public Sub New(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nStart As Integer, ByVal Sensitivity As Single)

        fSense = Sensitivity

        ' An upper bound of PivotCount gives six slots, 0 to 5. The seed loop fills only slots 1
        ' to 4 with the start close, and slot 0 is set below on one side only.
        ReDim afHighPivot(PivotCount)
        ReDim afLowPivot(PivotCount)
        ReDim anHighBar(PivotCount)
        ReDim anLowBar(PivotCount)

        For i As Integer = 1 To PivotCount - 1
            afHighPivot(i) = afClose(nStart)
            afLowPivot(i) = afClose(nStart)
            anLowBar(i) = nStart
            anHighBar(i) = nStart
        Next i

        ' Bar nStart + 1 must exist. A higher second high starts the tracker following a rise,
        ' with that bar's low as the latest low pivot.
        If afHigh(nStart + 1) > afHigh(nStart) Then
            nPivotType = 1
            anLowBar(0) = nStart + 1
            afLowPivot(0) = afLow(nStart + 1)
            fNewPivot = afHigh(nStart + 1)
            nNewPivotBar = nStart + 1
        Else
            nPivotType = -1
            anHighBar(0) = nStart + 1
            afHighPivot(0) = afHigh(nStart + 1)
            fNewPivot = afLow(nStart + 1)
            nNewPivotBar = nStart + 1
        End If

        bSignalOk = False

    End Sub

    ''' <summary>
    ''' Returns -1 when a high pivot was just confirmed, 1 when a low pivot was, and 0 otherwise.
    ''' </summary>
    Public Function bCalculatePivots(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByRef afATR() As Single, ByVal nRec As Integer) As Integer

        Dim fHigh As Single
        Dim fLow As Single
        Dim fClose As Single
        Dim jnr As Integer
        ' A Static local keeps its count between calls on this instance; once it passes three,
        ' bSignalOk becomes True, and nothing here resets it.
        Static nPivots As Single
        Dim nStart As Integer
        ' Slot count of the arrays (six), so the shift below walks every slot and drops the
        ' oldest.
        nStart = afLowPivot.Length
        Dim bBullTrigger As Boolean

        bCalculatePivots = 0

        fHigh = afHigh(nRec)
        fLow = afLow(nRec)
        fClose = afClose(nRec)

        If nPivotType > 0 Then

            bBullTrigger = fHigh > fNewPivot

            ' A higher high only moves the candidate. Otherwise, the high is confirmed when the
            ' bar's high drops more than fSense ATRs below the candidate bar's high, or the bar's
            ' low undercuts the newest low pivot; with sensitivity 2, ATR 1.5 and a candidate of
            ' 120, a high under 117 confirms it.
            If bBullTrigger Then

                fNewPivot = fHigh
                nNewPivotBar = nRec
                bCalculatePivots = 0
            ElseIf afHigh(nRec) < (afHigh(nNewPivotBar) - (fSense * afATR(nRec))) Or afLow(nRec) < afLowPivot(0) Then

                'shift the old pivots down
                For jnr = nStart - 1 To 1 Step -1
                    afHighPivot(jnr) = afHighPivot(jnr - 1)
                    anHighBar(jnr) = anHighBar(jnr - 1)
                Next jnr

                'and lastly, add the last pivot to the array
                afHighPivot(0) = fNewPivot
                anHighBar(0) = nNewPivotBar

                'signal a pivot change has oocured
                bCalculatePivots = -1

                ' The confirming bar starts the new falling swing, and its low becomes the first
                ' candidate.
                nPivotType = -1
                fNewPivot = fLow
                nNewPivotBar = nRec
                nPivots = nPivots + 1

            End If

        ElseIf nPivotType < 0 Then

            bBullTrigger = fLow < fNewPivot

            If bBullTrigger Then

                fNewPivot = fLow
                nNewPivotBar = nRec
                bCalculatePivots = 0
            ElseIf afLow(nRec) > (afLow(nNewPivotBar) + (fSense * afATR(nRec))) Or afHigh(nRec) > afHighPivot(0) Then

                'shift the old pivots down
                For jnr = nStart - 1 To 1 Step -1
                    afLowPivot(jnr) = afLowPivot(jnr - 1)
                    anLowBar(jnr) = anLowBar(jnr - 1)
                Next jnr

                'and lastly, add the last pivot to the array
                afLowPivot(0) = fNewPivot
                anLowBar(0) = nNewPivotBar

                'signal a pivot change has oocured
                bCalculatePivots = 1

                nPivotType = 1
                fNewPivot = fHigh
                nNewPivotBar = nRec
                nPivots = nPivots + 1

            End If

        End If

        If nPivots > 3 Then bSignalOk = True

    End Function
End Class
