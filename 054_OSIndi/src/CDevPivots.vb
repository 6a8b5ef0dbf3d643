'======================================================================
Public Class CDevPivots
'----------------------------------------------------------------------

    Friend Shared Function bCalculatePivots(ByVal fHigh As Single, _
        ByVal fLow As Single, ByVal fClose As Single, _
        ByRef afMeasure() As Single, ByVal nRec As Integer, _
        ByRef nPivotType As Integer, ByRef fNewPivot As Single, _
        ByRef nNewPivotBar As Integer, _
        ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, _
        ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, _
        ByRef bSignalOK As Boolean, ByRef fTarget As Single, _
        ByRef afCBL() As Single, ByRef afCBH() As Single) As Single
        ' Advances a swing-pivot state machine by one bar, nRec. A positive nPivotType tracks a
        ' rising swing whose candidate high is fNewPivot; a negative one tracks a falling swing.
        ' fTarget trails behind the candidate using the countback arrays afCBL and afCBH. When
        ' afMeasure at nRec crosses fTarget, the candidate is confirmed as a pivot and the
        ' function returns the crossed target; otherwise it returns 0. Callers keep the ByRef
        ' state between bars.
        Dim nNumPivots, I As Integer
        Dim bNewSignal As Boolean = False
        Dim fPrevTarget As Single

        ' The length of the low-pivot list also drives the shift in the high-pivot branch, so
        ' afHighPivot and anHighBar must be at least that long.
        nNumPivots = afLowPivot.Length

        ' An nPivotType of 0 matches neither branch, so the function returns 0 and changes no
        ' state.
        If nPivotType > 0 Then
            If fHigh > fNewPivot Then

                'BuildUp
                fNewPivot = fHigh
                nNewPivotBar = nRec
                ' The target only ratchets upward while the swing extends. Example: candidate 10,
                ' target 8, fHigh 11 and afCBL(nRec) 8.5 give candidate 11, target 8.5 and a
                ' return of 0.
                fTarget = Math.Max(fTarget, afCBL(nRec))

                bCalculatePivots = 0
                Exit Function

            ElseIf afMeasure(nRec) < fTarget Then

                'Record new High Pivot
                'Move High Pivots down the list
                For I = nNumPivots - 1 To 1 Step -1
                    ' Shifting from the end toward the front avoids overwriting values before they
                    ' are copied, and drops the oldest pivot. Index 0 always holds the most recent
                    ' pivot.
                    afHighPivot(I) = afHighPivot(I - 1)
                    anHighBar(I) = anHighBar(I - 1)
                Next I

                'Enter High Pivot in the list
                afHighPivot(0) = fNewPivot
                anHighBar(0) = nNewPivotBar

                'Reset Variables
                nPivotType = -1
                ' The bar that confirmed the high starts the new falling swing, with its low as
                ' the first candidate.
                fNewPivot = fLow
                nNewPivotBar = nRec
                ' bSignalOK is only ever set True here; clearing it is left to the caller.
                bSignalOK = True

                fPrevTarget = fTarget
                fTarget = afCBH(nRec)

                ' Continuing the example, a later bar with afMeasure 8.2 below target 8.5 records
                ' pivot 11, flips to a falling swing and returns 8.5.
                bCalculatePivots = fPrevTarget
                Exit Function

            Else

                ' The candidate did not extend and the target was not broken, so only the trailing
                ' target moves.
                fTarget = Math.Max(fTarget, afCBL(nRec))

                bCalculatePivots = 0
                Exit Function

            End If

        ElseIf nPivotType < 0 Then
            If fLow < fNewPivot Then

                fNewPivot = fLow
                nNewPivotBar = nRec
                ' Mirror of the rising case: the target only ratchets downward, toward the falling
                ' candidate.
                fTarget = Math.Min(fTarget, afCBH(nRec))

                bCalculatePivots = 0
                Exit Function

            ElseIf afMeasure(nRec) > fTarget Then

                'Record new Low Pivot
                'Move Low Pivots down the list
                For I = nNumPivots - 1 To 1 Step -1
                    afLowPivot(I) = afLowPivot(I - 1)
                    anLowBar(I) = anLowBar(I - 1)
                Next I

                'Enter Low Pivot in the list
                afLowPivot(0) = fNewPivot
                anLowBar(0) = nNewPivotBar

                'Reset Variables
                nPivotType = 1
                fNewPivot = fHigh
                nNewPivotBar = nRec
                bSignalOK = True

                fPrevTarget = fTarget
                fTarget = afCBL(nRec)

                bCalculatePivots = fPrevTarget
                Exit Function

            Else

                ' Neither a new low nor a break above the target, so only the target tightens.
                fTarget = Math.Min(fTarget, afCBH(nRec))

                bCalculatePivots = 0
                Exit Function

            End If

        End If

    End Function
    'Calculate Countback
    Friend Shared Function CalculateCountback(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afValues() As Single, ByVal nPeriods As Integer, ByVal bHigh As Boolean, ByRef afGuppyCBL() As Single) As Boolean

        ' Fills afGuppyCBL from nStartRec to nEndRec with a countback level. For each bar it keeps
        ' a chain of values reaching back in time, where each value is more extreme than the one
        ' before (higher when bHigh is True). The level is the nPeriods-th chain entry, or the
        ' last entry if the chain is shorter. afValues and afGuppyCBL must cover nEndRec. When
        ' nNumRec is 0 or less, only nStartRec is written.
        Dim nEndRec As Integer = nStartRec + nNumRec - 1
        Dim afCBSortedValues() As Single
        Dim anCBIndex() As Integer
        Dim nArraySize, nCBNumber As Integer
        Dim nPoint, nBar, nOldBar, nSlot, nPrevBar As Integer

        ' On these invalid inputs, False is returned and afGuppyCBL is not touched.
        If nStartRec < 0 Then
            CalculateCountback = False
        ElseIf nPeriods < 1 Then
            CalculateCountback = False
        ElseIf afValues Is Nothing OrElse afValues.Length = 0 Then
            CalculateCountback = False
        Else

            'Initialize Arrays
            ReDim afCBSortedValues(2 * nPeriods)
            ' With upper bound 2*nPeriods, the arrays hold 2*nPeriods+1 entries. The seeding loop
            ' cannot fill them, since it stops at nPeriods.
            ReDim anCBIndex(2 * nPeriods)

            'Initialize array index to the first bar in the range
            afCBSortedValues(0) = afValues(nStartRec)
            anCBIndex(0) = nStartRec
            nCBNumber = 1   'Number of Values in the Array
            nArraySize = 1

            ' Walks backward from nStartRec to bar 0, appending each value that beats the chain's
            ' last entry. At nBar 0 the start bar is compared with itself and skipped. Example
            ' with nPeriods 3 and bHigh: values 5, 4, 6, 5, 7 going back give the chain 5, 6, 7.
            For nBar = 0 To nStartRec
                If IIf(bHigh, afValues(nStartRec - nBar) > afCBSortedValues(nCBNumber - 1), afValues(nStartRec - nBar) < afCBSortedValues(nCBNumber - 1)) Then
                    afCBSortedValues(nCBNumber) = afValues(nStartRec - nBar)
                    anCBIndex(nCBNumber) = nStartRec - nBar
                    nArraySize = nArraySize + 1
                    nCBNumber = nCBNumber + 1
                    ' Stops once nPeriods entries exist; a deeper chain is not needed for the
                    ' level.
                    If (nCBNumber = nPeriods) OrElse (nCBNumber > 2 * nPeriods) Then
                        Exit For
                    End If
                End If
            Next

            nPoint = Math.Min(nArraySize, nPeriods)
            If nPoint > 0 Then
                afGuppyCBL(nStartRec) = afCBSortedValues(nPoint - 1)
            End If
            '-----------------------------------

            For nBar = nStartRec + 1 To nEndRec

                If IIf(bHigh, afValues(nBar) < afCBSortedValues(0), afValues(nBar) > afCBSortedValues(0)) Then

                    'New Highest High - Add to the Top
                    nArraySize = nArraySize + 1
                    'Shift the index array
                    If nArraySize > afCBSortedValues.Length Then
                        ' Grows both arrays together with spare room, because this branch can
                        ' lengthen the chain past nPeriods without limit.
                        ReDim Preserve afCBSortedValues(nArraySize + 10)
                        ReDim Preserve anCBIndex(nArraySize + 10)
                    End If

                    ' Shifts from the top index downward so no entry is overwritten before it
                    ' moves. The chain ends up one longer, with the new bar in front.
                    For nPoint = 1 To nArraySize - 1
                        afCBSortedValues(nArraySize - nPoint) = afCBSortedValues(nArraySize - nPoint - 1)
                        anCBIndex(nArraySize - nPoint) = anCBIndex(nArraySize - nPoint - 1)
                    Next


                    afCBSortedValues(0) = afValues(nBar)
                    anCBIndex(0) = nBar

                Else

                    'Not Highest High
                    'Look through all values but we only need check the previous high to see if new one goes before this. Then will need to sort after counted.
                    'This is either top or in the list here
                    For nPoint = 1 To nArraySize - 1
                        ' Finds the first entry that is strictly more extreme than the new value.
                        ' If none is found, nPoint ends at nArraySize.
                        If IIf(bHigh, afValues(nBar) < afCBSortedValues(nPoint), afValues(nBar) > afCBSortedValues(nPoint)) Then
                            Exit For
                        End If
                    Next

                    ' The new bar replaces the front. Entries 1 to nPoint-1 are no more extreme
                    ' than it, so they drop out of the chain.
                    afCBSortedValues(0) = afValues(nBar)
                    anCBIndex(0) = nBar

                    'Shift the index array
                    Dim nIndex As Integer = 1
                    ' Copies the surviving tail forward so it starts at slot 1; nIndex counts the
                    ' entries kept. Example: chain 4,5,6,7 with new value 5.5 gives nPoint 2 and
                    ' leaves 5.5,6,7.
                    For nSlot = 1 To nArraySize - nPoint
                        afCBSortedValues(nSlot) = afCBSortedValues(nPoint + nSlot - 1)
                        anCBIndex(nSlot) = anCBIndex(nPoint + nSlot - 1)
                        nIndex = nIndex + 1
                    Next nSlot

                    ' If the tail is now shorter than nPeriods, the chain is extended by scanning
                    ' earlier bars. The scan starts from the bar before the last entry.
                    For nSlot = nArraySize - nPoint + 1 To nPeriods - 1
                        'Find the previous bar index in the array
                        nOldBar = anCBIndex(nSlot - 1) - 1
                        For nPrevBar = nOldBar To 0 Step -1
                            If IIf(bHigh, afValues(nPrevBar) > afCBSortedValues(nSlot - 1), afValues(nPrevBar) < afCBSortedValues(nSlot - 1)) Then
                                afCBSortedValues(nSlot) = afValues(nPrevBar)
                                anCBIndex(nSlot) = nPrevBar
                                nIndex = nIndex + 1
                                Exit For
                            End If
                        Next nPrevBar
                        ' When the scan runs past bar 0, nPrevBar ends at -1 and no earlier bars
                        ' exist, so extension stops.
                        If nPrevBar < 0 Then Exit For
                    Next nSlot

                    nArraySize = nIndex

                End If

                ' Continuing the example with nPeriods 3, the chain 5.5,6,7 yields a level of 7
                ' for this bar.
                nPoint = Math.Min(nPeriods, nArraySize)
                If nPoint > 0 Then
                    afGuppyCBL(nBar) = afCBSortedValues(nPoint - 1)
                End If
            Next

            CalculateCountback = True
        End If '--- Else ---

    End Function

End Class
