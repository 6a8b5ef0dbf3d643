' Computes a set of technical indicators over parallel price and volume arrays, each working on
' the record window that starts at the start record and returning True once its output arrays are
' filled. Several indicators are built from other members of the class: ease of movement is
' smoothed by indExpMovAvg, volume price trend by indSimpleMovAvg, volatility breakout combines
' indWildersVolatility, indMedianPrice and indSimpleMovAvg, and the accumulation swing index sums
' indSwingIndex. Early exits to badExit or a Return False leave the Boolean result False.
' Exceptions that pass FilterNativeException are logged with the native details appended, and the
' function then ends returning False.
Option Strict Off
Option Explicit On

Imports System.Math
Imports EldeLin.modOTError

Partial Public Class CIndicatorLib
	Inherits EldeLin.CIndicatorLibBase
#Region "The Original Custom Indicators"


	''' <summary>
	''' Marks swing peaks and valleys, storing for each record the index of the most recently
	''' published peak and valley, or -1. Loops run while i &lt; nNumRec, so nNumRec acts as the
	''' exclusive end index here, and the work arrays are sized to match it. nSearchDir = 1 waits
	''' for a valley while tracking candidate peaks, and -1 does the mirror image. bIsConfirmed,
	''' bIsSuperExtreme and the nLast* indices carry the state from one record to the next.
	''' </summary>
	Public Overrides Function indZigZag(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal nPeriods As Integer, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
		Dim bIsPlateau As Boolean
		Dim i, j, k As Integer
		Dim nLastExtremeRec, nLastSuperValley, nLastSuperPeak, nLastValley, nLastPeak, nSearchDir As Integer
		Dim bIsConfirmed, bMarkAsPeak, bMarkAsValley, bIsSuperExtreme As Boolean
		Dim anNumSuperPeaks() As Integer
		Dim anNumSuperValleys() As Integer

		Dim sNativeError As String = String.Empty
		Try
			If (nNumRec = 0) Then indZigZag = False : Return indZigZag
			' A negative period count is clamped to 0, which shrinks the warm-up to nothing and
			' makes k equal to i.
			If (nPeriods <= 0) Then nPeriods = 0

			i = nStartRec

			nLastValley = -1
			nLastPeak = -1
			nLastSuperPeak = -1
			nLastSuperValley = -1
			nSearchDir = 1
			bIsConfirmed = True
			bIsPlateau = True

			ReDim anNumSuperPeaks(nNumRec - 1)
			ReDim anNumSuperValleys(nNumRec - 1)
			ReDim anPeaks(nNumRec - 1)
			ReDim anValleys(nNumRec - 1)

			' The super counts drive every backward walk below: from record j, the walk steps to j
			' - (count(j) + 1).
			GetSuper(afHigh, 1, anNumSuperPeaks, nNumRec)
			GetSuper(afLow, -1, anNumSuperValleys, nNumRec)

			' j starts at 0, so this blanks the first 2 * nPeriods records from nStartRec. For
			' example, with nStartRec 0 and nPeriods 3, records 0 to 5 get -1 and scanning begins
			' at i = 6.
			While (i < nNumRec And j < (2 * nPeriods))
				anPeaks(i) = -1
				anValleys(i) = -1
				i += 1
				j += 1
			End While

			If ((i >= nNumRec) Or nNumRec = 0) Then indZigZag = True : Return indZigZag

			anPeaks(i) = -1
			anValleys(i) = -1

			' k trails i by nPeriods, so a candidate at k is tested only once nPeriods newer
			' records exist. With i = 6 and nPeriods = 3, k = 3.
			k = i - nPeriods

			While (i < nNumRec)
				If (1 = nSearchDir) Then
					bMarkAsValley = False
					If (bIsConfirmed) Then
						' A flat stretch of equal lows is held pending until a low differs from
						' the one before it. A rise publishes the pending record as a valley, and
						' a further fall drops it.
						If (bIsSuperExtreme) Then
							If (afLow(i) > afLow(i - 1)) Then
								bIsSuperExtreme = False
								bMarkAsValley = True
								nLastSuperValley = nLastExtremeRec
							ElseIf (afLow(i) < afLow(i - 1)) Then
								bIsSuperExtreme = False
							End If
						Else
							' The walk from i back toward k keeps bIsPlateau only while every
							' visited record has a count of 0 and a low equal to the previous
							' record's low. Landing exactly on k on a plateau makes k pending, and
							' landing on k without one marks k as a valley. Overshooting past k
							' changes nothing.
							If (anNumSuperValleys(k) >= nPeriods) Then
								bIsPlateau = True
								j = i
								While (j > k)
									If bIsPlateau Then
										If anNumSuperValleys(j) = 0 Then
											bIsPlateau = (afLow(j) = afLow(j - anNumSuperValleys(j) - 1))
										Else
											bIsPlateau = False
										End If
									End If
									j = j - (anNumSuperValleys(j) + 1)
								End While

								If (j = k And bIsPlateau) Then
									bIsSuperExtreme = True
									nLastExtremeRec = k
								ElseIf (j = k And Not bIsPlateau) Then
									bIsSuperExtreme = False
									bMarkAsValley = True
									nLastSuperValley = k
								End If
							End If
						End If

						' A new valley publishes the tracked peak and flips to peak search. If the
						' backward walk from i does not land exactly on that peak, the switch is
						' undone: the valley is published instead, the peak is cleared, and the
						' state stays unconfirmed.
						If (bMarkAsValley) Then
							nLastPeak = nLastSuperPeak
							nSearchDir = -1
							j = i
							While (j > nLastSuperPeak)
								j = j - (anNumSuperPeaks(j) + 1)
							End While

							If (j <> nLastSuperPeak) Then
								nLastValley = nLastSuperValley
								nLastSuperPeak = -1
								nSearchDir = 1
								bIsConfirmed = False
							End If
						End If

						' If the published valley from the previous record is no longer reachable
						' by the backward walk, the search flips to peaks and becomes unconfirmed.
						If ((bMarkAsValley = False) And (i > 0)) Then
							If (anValleys(i - 1) <> -1) Then
								j = i
								While (j > anValleys(i - 1))
									j = j - (anNumSuperValleys(j) + 1)
								End While

								If (j <> anValleys(i - 1)) Then
									bIsSuperExtreme = False
									nLastPeak = nLastSuperPeak
									nLastSuperValley = -1
									nSearchDir = -1
									bIsConfirmed = False
								End If
							End If
						End If
					End If

					' nSearchDir is tested again here because the steps above may have just
					' changed it. k is adopted as the latest peak only if the walk from i lands
					' exactly on it.
					If (nSearchDir = 1 And anNumSuperPeaks(k) >= nPeriods) Then
						j = i
						While (j > k)
							j = j - (anNumSuperPeaks(j) + 1)
						End While

						If (j = k) Then
							' A later peak replaces the stored one when none is stored, when the
							' state is unconfirmed, or when the chain before k reaches back to the
							' stored peak. Adopting it also cancels a pending flat valley that is
							' not newer than it.
							If (nSearchDir = -1 Or (j - anNumSuperPeaks(j)) <= nLastSuperPeak Or (nLastSuperPeak = -1) Or Not bIsConfirmed) Then
								nLastSuperPeak = k
								If (bIsSuperExtreme And nLastSuperPeak >= nLastExtremeRec) Then bIsSuperExtreme = False
							End If
							bIsConfirmed = True
						End If
					End If
				Else ' If 1=nSearchDir
					' Mirror of the valley branch with highs and peaks in place of lows and
					' valleys.
					bMarkAsPeak = False
					If (bIsConfirmed) Then
						If (bIsSuperExtreme) Then
							If (afHigh(i) < afHigh(i - 1)) Then
								bIsSuperExtreme = False
								bMarkAsPeak = True
								nLastSuperPeak = nLastExtremeRec
							ElseIf (afHigh(i) > afHigh(i - 1)) Then
								bIsSuperExtreme = False
							End If
						Else
							If (anNumSuperPeaks(k) >= nPeriods) Then
								bIsPlateau = True
								j = i
								While (j > k)
									If (bIsPlateau) Then
										If (anNumSuperPeaks(j) = 0) Then
											bIsPlateau = (afHigh(j) = afHigh(j - anNumSuperPeaks(j) - 1))
										Else
											bIsPlateau = False
										End If
									End If
									j = j - (anNumSuperPeaks(j) + 1)
								End While

								If (j = k And bIsPlateau) Then
									bIsSuperExtreme = True
									nLastExtremeRec = k
								ElseIf (j = k And Not bIsPlateau) Then
									bMarkAsPeak = True
									nLastSuperPeak = k
								End If
							End If
						End If

						If (bMarkAsPeak) Then
							nLastValley = nLastSuperValley
							nSearchDir = 1
							j = i
							While (j > nLastSuperValley)
								j = j - (anNumSuperValleys(j) + 1)
							End While

							If (j <> nLastSuperValley) Then
								nLastPeak = nLastSuperPeak
								nLastSuperValley = -1
								nSearchDir = -1
								bIsConfirmed = False
							End If
						End If

						If ((bMarkAsPeak = False) And (i > 0)) Then
							If (anPeaks(i - 1) <> -1) Then
								j = i
								While (j > anPeaks(i - 1))
									j = j - (anNumSuperPeaks(j) + 1)
								End While

								If (j <> anPeaks(i - 1)) Then
									nLastValley = nLastSuperValley
									nLastSuperPeak = -1
									nSearchDir = 1
									bIsConfirmed = False
								End If
							End If
						End If
					End If

					' Mirror of the peak tracking above: while seeking a peak, later valleys
					' replace the stored valley under the same conditions.
					If (Not (nSearchDir = 1) And anNumSuperValleys(k) >= nPeriods) Then
						j = i
						While (j > k)
							j = j - (anNumSuperValleys(j) + 1)
						End While

						If (j = k) Then
							If (nSearchDir = 1 Or (j - anNumSuperValleys(j)) <= nLastSuperValley Or (nLastSuperValley = -1) Or Not bIsConfirmed) Then
								nLastSuperValley = j
								If (bIsSuperExtreme And nLastSuperValley >= nLastExtremeRec) Then bIsSuperExtreme = False
							End If
							bIsConfirmed = True
						End If
					End If
				End If ' If 1=nSearchDir

				' Every processed record stores the latest published peak and valley, so callers
				' read the swing points in force at each record.
				anPeaks(i) = nLastPeak
				anValleys(i) = nLastValley
				i += 1
				k += 1
			End While

			indZigZag = True : Return indZigZag
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try
	End Function
	''' <summary>
	''' The outputs are grown with Preserve up to the window's end, and the first element of each
	''' window is passed to indZigZagOldCPP together with the record count.
	''' </summary>
	Public Overrides Function indZigZagOld(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByVal fPercentAdjusted As Single, ByRef anPeaks() As Integer, ByRef anValleys() As Integer) As Boolean
		Dim bSuccess As Boolean

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit

			ReDim Preserve anPeaks(lStartRec + lNumRec - 1)
			ReDim Preserve anValleys(lStartRec + lNumRec - 1)

			bSuccess = indZigZagOldCPP(afHigh(lStartRec), afLow(lStartRec), fPercentAdjusted, anPeaks(lStartRec), anValleys(lStartRec), lNumRec)
			' Every index except the -1 and FLT_FLOOR markers is shifted by lStartRec. For
			' example, with lStartRec = 100, a stored 5 becomes 105.
			If ((bSuccess) And (lStartRec <> 0)) Then
				Dim i As Integer
				For i = lStartRec To (lStartRec + lNumRec - 1)
					If (anPeaks(i) <> -1 And anPeaks(i) <> FLT_FLOOR) Then anPeaks(i) += lStartRec
					If (anValleys(i) <> -1 And anValleys(i) <> FLT_FLOOR) Then anValleys(i) += lStartRec
				Next i
			End If

			indZigZagOld = bSuccess : Return indZigZagOld
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indEaseOfMovement(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afVol() As Single, ByVal lPeriods As Integer, ByRef afEOM() As Single) As Boolean
		Dim afTemp() As Single
		Dim i, nStart As Integer
		Dim fDistance, fVol As Single

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit
			If (lPeriods <= 0) Then GoTo badExit

			ReDim Preserve afTemp(lStartRec + lNumRec - 1)
			ReDim Preserve afEOM(lStartRec + lNumRec - 1)

			' Each record reads the one before it, so record 0 is skipped and afTemp(0) stays 0.
			If (lStartRec >= 1) Then nStart = lStartRec Else nStart = 1

			For i = nStart To (lStartRec + lNumRec - 1)
				' A zero range or zero volume yields 0 instead of dividing by zero.
				If (afHigh(i) = afLow(i) Or afVol(i) = 0) Then
					afTemp(i) = 0
				Else
					' The midpoint move is divided by volume per unit of range and scaled by
					' 10000. For example, with high 12, low 10, previous high 11 and low 9, the
					' move is 1. A volume of 20000 gives 20000 / 2 = 10000, so the raw value is 1
					' / 10000 * 10000 = 1.
					fDistance = ((afHigh(i) + afLow(i)) / 2) - ((afHigh(i - 1) + afLow(i - 1)) / 2)
					fVol = afVol(i) / (afHigh(i) - afLow(i))
					afTemp(i) = fDistance / fVol
					afTemp(i) *= 10000
				End If
			Next i

			' The raw values are smoothed by an exponential average over lPeriods before being
			' returned.
			indEaseOfMovement = indExpMovAvg(lStartRec, lNumRec, afTemp, lPeriods, afEOM) : Return indEaseOfMovement
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indNegVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
		Dim i, nStart As Integer

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit

			ReDim Preserve afVI(lStartRec + lNumRec - 1)

			' The index is seeded from afVI(nStart - 1), so a value already in the preserved array
			' carries forward. A freshly created array starts from 0.
			If (lStartRec >= 1) Then nStart = lStartRec Else nStart = 1

			For i = nStart To (lStartRec + lNumRec - 1)
				' The index moves only when volume falls, adding the fractional change in close.
				' For example, from 1.0 with close going from 50 to 51, it becomes 1.02. A
				' previous close of 0 resets it to 0.
				If (afVol(i) < afVol(i - 1)) Then
					If (afClose(i - 1) = 0) Then
						afVI(i) = 0
					Else
						afVI(i) = afVI(i - 1) + ((afClose(i) - afClose(i - 1)) / afClose(i - 1))
					End If
				Else
					afVI(i) = afVI(i - 1)
				End If
			Next

			indNegVolumeIndex = True : Return indNegVolumeIndex
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indPosVolumeIndex(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByRef afVI() As Single) As Boolean
		Dim i, nStart As Integer

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit

			ReDim Preserve afVI(lStartRec + lNumRec - 1)

			If (lStartRec >= 1) Then nStart = lStartRec Else nStart = 1

			For i = nStart To (lStartRec + lNumRec - 1)
				' Same accumulation as the negative volume index, but the index moves only when
				' volume rises.
				If (afVol(i) > afVol(i - 1)) Then
					If (afClose(i - 1) = 0) Then
						afVI(i) = 0
					Else
						afVI(i) = afVI(i - 1) + ((afClose(i) - afClose(i - 1)) / afClose(i - 1))
					End If
				Else
					afVI(i) = afVI(i - 1)
				End If
			Next

			indPosVolumeIndex = True : Return indPosVolumeIndex
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indVolumePriceTrend(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByRef afVol() As Single, ByVal lNumPeriods As Integer, ByRef afPRV() As Single) As Boolean
		Dim i As Integer
		Dim afTemp() As Single

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit

			ReDim Preserve afTemp(lStartRec + lNumRec - 1)

			' The loop starts one past lStartRec because each term uses the previous close, so
			' afTemp(lStartRec) stays 0. A close equal to FLT_FLOOR contributes 0.
			For i = (lStartRec + 1) To (lStartRec + lNumRec - 1)
				If (afClose(i) = FLT_FLOOR) Then
					afTemp(i) = 0
				Else
					afTemp(i) = (afClose(i) - afClose(i - 1)) * afVol(i) * lNumPeriods
				End If
			Next

			' The per-record terms, already multiplied by lNumPeriods, are passed to the simple
			' moving average over lNumPeriods.
			indVolumePriceTrend = indSimpleMovAvg(lStartRec, lNumRec, afTemp, lNumPeriods, afPRV) : Return indVolumePriceTrend
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indWeightedClose(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByRef afWeightedClose() As Single) As Boolean
		Dim i As Integer

		Dim sNativeError As String = String.Empty
		Try
			If (nNumRec <= 0) Then indWeightedClose = False : Return indWeightedClose

			ReDim Preserve afWeightedClose(nStartRec + nNumRec - 1)

			For i = nStartRec To (nStartRec + nNumRec - 1)
				' The close counts twice. For example, high 12, low 8 and close 10 give (20 + 12 +
				' 8) / 4 = 10.
				afWeightedClose(i) = ((afClose(i) * 2) + afHigh(i) + afLow(i)) / 4
			Next i

			indWeightedClose = True : Return indWeightedClose
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try
	End Function
	Public Overrides Function indVolatilityBreakout(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal lPeriodsATR As Integer, ByVal lPeriodsMedian As Integer, ByRef afVolatilityBreak() As Single) As Boolean
		Dim afATR(), afMedianPrice(), afSMA() As Single
		Dim bSuccess As Boolean
		Dim i As Integer

		Dim sNativeError As String = String.Empty
		Try
			' Check for obvious error conditions...
			If lNumRec <= 0 Then GoTo badExit
			If lPeriodsATR <= 0 Then GoTo badExit
			If lPeriodsMedian <= 0 Then GoTo badExit

			' Get all of the component values
			bSuccess = indWildersVolatility(lStartRec, lNumRec, afHigh, afLow, afClose, lPeriodsATR, afATR) : If bSuccess = False Then GoTo badExit
			' The median price component is built from open and close, and its simple average over
			' lPeriodsMedian becomes the centre of the band.
			bSuccess = indMedianPrice(lStartRec, lNumRec, afOpen, afClose, afMedianPrice) : If bSuccess = False Then GoTo badExit
			bSuccess = indSimpleMovAvg(lStartRec, lNumRec, afMedianPrice, lPeriodsMedian, afSMA) : If bSuccess = False Then GoTo badExit

			' We now have all of the pieces, so we can proceed 
			' Preserve the LB values (but don't zero them)
			ReDim Preserve afVolatilityBreak(lStartRec + lNumRec - 1)

			' Assemble the final result
			For i = lStartRec To (lStartRec + lNumRec - 1)
				' A near-zero ATR is written as 0 to avoid dividing by it, and so are records
				' before the moving average has lPeriodsMedian values.
				If (Abs(afATR(i)) < 0.00000000000000000001) Or (i < (lStartRec + lPeriodsMedian - 1)) Then
					afVolatilityBreak(i) = 0
				Else
					' Inside the band SMA plus or minus ATR, the value is 0.2 times the ATR-scaled
					' distance from the SMA. Beyond the band, 0.8 times the scaled overshoot is
					' added. For example, with SMA 100, ATR 2 and close 104, the value is 0.4 +
					' 0.8 = 1.2, while a close of 101 gives 0.1.
					If afClose(i) >= (afSMA(i) + afATR(i)) Then
						afVolatilityBreak(i) = ((0.2F * (afClose(i) - afSMA(i))) / afATR(i)) + ((0.8F * (afClose(i) - (afSMA(i) + afATR(i)))) / afATR(i))
					ElseIf afClose(i) <= (afSMA(i) - afATR(i)) Then
						afVolatilityBreak(i) = ((0.2F * (afClose(i) - afSMA(i))) / afATR(i)) + ((0.8F * (afClose(i) - (afSMA(i) - afATR(i)))) / afATR(i))
					Else
						afVolatilityBreak(i) = (0.2F * (afClose(i) - afSMA(i))) / afATR(i)
					End If
				End If
			Next

			indVolatilityBreakout = True : Return indVolatilityBreakout
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indVolatilityBreakoutRange(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, ByVal nPeriods As Integer, ByVal fRange As Single, ByRef afUpper() As Single, ByRef afLower() As Single, ByRef afATR() As Single) As Boolean
		Dim fSumATR, fMovingATR As Single
		Dim i, j, nLastRec As Integer


		Dim sNativeError As String = String.Empty
		Try
			If (nNumRec <= 0) Then indVolatilityBreakoutRange = False : Return indVolatilityBreakoutRange
			nLastRec = nStartRec + nNumRec - 1
			' nPeriods must be positive and smaller than nNumRec - 1, so at least one record
			' remains after the warm-up.
			If ((nPeriods >= (nLastRec - nStartRec)) Or (nPeriods <= 0)) Then indVolatilityBreakoutRange = False : Return indVolatilityBreakoutRange


			ReDim afUpper(nLastRec)
			ReDim afLower(nLastRec)
			ReDim afATR(nLastRec)
			' fRange is a percentage turned into a fraction, so 150 means 1.5 times the average
			' ATR.
			fRange /= 100

			fSumATR = 0
			afUpper(nStartRec) = FLT_FLOOR
			afLower(nStartRec) = FLT_FLOOR
			' afATR(nStartRec) stays 0 because there is no earlier close. The warm-up therefore
			' sums nPeriods - 1 values but divides by nPeriods, and that 0 is what the rolling
			' update removes first.
			For i = nStartRec + 1 To nStartRec + nPeriods - 1
				afATR(i) = ATR(afHigh(i), afLow(i), afClose(i - 1))
				fSumATR = fSumATR + afATR(i)
				afUpper(i) = FLT_FLOOR
				afLower(i) = FLT_FLOOR
			Next

			fMovingATR = fSumATR / nPeriods
			' Each band uses the previous close and the average of the nPeriods ATRs ending at j -
			' 1, and the average is then rolled forward by adding afATR(j) and dropping afATR(j -
			' nPeriods). For example, with previous close 50, average 2 and fRange 1.5, the bands
			' are 53 and 47.
			For j = nStartRec + nPeriods To nLastRec
				afUpper(j) = afClose(j - 1) + fMovingATR * fRange
				afLower(j) = afClose(j - 1) - fMovingATR * fRange
				afATR(j) = ATR(afHigh(j), afLow(j), afClose(j - 1))
				fMovingATR = fMovingATR + ((afATR(j) - afATR(j - nPeriods)) / nPeriods)
			Next j

			indVolatilityBreakoutRange = True : Return indVolatilityBreakoutRange
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try
	End Function
	Public Overrides Function indAccumulationSwingIndex( _
	ByVal lStartRec As Integer, _
	ByVal lNumRec As Integer, _
	ByRef afOpen() As Single, _
	ByRef afHigh() As Single, _
	ByRef afLow() As Single, _
	ByRef afClose() As Single, _
	ByVal lPeriods As Integer, _
	ByVal fLimitMove As Single, _
	ByRef afAccSwingIndex() As Single _
	) As Boolean
		Dim i, j As Integer
		Dim bSuccess As Boolean
		Dim afSwingIndex() As Single
		Dim lLastRec As Integer
		Dim fSum As Single

		Dim sNativeError As String = String.Empty
		Try
			' Check for obvious error conditions
			If (lNumRec <= 0) Then GoTo badExit
			If (fLimitMove < 0) Then GoTo badExit
			If (lPeriods <= 0) Then GoTo badExit
			' The window must contain lPeriods records ending at the last record, and the price
			' arrays must reach that record.
			If (lPeriods > lStartRec + lNumRec - 1) Then GoTo badExit

			' Find the last record
			lLastRec = lStartRec + lNumRec - 1
			If (lLastRec < 0) Then GoTo badExit

			ReDim afAccSwingIndex(lLastRec)

			If ((lLastRec > UBound(afOpen)) Or (lLastRec > UBound(afClose)) Or (lLastRec > UBound(afHigh)) Or (lLastRec > UBound(afLow))) Then GoTo badExit

			ReDim afSwingIndex(lLastRec)
			bSuccess = indSwingIndex(lStartRec, lNumRec, afOpen, afHigh, afLow, afClose, fLimitMove, afSwingIndex)

			If (bSuccess = False) Then GoTo badExit

			For i = lStartRec To (lStartRec + lNumRec - 1)
				' Calculate the sum
				fSum = 0
				' A trailing sum over lPeriods swing index values, recomputed for each record.
				' With lPeriods 3, record 5 sums records 3, 4 and 5. Records before lPeriods - 1
				' get 0.
				If (i >= lPeriods - 1) Then
					For j = i - lPeriods + 1 To i
						fSum += afSwingIndex(j)
					Next j
				End If

				afAccSwingIndex(i) = fSum
			Next i

			indAccumulationSwingIndex = True : Return indAccumulationSwingIndex
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
	Public Overrides Function indAroonOscillator(ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByRef afClose() As Single, ByVal lPeriods As Integer, ByRef afAroonUp() As Single, ByRef afAroonDown() As Single, ByRef afAroonOsc() As Single) As Boolean
		Dim i, j, nLastHigh, nLastLow As Integer
		Dim fLastHigh, fLastLow As Single

		Dim sNativeError As String = String.Empty
		Try
			If (lNumRec <= 0) Then GoTo badExit
			If ((lStartRec + lNumRec - 1) < 0) Then GoTo badExit
			If ((lStartRec + lNumRec - 1) > UBound(afClose)) Then GoTo badExit
			If ((lPeriods > (lStartRec + lNumRec - 1)) Or (lPeriods <= 0)) Then GoTo badExit

			ReDim afAroonUp(lStartRec + lNumRec - 1)
			ReDim afAroonDown(lStartRec + lNumRec - 1)
			ReDim afAroonOsc(lStartRec + lNumRec - 1)

			For i = lStartRec To (lStartRec + lNumRec - 1)
				' The window i - lPeriods to i spans lPeriods + 1 closes. Because the comparisons
				' are strict, ties keep the earlier index. Records before lPeriods are set to
				' FLT_FLOOR.
				If (i >= lPeriods) Then
					nLastHigh = i - lPeriods
					nLastLow = i - lPeriods
					fLastHigh = afClose(nLastHigh)
					fLastLow = afClose(nLastLow)
					For j = nLastHigh To i
						If (afClose(j) > fLastHigh) Then
							nLastHigh = j
							fLastHigh = afClose(j)
						ElseIf (afClose(j) < fLastLow) Then
							nLastLow = j
							fLastLow = afClose(j)
						End If
					Next j

					' Both lines fall from 100 as the extreme ages. For example, with lPeriods 10,
					' a high 3 records back gives 70 and a low at the window start gives 0, so the
					' oscillator is 70.
					afAroonUp(i) = ((lPeriods - (i - nLastHigh)) / lPeriods) * 100
					afAroonDown(i) = ((lPeriods - (i - nLastLow)) / lPeriods) * 100
					afAroonOsc(i) = afAroonUp(i) - afAroonDown(i)
				Else
					afAroonUp(i) = FLT_FLOOR
					afAroonDown(i) = FLT_FLOOR
					afAroonOsc(i) = FLT_FLOOR
				End If
			Next i

			indAroonOscillator = True : Return indAroonOscillator
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, False)
		End Try

badExit:
	End Function
#End Region


End Class ' CIndicatorLib
