Imports System

''' <summary>
''' Tracks alternating swing highs and lows. Index 0 of each pivot list holds the newest pivot, and
''' older pivots move toward the end.
''' </summary>
Public Class CPivots
    'non exported functions:

    'cushion is the amount within which to hit the level...


    Friend Shared Function bInitializePivots( _
        ByRef afHigh() As Single, _
        ByRef afLow() As Single, _
        ByRef afClose() As Single, _
        ByRef nPivotType As Integer, _
        ByRef fNewPivot As Single, _
        ByRef nNewPivotBar As Integer, _
        ByRef anLowBar() As Integer, _
        ByRef afLowPivot() As Single, _
        ByRef anHighBar() As Integer, _
        ByRef afHighPivot() As Single, _
    	ByRef bSignalOK As Boolean, _
        ByVal PivotCount As Integer, _
        ByVal nStart As Integer) _
        As Boolean
        Dim n As Integer

        bInitializePivots = False

        ' nStart must be at least 1, because the bar before it is read below. Every older slot is
        ' seeded with the start bar so the lists hold no stale values.
        For n = 1 To PivotCount - 1
            afHighPivot(n) = afClose(nStart)
            afLowPivot(n) = afClose(nStart)
            anLowBar(n) = nStart
            anHighBar(n) = nStart
        Next


        ' A rising high starts the search for a high pivot. Otherwise a low pivot is sought first.
        If afHigh(nStart) > afHigh(nStart - 1) Then
            nPivotType = 1  'low to high
            anLowBar(0) = nStart
            afLowPivot(0) = afLow(nStart)
            fNewPivot = afHigh(nStart)
            nNewPivotBar = nStart
        Else
            nPivotType = -1 'high to low
            anHighBar(0) = nStart
            afHighPivot(0) = afHigh(nStart)
            fNewPivot = afLow(nStart)
            nNewPivotBar = nStart
        End If
        bSignalOK = False
    End Function
    Friend Shared Function bCalculatePivots( _
        ByVal fHigh As Single, _
        ByVal fLow As Single, _
        ByVal fClose As Single, _
        ByRef afMeasure() As Single, _
        ByVal nRec As Integer, _
        ByRef nPivotType As Integer, _
        ByRef fNewPivot As Single, _
        ByRef nNewPivotBar As Integer, _
        ByRef anLowBar() As Integer, _
        ByRef afLowPivot() As Single, _
        ByRef anHighBar() As Integer, _
        ByRef afHighPivot() As Single, _
        ByVal fPivotSense As Single, _
        ByRef bSignalOK As Boolean, _
        ByRef afATR() As Single) _
        As Boolean
        Dim n As Integer, nPivotCount As Integer

        ' The high lists are assumed to be at least as long as the low lists.
        nPivotCount = afLowPivot.Length

        bCalculatePivots = False
        If nPivotType > 0 Then  'high pivot
            ' A new extreme moves the candidate forward, so a bar that makes a new high can never
            ' also confirm it.
            If fHigh > fNewPivot Then
                fNewPivot = fHigh
                nNewPivotBar = nRec
            ElseIf afMeasure(nRec) < afMeasure(nNewPivotBar) - fPivotSense * afATR(nRec) Then
                'high pivot found!
                For n = nPivotCount - 1 To 1 Step -1    'push array down
                    afHighPivot(n) = afHighPivot(n - 1)
                    anHighBar(n) = anHighBar(n - 1)
                Next
                ' Confirmation needs the measure to fall more than sense times ATR below its value
                ' at the candidate bar. With sense 2 and ATR 1.5, a measure of 100 there must drop
                ' below 97.
                afHighPivot(0) = fNewPivot
                anHighBar(0) = nNewPivotBar

                ' After a high pivot the search turns to lows, starting from this bar's low.
                nPivotType = -1
                fNewPivot = fLow
                nNewPivotBar = nRec
                bSignalOK = True
            End If

        ElseIf nPivotType < 0 Then  'low pivot 
            If fLow < fNewPivot Then
                fNewPivot = fLow
                nNewPivotBar = nRec
            ElseIf afMeasure(nRec) > afMeasure(nNewPivotBar) + fPivotSense * afATR(nRec) Then
                'low pivot found!
                For n = nPivotCount - 1 To 1 Step -1    'push array down
                    afLowPivot(n) = afLowPivot(n - 1)
                    anLowBar(n) = anLowBar(n - 1)
                Next
                afLowPivot(0) = fNewPivot
                anLowBar(0) = nNewPivotBar

                ' Mirror of the high case: the measure must rise above its value at the candidate
                ' bar plus sense times ATR.
                nPivotType = 1
                fNewPivot = fHigh
                nNewPivotBar = nRec
                bSignalOK = True
            End If
        End If
        'signal generated when new pivot created
        'turns false after next tick until new pivot found
        If anLowBar(nPivotCount - 1) <> anLowBar(nPivotCount - 2) _
            And anHighBar(nPivotCount - 1) <> anHighBar(nPivotCount - 2) Then
            ' True only once the two oldest slots of both lists hold different bars.
            bCalculatePivots = True
        End If
    End Function
    ' This function marches down the pivot list looking for a recent pivot near
    ' the located level.  If it finds one, the function returns its bar number.
    ' If it doesn't find one, an "error code" (negative number) is returned.

    Friend Shared Function nFindPivots(ByVal nRec As Integer, ByVal fLevel As Single, ByRef afLowPivot() As Single, ByRef afHighPivot() As Single, ByRef anLowBar() As Integer, ByRef anHighBar() As Integer, ByVal fCushion As Single, ByVal nLookback As Integer, ByVal nPivotCount As Integer, ByRef fFoundPivot As Single) As Integer


        Dim n As Integer, bDone As Boolean

        n = 0
        bDone = False
        ' -1 means no pivot lies near the level.
        nFindPivots = -1

        Do While n < nPivotCount And Not bDone
            ' Bounds are strict, so level 50 with cushion 1.5 accepts pivots only inside 48.5 to
            ' 51.5. At each index the high pivot is tested before the low, each only while it is
            ' within the lookback (the high and low at one index can be far apart in time).
            If afHighPivot(n) < fLevel + fCushion And afHighPivot(n) > fLevel - fCushion And anHighBar(n) >= nRec - nLookback Then
                nFindPivots = anHighBar(n)
                fFoundPivot = afHighPivot(n)
                bDone = True
            ElseIf afLowPivot(n) < fLevel + fCushion And afLowPivot(n) > fLevel - fCushion And anLowBar(n) >= nRec - nLookback Then
                nFindPivots = anLowBar(n)
                fFoundPivot = afLowPivot(n)
                bDone = True
            ElseIf anLowBar(n) < nRec - nLookback And anHighBar(n) < nRec - nLookback Then
                bDone = True
            End If
            n = n + 1
        Loop
    End Function
End Class
