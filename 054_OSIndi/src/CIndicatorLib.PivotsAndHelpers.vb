Option Strict Off
Option Explicit On

Imports EldeLin

Partial Public Class CIndicatorLib
	Inherits EldeLin.CIndicatorLibBase
	
	' ---- CONSTANTS ----
	
	' ---- Variables ----
	
	
	' Name: indInitializeWTPivots
	' Input:
	' afHigh - array of highs
	' afLow - array of lows
	' afClose - array of closes
	' nStart - index of the starting bar of the positions
	' nPivotType - type of pivot
	Public Overrides Function indInitializeWTPivots(ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean, ByVal PivotCount As Integer, ByVal nStart As Integer) As Boolean
		
		' Initializes a new pivot detecting system
		Dim nPivotIndex As Integer
		
		' Sets up the state that indWTPivots and indPercentPivots then update bar by bar. Slot 0
		' of each pivot array is the most recent pivot.
		Dim sMsg As String = String.Empty
		Try
			' Initialize Pivots to latest high/low
			For nPivotIndex = 1 To PivotCount - 1
				' Slots 1 and up all start at the close of nStart. Slot 0 is set below, on only
				' one side.
				afHighPivot(nPivotIndex) = afClose(nStart)
				afLowPivot(nPivotIndex) = afClose(nStart)
				anLowBar(nPivotIndex) = nStart
				anHighBar(nPivotIndex) = nStart
			Next nPivotIndex
			
			' Initialize new pivots based on latest bar and whether it made a new high or new low relative to the prior bar.
			If afHigh(nStart) > afHigh(nStart - 1) Then
				' The test above reads nStart - 1, so nStart must be at least 1. A higher high
				' means a swing high is being tracked: this bar's low becomes the latest low pivot
				' and its high the candidate.
				nPivotType = 1
				anLowBar(0) = nStart
				afLowPivot(0) = afLow(nStart)
				fNewPivot = afHigh(nStart)
				nNewPivotBar = nStart
			Else
				' Equal or lower highs also land here, so a swing low is tracked from this bar's
				' low.
				nPivotType = - 1
				anHighBar(0) = nStart
				afHighPivot(0) = afHigh(nStart)
				fNewPivot = afLow(nStart)
				nNewPivotBar = nStart
			End If
			bSignalOK = False
			
			' Exceptions accepted by the filter are logged and the function then returns False.
			' Exceptions the filter rejects propagate to the caller.
			Return True
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	' Name: indWTPivots
	' Input:
	' fHigh - high price
	' fLow - low price
	' fClose - close price
	' afMeasure - measurement used to find pivots.  Generally a specific price such as High/Low or Close.  Could also be the High-Low.
	' nRec - the current record
	' Output:
	' nPivotType - 1=pivot high, -1=pivot low
	' fNewPivot - price of the newly confirmed pivot
	' nNewPivotBar - the bar in which the new pivot occured.
	' anLowBar - an array of low bars ordered from most recent to oldest
	' afLowPivot - an array of low pivot prices ordered from most recent to oldest.
	' anHighBar - an array of high bars ordered from most recent to oldest
	' afHighPivot - an array of high pivot prices ordered from most recent to oldest.
	' bSignalOK - colored in signal areas when true.
	' afATR - the average true range
	Public Overrides Function indWTPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean, ByRef afATR() As Single) As Boolean
		Dim nPivotCount As Integer
		Dim nIndex As Integer
		Dim lStart As Integer
		Dim fReversal As Single
		
		Dim sMsg As String = String.Empty
		Try
			' Pivots object needs to have at minimum 7 points
			nPivotCount = afLowPivot.Length
			' The reversal distance is in price units, e.g. fPivotSense 2 and an ATR of 1.5 give
			' 3.0.
			fReversal = fPivotSense * afATR(nRec)
			' Check for a swing high
			If nPivotType > 0 Then
				' A higher high only moves the candidate forward. A reversal is tested only on
				' bars that do not extend it.
				If fHigh > fNewPivot Then
					fNewPivot = fHigh
					nNewPivotBar = nRec
				Else
					' Declare the new low pivot and adjust the high and low pivot arrays if the measure is
					' x significant away in terms of dollars from the new pivot high
					If afMeasure(nRec) < (afMeasure(nNewPivotBar) - fReversal) Then
						' Shifts the history one slot older and drops the oldest entry. The loop
						' runs from the end so each slot is copied before it is overwritten.
						For nIndex = (nPivotCount - 1) To 1 Step  - 1
							afHighPivot(nIndex) = afHighPivot(nIndex - 1)
							aNHighBar(nIndex) = aNHighBar(nIndex - 1)
						Next nIndex
						' The confirmed high goes into slot 0. The low of the reversing bar
						' becomes the new candidate.
						afHighPivot(0) = fNewPivot
						aNHighBar(0) = nNewPivotBar
						nPivotType = - 1
						fNewPivot = fLow
						nNewPivotBar = nRec
						' This function only ever sets the flag to True. Clearing it is left to
						' the caller.
						bSignalOK = True
					End If
				End If
			ElseIf nPivotType < 0 Then 
				If fLow < fNewPivot Then
					fNewPivot = fLow
					nNewPivotBar = nRec
				Else
					' Declare the new low pivot and adjust the high and low pivot arrays if only if the measure is
					' x% significant away in terms of dollars from the new pivot low
					If afMeasure(nRec) > (afMeasure(nNewPivotBar) + fReversal) Then
						For nIndex = (nPivotCount - 1) To 1 Step  - 1
							afLowPivot(nIndex) = afLowPivot(nIndex - 1)
							anLowBar(nIndex) = anLowBar(nIndex - 1)
						Next nIndex
						afLowPivot(0) = fNewPivot
						anLowBar(0) = nNewPivotBar
						nPivotType = 1
						fNewPivot = fHigh
						nNewPivotBar = nRec
						bSignalOK = True
					End If
				End If
			End If
			
			' ONly allow a signal if the pivot actually forms.
			If (anLowBar(nPivotCount - 1) <> anLowBar(nPivotCount - 2)) And (aNHighBar(nPivotCount - 1) <> aNHighBar(nPivotCount - 2)) Then
				' Returns True only once the two oldest slots hold different bars for both lows
				' and highs. Otherwise the default False is returned, and a zero nPivotType
				' changes no state.
				indWTPivots = True
			End If
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Public Overrides Function indPercentPivots(ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByRef afMeasure() As Single, ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByVal fPivotSense As Single, ByRef bSignalOK As Boolean) As Boolean
		Dim nPivotCount As Integer
		Dim nIndex As Integer
		Dim lStart As Integer
		Dim fReversal As Single
		
		Dim sMsg As String = String.Empty
		Try
			' Pivots object needs to have at minimum 7 points
			nPivotCount = afLowPivot.Length
			' The reversal distance is a percentage of the current measure, e.g. 5 and a measure
			' of 40 give 2.0. The rest matches indWTPivots.
			fReversal = (fPivotSense / 100) * afMeasure(nRec)
			' Check for a swing high
			If nPivotType > 0 Then
				If fHigh > fNewPivot Then
					fNewPivot = fHigh
					nNewPivotBar = nRec
				Else
					' Declare the new low pivot and adjust the high and low pivot arrays if the measure is
					' x% significant away from the new pivot high
					If afMeasure(nRec) < (afMeasure(nNewPivotBar) - fReversal) Then
						For nIndex = (nPivotCount - 1) To 1 Step  - 1
							afHighPivot(nIndex) = afHighPivot(nIndex - 1)
							aNHighBar(nIndex) = aNHighBar(nIndex - 1)
						Next nIndex
						afHighPivot(0) = fNewPivot
						aNHighBar(0) = nNewPivotBar
						nPivotType = - 1
						fNewPivot = fLow
						nNewPivotBar = nRec
						bSignalOK = True
					End If
				End If
			ElseIf nPivotType < 0 Then 
				If fLow < fNewPivot Then
					fNewPivot = fLow
					nNewPivotBar = nRec
				Else
					' Declare the new low pivot and adjust the high and low pivot arrays if only if the measure is
					' x% significant away from the new pivot low
					If afMeasure(nRec) > (afMeasure(nNewPivotBar) + fReversal) Then
						For nIndex = (nPivotCount - 1) To 1 Step  - 1
							afLowPivot(nIndex) = afLowPivot(nIndex - 1)
							anLowBar(nIndex) = anLowBar(nIndex - 1)
						Next nIndex
						afLowPivot(0) = fNewPivot
						anLowBar(0) = nNewPivotBar
						nPivotType = 1
						fNewPivot = fHigh
						nNewPivotBar = nRec
						bSignalOK = True
					End If
				End If
			End If
			
			' ONly allow a signal if the pivot actually forms.
			If (anLowBar(nPivotCount - 1) <> anLowBar(nPivotCount - 2)) And (aNHighBar(nPivotCount - 1) <> aNHighBar(nPivotCount - 2)) Then
				indPercentPivots = True
			End If
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Public Overrides Function indCalculateMoneyFlow(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afData() As Single, ByRef afVolume() As Single, ByVal nPeriods As Integer, ByRef afValues() As Single) As Boolean
		Dim prdData() As Single
		Dim prdTraded() As Single
		Dim alPoint As Integer
		Dim dblK As Double
		Dim dblSum As Double
		Dim dblMultiplier() As Double
		
		' ---- ERROR HANDLER ----
		Dim sMsg As String = String.Empty
		Try
			' Initialize
			ReDim dblMultiplier(lNumRec - 1)
			' Both operands are converted to Double, so nPeriods = 0 yields Infinity rather than
			' an exception. The check below then returns False.
			dblK = 1 / nPeriods
			dblSum = 0
			
			' At least nPeriods + 1 records are needed, so the window can slide at least once.
			If lNumRec < nPeriods + 1 Then
				indCalculateMoneyFlow = False
				Exit Function
			End If
			
			If nPeriods <= 0 Then
				indCalculateMoneyFlow = False
				Exit Function
			End If
			
			' Array assignment copies the reference only, so these names alias the caller's
			' arrays.
			prdData = afData
			prdTraded = afVolume
			ReDim afValues(lNumRec - 1)
			
			For alPoint = 0 To lNumRec - 1
				dblMultiplier(alPoint) = (prdData(alPoint) * prdTraded(alPoint))
				' Each value is stored before the current bar is added. So afValues(i) covers bars
				' i - nPeriods to i - 1, and afValues(0) is 0. For example, nPeriods 2 with
				' products 10, 20, 30 gives 0, 5, 15.
				afValues(alPoint) = dblSum
				If (alPoint < nPeriods) Then
					' During the first nPeriods bars the sum is still divided by nPeriods, so
					' those values are partial.
					dblSum = dblSum + (dblMultiplier(alPoint) * dblK)
				Else
					' Drops the product that has just left the window of nPeriods bars.
					dblSum = dblSum + (dblMultiplier(alPoint) * dblK) - (dblMultiplier(alPoint - nPeriods) * dblK)
				End If
			Next 
			
			indCalculateMoneyFlow = True
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Public Overrides Function indGuppyCBL(ByVal nPeriods As Integer, ByVal afClose() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nNumRec As Integer, ByRef afIndicator() As Single, ByRef anPivotRec() As Integer, ByRef anPivotDir() As Integer) As Boolean
		Dim nRec As Integer
		Dim nIndex As Integer
		Dim nPossiblePeriods As Integer
		Dim nLastPivot As Integer
		Dim fTempPivot As Single
		Dim nWTPivotsCount As Integer
		Dim nWTPivotDirection As Integer
		Dim fWTPivotStrength As Single
		Dim fTempWTPivotStrength As Single
		Dim nTempWTPivotDirection As Integer
		Dim aFWTHigh() As Single
		Dim aFWTLow() As Single
		Dim anLowBar() As Integer
		Dim aFLowPivot() As Single
		Dim aNHighBar() As Integer
		Dim aFHighPivot() As Single
		Dim aFWTHighRef() As Single
		Dim aFWTLowRef() As Single
		Dim bPivotFound As Boolean
		Dim nWTChkPeriod As Integer
		Dim anSuper() As Integer
		Dim nNewPivotBar As Integer
		Dim fNewPivot As Single
		Dim bSignalOK As Boolean
		Dim nTempBarNumber As Integer
		
		' ---- ERROR HANDLER ----
		Dim sMsg As String = String.Empty
		Try
			' ReDim(3) gives four elements, indices 0 to 3.
			nWTPivotsCount = 3
			ReDim anLowBar(nWTPivotsCount)
			ReDim aNHighBar(nWTPivotsCount)
			ReDim aFWTHigh(nNumRec - 1)
			ReDim aFWTLow(nNumRec - 1)
			ReDim aFLowPivot(nWTPivotsCount)
			ReDim aFHighPivot(nWTPivotsCount)
			' Processing starts at bar 21, so more than 21 records are required.
			nPossiblePeriods = 21
			
			If nPossiblePeriods >= nNumRec Then
				indGuppyCBL = False
				Exit Function
			End If
			
			' Zero passes this test but is rejected by CalculateCountback, which requires at least
			' 1.
			If nPeriods < 0 Then
				indGuppyCBL = False
				Exit Function
			End If
			
			' Initialize the indicator array.
			ReDim afIndicator(nNumRec - 1)
			ReDim anPivotRec(nNumRec - 1)
			ReDim anPivotDir(nNumRec - 1)
			
			Dim nWTHistPivotsPerLeg As Integer
			Dim nSuperCount As Integer
			Dim nIndPrevPivotRec() As Integer
			ReDim nIndPrevPivotRec(nNumRec - 1)
			If Not CalculateCountback(0, nNumRec, afHigh, nPeriods, True, aFWTHigh) Then
				indGuppyCBL = False
				Exit Function
			End If
			If Not CalculateCountback(0, nNumRec, afLow, nPeriods, False, aFWTLow) Then
				indGuppyCBL = False
				Exit Function
			End If
			' Keep no more than 4 records in the history per leg
			nWTHistPivotsPerLeg = nPeriods - 1
			' Clamped to 0 to 3 so that it indexes within the four-element history arrays. IIf
			' below evaluates both arrays, so both must hold this index.
			If nWTHistPivotsPerLeg > 3 Then
				nWTHistPivotsPerLeg = 3
			End If
			If nWTHistPivotsPerLeg < 0 Then
				nWTHistPivotsPerLeg = 0
			End If
			' Pivot state starts at bar nPossiblePeriods, the same bar the loop starts on. The
			' return value is not checked.
			indInitializeWTPivots(afHigh, afLow, afClose, nWTPivotDirection, fTempPivot, nTempBarNumber, anLowBar, aFLowPivot, aNHighBar, aFHighPivot, bSignalOK, nWTPivotsCount, nPossiblePeriods)
			For nRec = nPossiblePeriods To nNumRec - 1
				' Calculate the pivots.
				fTempWTPivotStrength = fWTPivotStrength
				nTempWTPivotDirection = nWTPivotDirection
				bPivotFound = CDevPivots.bCalculatePivots(afHigh(nRec), afLow(nRec), afClose(nRec), afClose, nRec, nWTPivotDirection, fTempPivot, nTempBarNumber, anLowBar, aFLowPivot, aNHighBar, aFHighPivot, bSignalOK, fWTPivotStrength, aFWTLow, aFWTHigh)
				
				' Since the value will always step into the next bar, store this value with the appropriate index.
				' This will cause the value to change for the current bar even though the value has not stepped yet.
				afIndicator(nRec) = fWTPivotStrength
				anPivotRec(nRec) = nRec
				' This will keep the value from stepping if no new pivot
				If (nTempWTPivotDirection <> nWTPivotDirection) Then
					' When the direction changes on this bar, the previous strength is kept, so
					' the step shows on the following bar.
					afIndicator(nRec) = fTempWTPivotStrength
				End If
				
				' Searches back for the latest bar whose low (rising) or high (falling) equals the
				' strength exactly. If none matches, the record stays nRec.
				For nIndex = nRec To 0 Step  - 1
					If IIf(nWTPivotDirection > 0, afLow(nIndex) = fWTPivotStrength, afHigh(nIndex) = fWTPivotStrength) Then
						anPivotRec(nRec) = nIndex
						Exit For
					End If
				Next nIndex
				anPivotDir(nRec) = nWTPivotDirection
				
				nIndPrevPivotRec(nRec) = IIf(nWTPivotDirection > 0, anLowBar(nWTHistPivotsPerLeg), aNHighBar(nWTHistPivotsPerLeg))
				
			Next nRec
			
			indGuppyCBL = True
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Friend Shared Function CalculateCountback(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afValues() As Single, ByVal nPeriods As Integer, ByVal bHigh As Boolean, ByRef afGuppyCBL() As Single) As Boolean
		' ------------------------------------------------------------------------------
		' PURPOSE: This function will calculate the countback for an array of data.
		'
		' INPUTS:  nStartRec - the first record for which to perform the calculation.
		'          nNumRec - indicates the number of records to calculate.
		'          aValues - the time series data for the calculation.  Should have data starting at
		'              record index zero and continuing to at least nStartRec + nNumRec.
		'          nPeriods - the number of periods used in calculating the countback.
		'          bHigh - indicates whether the countback calculates off the highest highs (True) or
		'               lowest lows (False)
		' RETURNS: An array of countback values at indices nStartRec to nStartRec + nNumRec - 1.
		' ------------------------------------------------------------------------------
		
		Const nCOUNTBACK_GROW_PERIODS As Integer = 10
		
		Dim nRec As Integer
		' Tracks the counting index from the current bar to the previous bar )
		Dim nIndex As Integer
		Dim nNewIndex As Integer
		Dim nSuperIndex As Integer
		Dim nOldIndex As Integer
		Dim nEndRec As Integer
		Dim nCount As Integer
		Dim anSuper() As Integer
		Dim nPeakValleyCtr As Integer
		Dim nSwingCount As Integer
		Dim anCtrIndx() As Integer
		Dim afCountPV() As Single
		Dim nGrowStartIdx As Integer
		Dim nGrowEndIdx As Integer
		Dim afLastPVTemp() As Single
		Dim anLastPVIndxTemp() As Integer
		Dim nInsertIndex As Integer
		
		
		' nEndRec is reused below as the position of the countback within the list.
		nEndRec = nStartRec + nNumRec - 1
		If nStartRec < 0 Then Return False
		If nPeriods < 1 Then Return False
		If Not (Not afValues Is Nothing) Then Return False
		If afValues.Length = 0 Then Return False
		
		' Resize the Countback value arrays.
		ReDim afLastPVTemp(2 * nPeriods)
		ReDim anLastPVIndxTemp(2 * nPeriods)
		
		' Calculate the countback
		afLastPVTemp(0) = afValues(nStartRec)
		nCount = 1
		nSwingCount = 1
		' Scans back from nStartRec to record 0, keeping each value beyond the last one kept. With
		' nStartRec 0 the single pass compares the value with itself and keeps nothing.
		For nNewIndex = 0 To nStartRec
			If (IIf(bHigh, afValues(nStartRec - nNewIndex) > afLastPVTemp(nCount - 1), afValues(nStartRec - nNewIndex) < afLastPVTemp(nCount - 1))) Then
				afLastPVTemp(nCount) = afValues(nStartRec - nNewIndex)
				anLastPVIndxTemp(nCount) = nStartRec - nNewIndex
				nSwingCount = nSwingCount + 1
				nCount = nCount + 1
				If (nCount = nPeriods OrElse nCount > 2 * nPeriods) Then Exit For
			End If
		Next 
		' The countback is the entry nPeriods - 1 back, or the furthest entry if fewer exist. For
		' example, nPeriods 3 with highs 10, 12, 15 gives 15.
		nEndRec = Math.Min(nSwingCount, nPeriods)
		If (nEndRec > 0) Then afGuppyCBL(nStartRec) = afLastPVTemp(nEndRec - 1)
		For nRec = nStartRec + 1 To nStartRec + nNumRec - 1
			' A value beyond slot 0 in the opposite direction (lower for highs) is pushed in front
			' of the whole list.
			If (IIf(bHigh, afValues(nRec) < afLastPVTemp(0), afValues(nRec) > afLastPVTemp(0))) Then
				nSwingCount = nSwingCount + 1
				' If the swing count is higher than lastPVTemp then expand the lastPVTemp array and
				' the anLastPVIndxTemp array.
				If (nSwingCount > afLastPVTemp.Length) Then
					' Grows both arrays together so the shift below has room. The extra ten slots
					' cut down how often this happens.
					ReDim Preserve afLastPVTemp(nSwingCount + nCOUNTBACK_GROW_PERIODS), anLastPVIndxTemp(nSwingCount + nCOUNTBACK_GROW_PERIODS)
				End If
				
				' Shifts from the back so no entry is overwritten before it is copied.
				For nIndex = 1 To nSwingCount - 1
					afLastPVTemp(nSwingCount - nIndex) = afLastPVTemp(nSwingCount - nIndex - 1)
					anLastPVIndxTemp(nSwingCount - nIndex) = anLastPVIndxTemp(nSwingCount - nIndex - 1)
				Next 
				afLastPVTemp(0) = afValues(nRec)
				anLastPVIndxTemp(0) = nRec
			Else
				' No if clause so need to determine where new pivot fits into record of old ones
				For nInsertIndex = 1 To nSwingCount - 1
					If (IIf(bHigh, afValues(nRec) < afLastPVTemp(nInsertIndex), afValues(nRec) > afLastPVTemp(nInsertIndex))) Then
						Exit For
					End If
				Next 
				
				' Shift all records back and drop last one.  specialized inserted element.
				afLastPVTemp(0) = afValues(nRec)
				anLastPVIndxTemp(0) = nRec
				nNewIndex = 1
				' Keeps the entries from nInsertIndex onward, moved up to follow the new slot 0.
				For nIndex = 1 To nSwingCount - nInsertIndex
					afLastPVTemp(nIndex) = afLastPVTemp(nInsertIndex + nIndex - 1)
					anLastPVIndxTemp(nIndex) = anLastPVIndxTemp(nInsertIndex + nIndex - 1)
					nNewIndex = nNewIndex + 1
				Next 
				' Update the remaining indices so they can be so-called inchworm indices.  Only their direct
				' parent index is employed.
				For nIndex = nSwingCount - nInsertIndex + 1 To nPeriods - 1
					nOldIndex = anLastPVIndxTemp(nIndex - 1) - 1
					For nSuperIndex = nOldIndex To 0 Step  - 1
						If (IIf(bHigh, afValues(nSuperIndex) > afLastPVTemp(nIndex - 1), afValues(nSuperIndex) < afLastPVTemp(nIndex - 1))) Then
							afLastPVTemp(nIndex) = afValues(nSuperIndex)
							anLastPVIndxTemp(nIndex) = nSuperIndex
							nNewIndex = nNewIndex + 1
							Exit For
						End If
					Next 
					If nNewIndex <= nIndex Then Exit For
				Next 
				' The swing count becomes the number of slots actually filled.
				nSwingCount = nNewIndex
			End If
			nEndRec = Math.Min(nPeriods, nSwingCount)
			If (nEndRec > 0) Then afGuppyCBL(nRec) = afLastPVTemp(nEndRec - 1)
		Next 
		
		
		Return True
	End Function
	
	Public Overrides Function indR2VRatio(ByVal oDP As EldeLin.CNSDPBase, ByVal nPeriods As Integer, ByRef afR2V() As Single) As Boolean
		Dim lNumRec As Integer
		Dim prdDate() As Date
		Dim prdHigh() As Single
		Dim prdLow() As Single
		Dim prdV() As Single
		Dim prdR() As Single
		Dim prdHH() As Single
		Dim prdLL() As Single
		Dim alPoint As Integer
		
		Dim sMsg As String = String.Empty
		Try
			' lNumRec is the last index, not a count, so the arrays below have NumRec elements.
			lNumRec = oDP.NumRec - 1
			prdDate = oDP.ArrDate()
			prdHigh = oDP.ArrHigh()
			prdLow = oDP.ArrLow()
			ReDim prdV(lNumRec)
			ReDim prdR(lNumRec)
			ReDim prdHH(lNumRec)
			ReDim prdLL(lNumRec)
			ReDim afR2V(lNumRec)
			
			' Find Range High and Low
			If Not indHighestHigh(0, lNumRec + 1, prdHigh, nPeriods, prdHH) Then
				indR2VRatio = False
				Exit Function
			End If
			If Not indLowestLow(0, lNumRec + 1, prdLow, nPeriods, prdLL) Then
				indR2VRatio = False
				Exit Function
			End If
			
			' Find Volatility
			For alPoint = 0 To lNumRec
				' Volatility here is the bar's range, high minus low.
				prdV(alPoint) = prdHigh(alPoint) - prdLow(alPoint)
			Next 
			
			' Average Volatility
			If Not indSimpleMovAvg(0, lNumRec + 1, prdV, nPeriods, prdR) Then
				indR2VRatio = False
				Exit Function
			End If
			
			' Find R2V
			For alPoint = 1 To lNumRec
				' Bar 0 is skipped, and a zero average range is skipped too. Both leave 0.
				If prdR(alPoint) <> 0 Then
					' For example, a highest high of 110, a lowest low of 100 and an average range
					' of 2.5 give 4.0.
					afR2V(alPoint) = (prdHH(alPoint) - prdLL(alPoint)) / prdR(alPoint)
				End If
			Next 
			
			indR2VRatio = True
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Public Overrides ReadOnly Property CustomerNumber() As Integer
		Get
			
			
			Dim sMsg As String = String.Empty
			Try
				If Not mbCustNumSet Then
					Dim oSec As New CSecurity
					mnCustNum = oSec.CustomerNumber
					mbCustNumSet = True
				End If
				
				CustomerNumber = mnCustNum
				
				' ---- ERROR HANDLER ----
			Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
				modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
				
			End Try
		End Get
	End Property
	
	Public Shared Function GetCloseArrays(ByVal oDP As EldeLin.COTDPBase, ByVal oReferenceSymbol As EldeLin.COTDPBase, ByRef afReferenceClose() As Single, ByRef nOffset As Integer, ByRef nNumRec As Integer) As Boolean
		' ------------------------------------------------------------------------------
		' PURPOSE: This function will line up close data for two data objects.
		'   overlap in their date ranges, and align the data based on date so that
		'   return result has the two arrays that align based on date.  If the
		'   dates do not have any overlap then a false value is returned.
		' INPUTS:
		'   oDP -- Data object that a cross symbol will be calculated  on.
		'   oReferenceSymbol - Data object used for cross calculations
		'   afReferenceClose - Close data for the referene symbol.
		'   nOffset - the record into the lead data object's date at which to start the
		'       calc.  Counts form zero.
		'   nNumRec - The number of records for which to perform the calc.
		' RETURNS: the success of the function.  True - arrays were properly set.  False -
		'   an error occured.
		' MODIFIED: 09/25/2008
		' ------------------------------------------------------------------------------
		' --- CODE ----
		
		Dim nRec As Integer
		Dim nLeadRec As Integer
		Dim dtFirstDate As Date
		Dim dtLastDate As Date
		
		Dim sMsg As String = String.Empty
		Try
			' Dimension the arrays
			ReDim afReferenceClose(oDP.NumRec - 1)
			
			If Not FindOverlappingDateRange(oDP.ArrDate(), oDP.NumRec, oReferenceSymbol.ArrDate, oReferenceSymbol.NumRec, dtFirstDate, dtLastDate) Then
				GetCloseArrays = False
				Exit Function
			End If
			' nOffset is the lead record at the first overlapping date.
			nOffset = oDP.FindRecordByDate(dtFirstDate)
			
			For nRec = 0 To nNumRec - 1
				' And evaluates both sides. Both are plain date reads.
				If (oDP.Date(nRec) >= dtFirstDate And oDP.Date(nRec) <= dtLastDate) Then
					nLeadRec = oReferenceSymbol.FindRecordByDate(oDP.Date(nRec))
					' A lead date missing from the reference leaves 0 from the ReDim in that slot.
					If nLeadRec < 0 Then
					Else
						afReferenceClose(nRec) = oReferenceSymbol.Close(nLeadRec)
					End If
				Else
					' Dates outside the overlap are marked with the lowest Single value as a
					' no-data sentinel.
					afReferenceClose(nRec) = FLT_FLOOR
					If (oDP.Date(nRec) > dtLastDate) Then
						' Counts records from nOffset up to, but not including, this first record
						' past the overlap. After a full loop, nRec equals the old nNumRec and the
						' same formula applies.
						nNumRec = nRec - nOffset
						GetCloseArrays = True
						Exit Function
					End If
				End If
			Next 
			
			' reduce the number of records.
			nNumRec = nRec - nOffset
			
			GetCloseArrays = True
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Private Shared Function FindOverlappingDateRange(ByVal arrDates1() As Date, ByVal nNumRec1 As Integer, ByVal arrDates2() As Date, ByVal nNumRec2 As Integer, ByRef dateMin As Date, ByRef dateMax As Date) As Boolean
		' ------------------------------------------------------------------------------
		' PURPOSE: This function sets the input parameters with the minimum or maximum
		'   date values for which data for the securities are overlapping.
		' OUTPUTS:
		'   dateMin - the minimum date of the date range.
		'   dateMax - the maximum date of the date range.
		' RETURNS: the success of the function.
		' MODIFIED: 08/08/2007
		' ------------------------------------------------------------------------------
		
		Dim dpPossible As EldeLin.COTDPBase
		Dim nNumRec As Integer
		Dim dateMinSymbol1 As Date
		Dim dateMaxSymbol1 As Date
		Dim dateMinSymbol2 As Date
		Dim dateMaxSymbol2 As Date
		
		' Both date arrays are taken to be ascending, so element 0 is the earliest date and
		' element nNumRec - 1 the latest.
		If nNumRec1 <= 0 Then
			Return False
		End If
		If nNumRec2 <= 0 Then
			Return False
		End If
		dateMinSymbol1 = arrDates1(0)
		dateMaxSymbol1 = arrDates1(nNumRec1 - 1)
		dateMinSymbol2 = arrDates2(0)
		dateMaxSymbol2 = arrDates2(nNumRec2 - 1)
		' The overlap starts at the later of the two first dates. For example, days 1 to 10 and
		' days 5 to 20 overlap from day 5 to day 10.
		If dateMinSymbol2 < dateMinSymbol1 Then
			dateMin = dateMinSymbol1
		Else
			dateMin = dateMinSymbol2
		End If
		If dateMaxSymbol2 > dateMaxSymbol1 Then
			dateMax = dateMaxSymbol1
		Else
			dateMax = dateMaxSymbol2
		End If
		' dateMin and dateMax are assigned even when False is returned.
		If dateMax < dateMin Then
			Return False
		Else
			Return True
		End If
	End Function
	
	Private Shared Function CalculatePercentageMovementByPivots(ByVal afReferenceArray() As Single, ByRef afOutputArray() As Single, ByVal nStartIndex As Integer, ByVal nEndIndex As Integer) As Boolean
		Dim nIndex As Integer
		
		For nIndex = nStartIndex To nEndIndex
			' Indices past the reference array are filled with the sentinel. Sentinel inputs leave
			' the output untouched.
			If (nIndex > afReferenceArray.Length - 1) Then
				afOutputArray(nIndex) = FLT_FLOOR
			ElseIf (afReferenceArray(nIndex) = FLT_FLOOR) Then 
			
			' Whenever the price has made a new high or new low, then calculate the percentage change from the previous
			' pivot to the new pivot.
			ElseIf (afReferenceArray(nIndex) <> afReferenceArray(nIndex - 1)) Then 
				If (afReferenceArray(nIndex) <> 0) Then
					afOutputArray(nIndex) = (afReferenceArray(nIndex) - afReferenceArray(FindPreviousMoveIndex(afReferenceArray, nIndex))) / afReferenceArray(nIndex)
				Else
					afOutputArray(nIndex) = FLT_FLOOR
				End If
				' Whenever no pivot is made use the previous value.
			Else
				' Carries the previous result forward, so this branch needs nIndex of at least 1.
				afOutputArray(nIndex) = afOutputArray(nIndex - 1)
			End If
		Next 
		
		Return True
	End Function
	
	' Functions that handle the changes in an array to allow for the appearance of the
	' function line changing on a particular bar, rather than on the following bar.
	Private Shared Function FindNthChange(ByVal afChanges() As Single, ByVal nN As Integer) As Integer
		
		Dim nCount As Integer
		Dim nValue As Integer
		Dim nIndex As Integer
		Dim nI As Integer
		
		nCount = 0
		nValue = 0
		' Because nValue is 0, the scan normally starts at 0 and is then moved to 1, so each
		' element can be compared with the one before it.
		nIndex = GetStartIndex(afChanges)
		If nValue > nIndex Then
			nI = nIndex
		Else
			nI = nValue
		End If
		If nI = 0 Then nI = 1
		
		For nIndex = nI To afChanges.Length - 1
			If (Not afChanges(nIndex) = afChanges(nIndex - 1)) And (Not afChanges(nIndex) = FLT_FLOOR) Then
				nCount = nCount + 1
				' Changes into the sentinel value are not counted.
				If nCount = nN Then
					FindNthChange = nIndex
					Exit Function
				End If
			End If
		Next 
		
		' 0 means not found. Index 0 can never be a hit because the scan starts at 1.
		FindNthChange = 0
	End Function
	
	Private Shared Function FindPreviousMoveIndex(ByVal afMoves() As Single, ByVal nIndex As Integer) As Integer
		Dim nTempIndex As Integer
		
		' Returns the index just before the latest change at or before nIndex, or the lower bound
		' if there is none.
		For nTempIndex = nIndex To afMoves.GetLowerBound(0) + 1 Step  - 1
			If afMoves(nTempIndex) <> afMoves(nTempIndex - 1) Then
				FindPreviousMoveIndex = nTempIndex - 1
				Exit Function
			End If
		Next nTempIndex
		
		FindPreviousMoveIndex = afMoves.GetLowerBound(0)
	End Function
	
	Private Shared Function FindNextMove(ByVal afMoves() As Single, ByVal nIndex As Integer) As Single
		Dim nTempIndex As Integer
		
		' Returns, as a Single, the last index before the next change at or after nIndex, or the
		' last index if nothing changes.
		For nTempIndex = nIndex To afMoves.Length - 2
			If afMoves(nTempIndex) <> afMoves(nTempIndex + 1) Then
				FindNextMove = nTempIndex
				Exit Function
			End If
		Next nTempIndex
		
		FindNextMove = afMoves.Length - 1
	End Function
	
	Private Shared Function GetStartIndex(ByVal afData() As Single) As Integer
		Dim nIndex As Integer
		
		For nIndex = 0 To afData.Length - 1
			' Skips values outside plus or minus 1E+20, such as the sentinel.
			If afData(nIndex) > - 1.0E+20 And afData(nIndex) < 1.0E+20 Then Exit For
		Next 
		
		' If no value qualifies, the last index is returned, which is -1 for an empty array.
		If nIndex > afData.Length - 1 Then nIndex = afData.Length - 1
		Return nIndex
	End Function
	
	Private Shared Function GetLevels(ByVal afHigh() As Single, ByVal afLow() As Single, ByVal anPeaks() As Integer, ByVal anValleys() As Integer, ByRef afPeaks() As Single, ByRef afValleys() As Single) As Boolean
		' ------------------------------------------------------------------------------
		' ARGUMENTS:
		'   afHigh - array of high prices from the price data object.
		'   afLow - array of low prices from the price data object.
		'   anPeaks - array of indices to the peak legs.
		'   anValleys - array of indices to the valley legs.
		'   afPeaks - array of highest high values between corresponding
		'       peak and valley legs.
		'   afValleys - array of lowest low values between corresponding peak and
		'       valley legs.
		' RETURNS: Whether the values were successfully calculated.
		' MODIFIED: 12/08/2008
		' ------------------------------------------------------------------------------
		
		Dim nTemp As Integer
		Dim nIndex As Integer
		Dim nPeak As Integer
		Dim nValley As Integer
		
		If anPeaks Is Nothing OrElse anPeaks.Length = 0 Then Return False
		If anValleys Is Nothing OrElse anValleys.Length = 0 Then Return False
		' anPeaks, afPeaks and afValleys must have at least as many elements as anValleys.
		For nIndex = 0 To UBound(anValleys)
			' Get the indices of the peak and valley
			nPeak = anPeaks(nIndex)
			nValley = anValleys(nIndex)
			' Check if this peak and valley index are not set.  If so, set
			' the corresponding peak and valley values to zero.
			If nPeak < 0 Or nValley < 0 Then
				afValleys(nIndex) = 0
				afPeaks(nIndex) = 0
				' Otherwise, check if the peak and valley are set.  If so,
			Else
				' Whichever index is larger is the more recent leg.
				If nPeak > nValley Then
					' Initialize the peak and valley to the extremities of the most
					' recent peak leg.
					afPeaks(nIndex) = afHigh(nPeak)
					afValleys(nIndex) = afLow(nPeak)
					' Loop through the values between the indices for the peak
					' leg, assigning the high/low values to the most recent peak and
					' valley appropriately.
					For nTemp = nPeak + 1 To nIndex
						afValleys(nIndex) = Math.Min(afValleys(nIndex), afLow(nTemp))
					Next 
				Else
					' Initialize the peak and valley to the extremities of the most
					' recent valley leg.
					afPeaks(nIndex) = afHigh(nValley)
					' Loop through the values between the indices for the peak
					' leg, assigning the high/low values to the most recent peak and
					' valley appropriately.
					For nTemp = nValley + 1 To nIndex
						afPeaks(nIndex) = Math.Max(afPeaks(nIndex), afHigh(nTemp))
					Next 
					afValleys(nIndex) = afLow(nValley)
				End If
			End If
		Next 
		Return True
		
	End Function
	
	Private Shared Function PureATR(ByVal fDistance1 As Single, ByVal fDistance2 As Single, ByVal fDistance3 As Single) As Single
		' Returns the largest of the three. Ties go to the earlier argument.
		If (fDistance1 >= fDistance2 And fDistance1 >= fDistance3) Then
			PureATR = fDistance1
		ElseIf (fDistance2 >= fDistance1 And fDistance2 >= fDistance3) Then 
			PureATR = fDistance2
		Else
			PureATR = fDistance3
		End If
	End Function
	
	' Calculates the true range of a bar as the largest of the three distances
	' between the high, the low and the previous close.
	' fHigh - High price at record
	' fLow - Low price at record
	' fPrevClose - Closing price from the previous bar
	Public Shared Function ATR(ByVal fHigh As Single, ByVal fLow As Single, ByVal fPrevClose As Single) As Single
		
		Dim sMsg As String = String.Empty
		Try
			Dim fDistance1 As Single
			Dim fDistance2 As Single
			Dim fDistance3 As Single
			
			' For example, high 12, low 10 and previous close 9 give distances 2, 3 and 1, so the
			' true range is 3.
			fDistance1 = System.Math.Abs(fHigh - fLow)
			fDistance2 = System.Math.Abs(fPrevClose - fHigh)
			fDistance3 = System.Math.Abs(fPrevClose - fLow)
			ATR = PureATR(fDistance1, fDistance2, fDistance3)
			
			' ---- ERROR HANDLER ----
		Catch oEx As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
			modOTError.LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
			
		End Try
	End Function
	
	Private Shared Function GetSuper(ByVal afValue() As Single, ByVal nType As Integer, ByRef anSuper() As Integer, ByVal nCount As Integer) As Boolean
		
		Dim nIndex As Integer
		Dim nIndexCand As Integer
		
		' anSuper and afValue must have at least nCount elements. nType 1 compares highs and -1
		' lows.
		If nCount < 1 Then
			Return False
		End If
		
		' Go through the array and find all of the records that link to previous records.
		For nIndex = 0 To nCount - 1
			' Set up a "tip toe."  nIndexCand will appear as all the bars in the corresponding leg.
			nIndexCand = 1
			' Jumps over whole runs already counted for earlier bars. For example, values 3, 1, 2,
			' 5 with nType 1 give 0, 0, 1, 3.
			Do While nIndex - nIndexCand >= 0
				If (nType * afValue(nIndex)) > (nType * afValue(nIndex - nIndexCand)) Then
					nIndexCand = nIndexCand + anSuper(nIndex - nIndexCand) + 1
				Else
					Exit Do
				End If
			Loop 
			' The count of consecutive earlier bars this value strictly beats.
			anSuper(nIndex) = nIndexCand - 1
		Next nIndex
		
		Return True
	End Function
End Class
