''' <summary>
''' Runs a swing-pivot state machine one bar at a time. In an up swing (nPivotType &gt; 0) it tracks
''' the highest high and raises a stop target from the countback-low array; a down swing does the
''' mirror image with lows and the countback-high array. When the close crosses the target on a bar
''' with no new extreme, the finished pivot is pushed onto its history and the direction flips. All
''' ByRef state must be kept between calls, made once per bar in order.
''' </summary>
Public Class CDevPivots

    Friend Shared Function bCalculateGuppyPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, _
                ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, _
                ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, _
                ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
                ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, _
                ByRef bSignalOK As Boolean, _
                ByRef fTarget As Single, ByRef afCBL() As Single, ByRef afCBH() As Single) As Single

        ' Stays 0 unless the swing reverses on this bar.
        Dim fReturnValue As Single

        Dim nPoints As Integer
        Dim i As Integer

        ' Both histories are shifted using this length, so the high arrays must be at least as
        ' long.
        nPoints = afLowPivot.Length

        If nPivotType > 0 Then

            ' A new high wins, so the reversal test is skipped on that bar.
            If fHigh > fNewPivot Then

                fNewPivot = fHigh
                nNewPivotBar = nRec
                ' Max means the target never falls during an up swing.
                fTarget = System.Math.Max(fTarget, afCBL(nRec))

            Else
                If afMeasure(nRec) < fTarget Then
                    ' Index 0 becomes newest, and the oldest entry is dropped.
                    For i = nPoints - 1 To 1 Step -1
                        afHighPivot(i) = afHighPivot(i - 1)
                        anHighBar(i) = anHighBar(i - 1)
                    Next i

                    afHighPivot(0) = fNewPivot
                    anHighBar(0) = nNewPivotBar

                    nPivotType = -1
                    fNewPivot = fLow
                    nNewPivotBar = nRec
                    bSignalOK = True

                    ' Example: with target 10.5 and a close of 10.2, this returns 10.5 and the
                    ' target restarts at this bar's CBH.
                    fReturnValue = fTarget
                    fTarget = afCBH(nRec)
                Else
                    fTarget = System.Math.Max(fTarget, afCBL(nRec))
                End If
            End If

        ElseIf nPivotType < 0 Then

            If fLow < fNewPivot Then
                fNewPivot = fLow
                nNewPivotBar = nRec
                fTarget = System.Math.Min(fTarget, afCBH(nRec))
            Else
                If afMeasure(nRec) > fTarget Then
                    For i = nPoints - 1 To 1 Step -1
                        afLowPivot(i) = afLowPivot(i - 1)
                        anLowBar(i) = anLowBar(i - 1)
                    Next i

                    afLowPivot(0) = fNewPivot
                    anLowBar(0) = nNewPivotBar

                    nPivotType = 1
                    fNewPivot = fHigh
                    nNewPivotBar = nRec
                    bSignalOK = True

                    fReturnValue = fTarget
                    fTarget = afCBL(nRec)
                Else
                    fTarget = System.Math.Min(fTarget, afCBH(nRec))
                End If
            End If

        End If

        ' When nPivotType is 0, no state changes and 0 is returned.
        Return fReturnValue
    End Function '---CalculateGuppyPivots
End Class
