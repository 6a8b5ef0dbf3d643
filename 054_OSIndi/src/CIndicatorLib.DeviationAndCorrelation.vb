' Computes deviation and correlation indicators over Single price series: random walk index,
' rolling least-squares fit, relative strength, RSI, running and simple averages, standard error
' bands, standard deviation and correlation. Each function writes caller-supplied ByRef output
' arrays at absolute indexes nStartRec to nStartRec+nNumRec-1 and returns True on success, while a
' failed guard exits with the function's default False. Several functions are built from others:
' the bands from the regression curve, regression error and SMA; standard deviation from variance;
' correlation from covariance and standard deviation; normalized correlation from one-bar rate of
' change fed into correlation. FLT_FLOOR marks bars that have no value.
Option Strict Off
Option Explicit On

Imports System.Math
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modOTError

Partial Public Class CIndicatorLib
	Inherits CIndicatorLibBase

#Region "Constants"
#End Region

	''' <summary>
	''' For each bar, compares how far price has moved from each bar in the lookback range with the
	''' expected random-walk distance for that span. It returns False before resizing any output
	''' when either lookback exceeds nNumRec.
	''' </summary>
	Public Overrides Function indRandomWalk(nStartRec As Integer, nNumRec As Integer, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose As Single(), nLBMin As Integer, nLBMax As Integer, ByRef afRWIHigh() As Single, ByRef afRWILow() As Single, ByRef afRWISum() As Single) As Boolean
		Dim bRetVal As Boolean
		Dim afATR() As Single
		Dim afAverage() As Single
		Dim fRange As Single
		Dim fHRSum As Single
		Dim fHRVal As Single
		Dim fLRSum As Single
		Dim fLRVal As Single
		Dim lLB As Integer
		Dim lMinLoop As Integer
		Dim i As Integer
		Dim j As Integer
		Dim n As Integer
		Dim sNativeInfo As String = String.Empty

		Try
			'Check to see if the look back is covered by the number of records
			If Max(nLBMin, nLBMax) > nNumRec Then
				Exit Function
			End If

			'Resize the arrays 
			ReDim afRWIHigh(nStartRec + nNumRec - 1)
			ReDim afRWILow(nStartRec + nNumRec - 1)
			ReDim afRWISum(nStartRec + nNumRec - 1)
			ReDim afATR(nStartRec + nNumRec - 1)
			' afAverage(k-1) holds the mean true range of the last k bars, for k = 1 to nLBMax; it
			' is rolled forward one bar at a time below.
			ReDim afAverage(nLBMax - 1)

			For j = 0 To nLBMax - 1
				afAverage(j) = 0
			Next j
			For j = nStartRec To nStartRec + nNumRec - 1
				afRWIHigh(j) = 0
				afRWILow(j) = 0
			Next j

			'Calculate the averaged 1 period true range
			bRetVal = indTrueRange(nStartRec, nNumRec, afHigh, afLow, afClose, afATR)
			If Not bRetVal Then
				indRandomWalk = False
				Exit Function
			End If

			'Sum up the 1 period true range to serve as a denominator in our random walk calculation
			For lLB = nLBMax To 1 Step -1
				' afAverage(k-1) becomes the mean of the k true ranges afATR(nStartRec+nLBMax-k) to
				' afATR(nStartRec+nLBMax-1). With nStartRec=0 and nLBMax=3, afAverage(2) =
				' (ATR0+ATR1+ATR2)/3 and afAverage(0) = ATR2.
				For lMinLoop = nLBMax - 1 To nLBMax - lLB Step -1
					afAverage(lLB - 1) = afAverage(lLB - 1) + afATR(nStartRec + lMinLoop)
				Next lMinLoop
				afAverage(lLB - 1) = (afAverage(lLB - 1) / lLB)
			Next lLB

			' Bars before nStartRec+nLBMax need a full lookback, so they keep the zeros from
			' ReDim.
			For n = nStartRec + nLBMax To nStartRec + nNumRec - 1
				fHRVal = 0
				fHRSum = 0
				fLRVal = 0
				fLRSum = 0
				lLB = nLBMax

				'Calculate the high/low random walk values
				For i = (n - nLBMax) To (n - (nLBMin + 1))
					' The expected random-walk range over lLB bars is the lLB-bar mean true range
					' times the square root of lLB.
					fRange = afAverage(lLB - 1) * (Sqrt(Abs(lLB)))

					' When fRange is zero, fHRVal and fLRVal keep the previous iteration's values,
					' or 0 on the first span.
					If fRange <> 0 Then
						fHRVal = (afHigh(n) - afLow(i)) / fRange
						fLRVal = (afHigh(i) - afLow(n)) / fRange
					End If

					' Both sums start at 0 and keep the largest ratio over all spans, so negative
					' ratios never raise them.
					If (fHRVal > fHRSum) Then
						fHRSum = fHRVal
					End If

					If (fLRVal > fLRSum) Then
						fLRSum = fLRVal
					End If

					lLB = lLB - 1
				Next i

				afRWIHigh(n) = fHRSum
				' The low index is stored negated so it sits below zero.
				afRWILow(n) = -fLRSum

				' Only the part of each maximum above 1 enters the sum. For example, high 1.4 and
				' low 0.8 give a sum of 0.4 - 0 = 0.4.
				If fHRSum > 1 Then
					fHRSum = fHRSum - 1
				Else
					fHRSum = 0
				End If

				If (fLRSum > 1) Then
					fLRSum = fLRSum - 1
				Else
					fLRSum = 0
				End If

				afRWISum(n) = (fHRSum - fLRSum)

				'Recalculate the averaged 1 period true range
				For j = 0 To nLBMax - 1
					afAverage(j) = afAverage(j) * (j + 1)
					afAverage(j) = afAverage(j) + afATR(n)
					afAverage(j) = afAverage(j) - afATR(n - (j + 1))
					afAverage(j) = afAverage(j) / (j + 1)
				Next j
			Next n

			indRandomWalk = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Rolling least-squares regression of afData against anX over the last nPeriods points. The
	''' window sums are updated incrementally, so each bar costs constant time; nNumRec of 1 or less
	''' returns False.
	''' </summary>
	Public Overrides Function indLeastSquaresFit(nStartRec As Integer, nNumRec As Integer, ByRef anX() As Integer, ByRef afData() As Single, nPeriods As Integer, ByRef afSlope() As Single, ByRef afIntercept() As Single) As Boolean
		Dim i As Integer
		Dim dSumX As Double
		Dim dSumY As Double
		Dim dSumXX As Double
		Dim dSumXY As Double
		Dim dTemp As Double
		Dim sNativeInfo As String = String.Empty

		Try
			If nNumRec > 1 Then
				If nPeriods <= nStartRec + nNumRec And nPeriods > 0 Then
					ReDim Preserve afSlope(nStartRec + nNumRec - 1)
					ReDim Preserve afIntercept(nStartRec + nNumRec - 1)

					' Without an X series, the record index is used as x. Because anX is ByRef,
					' the caller receives this array.
					If anX Is Nothing Then
						ReDim anX(nStartRec + nNumRec - 1)

						For i = nStartRec To nStartRec + nNumRec - 1
							anX(i) = i
						Next i
					End If

					For i = nStartRec To nStartRec + nNumRec - 1
						' Once nPeriods points have been added, the oldest point leaves before the
						' new one enters, so the sums always span exactly nPeriods points. Earlier
						' bars hold fewer points while the formulas still use nPeriods as the
						' count.
						If i >= nStartRec + nPeriods Then
							'Insert new data and remove first item
							dSumX = dSumX - anX(i - nPeriods)
							dSumY = dSumY - afData(i - nPeriods)
							dSumXX = dSumXX - anX(i - nPeriods) * anX(i - nPeriods)
							dSumXY = dSumXY - (anX(i - nPeriods) * afData(i - nPeriods))
						End If

						dSumX = dSumX + anX(i)
						dSumY = dSumY + afData(i)
						dSumXX = dSumXX + (anX(i) * anX(i))
						dSumXY = dSumXY + (anX(i) * afData(i))
						' dTemp is the slope denominator n*Sxx - Sx^2. For nPeriods=3, x=0,1,2 and
						' y=1,3,5: Sx=3, Sy=9, Sxx=5 and Sxy=13, so dTemp=6, slope=(39-27)/6=2 and
						' intercept=(9-6)/3=1.
						dTemp = (1.0R * nPeriods * dSumXX) - (dSumX * dSumX)

						If dTemp <> 0 Then
							afSlope(i) = ((1.0R * nPeriods * dSumXY) - (dSumX * dSumY)) / dTemp
						Else
							' A zero denominator carries the previous slope forward. The test uses
							' the absolute index, so at nStartRec>0 the slope comes from the
							' array's preserved earlier contents.
							If i > 0 Then
								afSlope(i) = afSlope(i - 1)
							Else
								afSlope(i) = 0
							End If
						End If

						afIntercept(i) = (dSumY - (afSlope(i) * dSumX)) / (1.0R * nPeriods)
					Next i

					' Special case to handle data source page up
					afIntercept(nStartRec) = afData(nStartRec)

					indLeastSquaresFit = True

				Exit Function
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Price mode smooths the ratio target/reference with an EMA over nPeriods. The other mode
	''' divides each series' nPeriods-bar change ratio by the other's.
	''' </summary>
	Public Overrides Function indRelativeStrength(nStartRec As Integer, nNumRec As Integer, nPeriods As Integer, nUnitType As enuUnitType, ByRef afTargetClose As Single(), ByRef afReferenceClose As Single(), ByRef afRelativeStrength As Single()) As Boolean
		Dim i As Integer
		Dim afX() As Single
		Dim afTarget() As Single
		Dim afReference() As Single
		Dim bRetVal As Boolean
		Dim sNativeInfo As String = String.Empty

		Try
			indRelativeStrength = False
			If nNumRec > 0 Then
				ReDim afX(nStartRec + nNumRec - 1)
				ReDim afTarget(nStartRec + nNumRec - 1)
				ReDim afReference(nStartRec + nNumRec - 1)
				ReDim afRelativeStrength(nStartRec + nNumRec - 1)

				If nUnitType = enuUnitType.enuUnitPrice Then
					' This loop starts at 0 rather than nStartRec, so the EMA receives ratios for
					' every bar up to the end of the range.
					For i = 0 To nStartRec + nNumRec - 1
						' A reference that is missing or zero makes the ratio 0 instead of
						' dividing.
						If (afReferenceClose(i) <> FLT_FLOOR) _
						 And (afReferenceClose(i) <> 0) Then
							afX(i) = afTargetClose(i) / afReferenceClose(i)
						Else
							afX(i) = 0
						End If
					Next i

					bRetVal = indExpMovAvg(nStartRec, nNumRec, afX, nPeriods, afRelativeStrength)
				Else
					' A negative period is clamped to 0, which compares each bar with itself.
					nPeriods = Max(nPeriods, 0)

					' The loop starts at absolute index nPeriods, so earlier bars stay 0 from
					' ReDim. Example with nPeriods=2: target 10 to 12 gives 1.2, reference 20 to
					' 22 gives 1.1, and the strength is 1.2/1.1 ≈ 1.09.
					For i = nPeriods To nStartRec + nNumRec - 1
						If (afTargetClose(i) <> FLT_FLOOR) _
						 And (afTargetClose(i - nPeriods) <> 0) Then
							afTarget(i) = afTargetClose(i) / afTargetClose(i - nPeriods)
						Else
							afTarget(i) = 0
						End If

						If (afReferenceClose(i) <> FLT_FLOOR) _
						 And (afReferenceClose(i - nPeriods) <> 0) Then
							afReference(i) = afReferenceClose(i) / afReferenceClose(i - nPeriods)
						Else
							afReference(i) = 0
						End If

						If afReference(i) <> 0 Then
							afRelativeStrength(i) = afTarget(i) / afReference(i)
						Else
							afRelativeStrength(i) = 0
						End If
					Next i

					bRetVal = True
				End If

				indRelativeStrength = bRetVal

				Exit Function
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' RSI is computed by the native routine, which receives the elements at lStartRec of both
	''' arrays together with lNumRec. nPeriods must be at most the last index of the range.
	''' </summary>
	Public Overrides Function indRelStrengthIndex(lStartRec As Integer, lNumRec As Integer, ByRef afClose As Single(), nPeriods As Integer, ByRef afRSI As Single()) As Boolean
		Dim sNativeInfo As String = String.Empty

		Try
			If lNumRec > 0 Then
				If (nPeriods <= lStartRec + lNumRec - 1) And (nPeriods > 0) Then
					' Preserve keeps the values already stored before lStartRec.
					ReDim Preserve afRSI(lStartRec + lNumRec - 1)

					indRelStrengthIndex = indRelStrengthIndexCPP(afClose(lStartRec), nPeriods, afRSI(lStartRec), lNumRec) <> 0

					Exit Function
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Cumulative mean from nStartRec onward, so closes 2, 4, 6 give 2, 3, 4. Values before
	''' nStartRec are preserved, and nNumRec below 1 returns False.
	''' </summary>
	Public Overrides Function indRunningAveragePrice(nStartRec As Integer, nNumRec As Integer, ByRef afClose As Single(), ByRef afRunAvgPrice As Single()) As Boolean
		Dim nCounter As Integer
		Dim i As Integer
		Dim fVal As Single
		Dim sNativeInfo As String = String.Empty

		Try
			If nNumRec >= 1 Then
				ReDim Preserve afRunAvgPrice(nStartRec + nNumRec - 1)

				nCounter = 1

				For i = nStartRec To nStartRec + nNumRec - 1
					fVal = fVal + afClose(i)
					afRunAvgPrice(i) = fVal / nCounter
					nCounter = nCounter + 1
				Next i

				indRunningAveragePrice = True

				Exit Function
			End If

			indRunningAveragePrice = False
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	Public Overrides Function indSimpleMovAvg(lStartRec As Integer, lNumRec As Integer, ByRef afData As Single(), nPeriods As Integer, ByRef afMovAvg As Single()) As Boolean
		Dim i As Integer
		Dim afTemp() As Single
		Dim bRetVal As Boolean
		Dim sNativeInfo As String = String.Empty

		Try
			If lNumRec > 0 Then
				' afData must reach the last record, and nPeriods may not exceed the number of
				' elements up to that record.
				If (nPeriods <= (lStartRec + lNumRec)) And (nPeriods > 0) Then
					If (lStartRec + lNumRec) <= afData.Length Then
						ReDim Preserve afMovAvg(lStartRec + lNumRec - 1)

						' Starting at the array head, the native routine writes straight into the
						' output.
						If lStartRec <= 0 Then
							indSimpleMovAvg = indSimpleMovAvgCPP(afData(lStartRec), nPeriods, afMovAvg(lStartRec), lNumRec) <> 0
						Else
							' Otherwise the native routine writes into a scratch array, and only
							' bars from lStartRec+nPeriods-1 onward are copied. For example, with
							' lStartRec=10 and nPeriods=3 the copy starts at 12, and bars 10 and
							' 11 keep their preserved contents.
							ReDim afTemp(lStartRec + lNumRec - 1)

							bRetVal = indSimpleMovAvgCPP(afData(lStartRec), nPeriods, afTemp(lStartRec), lNumRec) <> 0

							If bRetVal Then
								For i = (lStartRec + nPeriods - 1) To (lStartRec + lNumRec - 1)
									afMovAvg(i) = afTemp(i)
								Next i
							End If

							indSimpleMovAvg = bRetVal
						End If

						Exit Function
					End If
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Builds bands at regression value ± 2*standard error/sqrt(regression value), smooths the
	''' lower band, regression curve and upper band with an nSmoothingP SMA, then shifts all three
	''' right by nOffset bars.
	''' </summary>
	Public Overrides Function indStandardErrorBands(nStartRec As Integer, nNumRec As Integer, ByRef afPrice As Single(), nLRPeriods As Integer, nSmoothingP As Integer, nOffset As Integer, ByRef afLower As Single(), ByRef afMid As Single(), ByRef afUpper As Single()) As Boolean
		Dim i As Integer
		Dim fStdErrRoot As Single
		Dim afSE() As Single
		Dim afTLH() As Single
		Dim afTLL() As Single
		Dim afLR() As Single
		Dim bRetVal As Boolean
		Dim sNativeInfo As String = String.Empty

		Try
			If nNumRec <= 0 Then
				indStandardErrorBands = False
				Exit Function
			End If

			If nLRPeriods <= 1 Then
				indStandardErrorBands = False
				Exit Function
			End If

			If nSmoothingP <= 0 Then
				indStandardErrorBands = False
				Exit Function
			End If

			If nOffset < 0 Then
				indStandardErrorBands = False
				Exit Function
			End If

			' afLR and afSE are allocated by the called functions.
			bRetVal = indLinearRegressionCurve(nStartRec, nNumRec, afPrice, nLRPeriods, afLR)
			If Not bRetVal Then
				Exit Function
			End If

			bRetVal = indStdErrReg(nStartRec, nNumRec, afPrice, nLRPeriods, afSE)
			If Not bRetVal Then
				Exit Function
			End If

			ReDim afTLH(nStartRec + nNumRec - 1)
			ReDim afTLL(nStartRec + nNumRec - 1)

			' Until the regression window fills, both bands equal the regression value.
			For i = nStartRec To nStartRec + nLRPeriods - 2
				afTLH(i) = afLR(i)
				afTLL(i) = afLR(i)
			Next i

			For i = (nStartRec + nLRPeriods - 1) To (nStartRec + nNumRec - 1)
				' The square root needs a positive regression value. For example, LR=100 and SE=5
				' give bands 101 and 99; a non-positive value repeats the previous bar's bands.
				If afLR(i) > 0 Then
					fStdErrRoot = Sqrt(afLR(i))

					afTLH(i) = afLR(i) + (2 * afSE(i) / fStdErrRoot)
					afTLL(i) = afLR(i) - (2 * afSE(i) / fStdErrRoot)
				Else
					' Because the guard requires nLRPeriods > 1, i-1 is at least nStartRec here
					' and was set by the warm-up loop or an earlier pass.
					afTLH(i) = afTLH(i - 1)
					afTLL(i) = afTLL(i - 1)
				End If
			Next i

			bRetVal = indSimpleMovAvg(nStartRec, nNumRec, afTLL, nSmoothingP, afLower)
			If Not bRetVal Then
				Exit Function
			End If

			bRetVal = indSimpleMovAvg(nStartRec, nNumRec, afLR, nSmoothingP, afMid)
			If Not bRetVal Then
				Exit Function
			End If

			bRetVal = indSimpleMovAvg(nStartRec, nNumRec, afTLH, nSmoothingP, afUpper)
			If Not bRetVal Then
				Exit Function
			End If

			If nOffset > 0 Then
				' The loop copies from the end backwards so no source value is overwritten before
				' it is read. With nOffset=2, out(i) takes out(i-2), and the first two bars become
				' FLT_FLOOR.
				For i = (nStartRec + nNumRec - 1) To (nStartRec + nOffset) Step -1
					afLower(i) = afLower(i - nOffset)
					afMid(i) = afMid(i - nOffset)
					afUpper(i) = afUpper(i - nOffset)
				Next i

				For i = nStartRec To nStartRec + nOffset - 1
					afLower(i) = FLT_FLOOR
					afMid(i) = FLT_FLOOR
					afUpper(i) = FLT_FLOOR
				Next i
			End If

			indStandardErrorBands = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Population standard deviation, taken as the square root of indVariance's result for each
	''' bar.
	''' </summary>
	Public Overrides Function indStdDev(nStartRec As Integer, nNumRec As Integer, ByRef afData As Single(), nPeriods As Integer, ByRef afStdDev As Single()) As Boolean
		Dim bRetVal As Boolean
		Dim afVar() As Single
		Dim nRange As Integer
		Dim i As Integer
		Dim sNativeInfo As String = String.Empty

		Try
			bRetVal = indVariance(nStartRec, nNumRec, afData, nPeriods, afVar)
			If Not bRetVal Then
				indStdDev = False
				Exit Function
			End If

			ReDim Preserve afStdDev(nStartRec + nNumRec - 1)
			' Min stops the FLT_FLOOR fill at the range end when nPeriods exceeds nNumRec; in that
			' case the square-root loop below does not run.
			nRange = Min(nStartRec + nPeriods - 2, nStartRec + nNumRec - 1)

			For i = nStartRec To nRange
				afStdDev(i) = FLT_FLOOR
			Next i

			For i = (nStartRec + nPeriods - 1) To (nStartRec + nNumRec - 1)
				afStdDev(i) = Sqrt(afVar(i))
			Next i

			indStdDev = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Sample standard deviation, which rescales the population variance by n/(n-1).
	''' </summary>
	Public Overrides Function indStdDevSample(nStartRec As Integer, nNumRec As Integer, ByRef afData As Single(), nPeriods As Integer, ByRef afStdDev As Single()) As Boolean
		Dim bRetVal As Boolean
		Dim afVar() As Single
		Dim nRange As Integer
		Dim i As Integer
		Dim sNativeInfo As String = String.Empty

		Try
			'Note that the sample standard deviation algorithm sometimes
			' sampled Nbars + 1 to smooth the result.  (Allegedly.) 
			If nPeriods <= 1 Then
				indStdDevSample = False
				Exit Function
			End If

			bRetVal = indVariance(nStartRec, nNumRec, afData, nPeriods, afVar)
			If Not bRetVal Then
				indStdDevSample = False
				Exit Function
			End If

			ReDim Preserve afStdDev(nStartRec + nNumRec - 1)
			nRange = Min(nStartRec + nPeriods - 2, nStartRec + nNumRec - 1)

			For i = nStartRec To nRange
				afStdDev(i) = FLT_FLOOR
			Next i

			For i = (nStartRec + nPeriods - 1) To (nStartRec + nNumRec - 1)
				' For example, nPeriods=4 and variance 3 give sqrt(3*4/3) = 2.
				afStdDev(i) = Sqrt(afVar(i) * nPeriods / (nPeriods - 1))
			Next i

			indStdDevSample = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Standard error of regression, computed by the native routine on the range starting at
	''' lStartRec, with the same guards and output handling as the RSI function.
	''' </summary>
	Public Overrides Function indStdErrReg(lStartRec As Integer, lNumRec As Integer, ByRef afData As Single(), nPeriods As Integer, ByRef afStdErr As Single()) As Boolean
		Dim sNativeInfo As String = String.Empty

		Try
			If lNumRec > 0 Then
				If (nPeriods <= lStartRec + lNumRec - 1) And (nPeriods > 0) Then
					ReDim Preserve afStdErr(lStartRec + lNumRec - 1)

					indStdErrReg = indStdErrRegCPP(afData(lStartRec), nPeriods, afStdErr(lStartRec), lNumRec) <> 0

					Exit Function
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Pearson correlation per bar: covariance divided by the product of the two standard
	''' deviations, kept within -1..1. Both inputs must reach the last record and be at least
	''' nPeriods long.
	''' </summary>
	Public Overrides Function indCorrelation(nStartRec As Integer, nNumRec As Integer, afData1 As Single(), afData2 As Single(), nPeriods As Integer, ByRef afCorrelation As Single()) As Boolean
		Dim bRetVal As Boolean
		Dim afNCoVar() As Single
		Dim afStdDev1() As Single
		Dim afStdDev2() As Single
		Dim i As Integer
		Dim sNativeInfo As String = String.Empty

		Try
			If (nStartRec + nNumRec) > afData1.Length Then
				indCorrelation = False
				Exit Function
			End If

			If (nStartRec + nNumRec) > afData2.Length Then
				indCorrelation = False
				Exit Function
			End If

			If nPeriods > afData1.Length Then
				indCorrelation = False
				Exit Function
			End If

			If nPeriods > afData2.Length Then
				indCorrelation = False
				Exit Function
			End If

			bRetVal = indCoVariance(nStartRec, nNumRec, afData1, afData2, nPeriods, afNCoVar)
			If Not bRetVal Then
				indCorrelation = False
				Exit Function
			End If

			bRetVal = indStdDev(nStartRec, nNumRec, afData1, nPeriods, afStdDev1)
			If Not bRetVal Then
				indCorrelation = False
				Exit Function
			End If

			bRetVal = indStdDev(nStartRec, nNumRec, afData2, nPeriods, afStdDev2)
			If Not bRetVal Then
				indCorrelation = False
				Exit Function
			End If

			ReDim afCorrelation(nStartRec + nNumRec - 1)

			For i = nStartRec To nStartRec + nNumRec - 1
				' The test uses the absolute index, so bars before nPeriods get 0, as do bars
				' where either series has zero deviation.
				If (i >= nPeriods) And (afStdDev1(i) <> 0) _
				  And (afStdDev2(i) <> 0) Then
					afCorrelation(i) = afNCoVar(i) / (afStdDev1(i) * afStdDev2(i))
				Else
					afCorrelation(i) = 0
				End If

				' The clamp keeps the quotient within the range a correlation coefficient can
				' take.
				If afCorrelation(i) > 1 Then
					afCorrelation(i) = 1
				End If

				If afCorrelation(i) < -1 Then
					afCorrelation(i) = -1
				End If
			Next i

			indCorrelation = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Correlates the one-bar rates of change of two equal-length series rather than their price
	''' levels.
	''' </summary>
	Public Overrides Function indCorrelationNormalized(nStartRec As Integer, nNumRec As Integer, afTargetClose As Single(), afReferenceClose As Single(), nPeriods As Integer, ByRef afCorrelation As Single()) As Boolean
		Dim afTargetROC() As Single
		Dim afReferenceROC() As Single
		Dim bRetVal As Boolean
		Dim nCtr As Integer
		Dim sNativeInfo As String = String.Empty

		Try
			If nNumRec <= 0 Then
				indCorrelationNormalized = False
				Exit Function
			End If

			If afTargetClose Is Nothing _
			 Or afReferenceClose Is Nothing Then
				indCorrelationNormalized = False
				Exit Function
			End If

			If afTargetClose.Length <> afReferenceClose.Length Then
				indCorrelationNormalized = False
				Exit Function
			End If

			bRetVal = indPriceRateOfChange(nStartRec, nNumRec, afTargetClose, 1, afTargetROC)
			If Not bRetVal Then
				indCorrelationNormalized = False
				Exit Function
			End If

			bRetVal = indPriceRateOfChange(nStartRec, nNumRec, afReferenceClose, 1, afReferenceROC)
			If Not bRetVal Then
				indCorrelationNormalized = False
				Exit Function
			End If

			' FLT_FLOOR markers from the rate-of-change step become 0 so they enter the
			' correlation as ordinary values.
			For nCtr = nStartRec To nStartRec + nNumRec - 1
				If afTargetROC(nCtr) = FLT_FLOOR Then
					afTargetROC(nCtr) = 0
				End If

				If afReferenceROC(nCtr) = FLT_FLOOR Then
					afReferenceROC(nCtr) = 0
				End If
			Next nCtr

			' The range starts one bar later with one fewer record, leaving out its first bar.
			bRetVal = indCorrelation(nStartRec + 1, nNumRec - 1, afTargetROC, afReferenceROC, nPeriods, afCorrelation)

			indCorrelationNormalized = bRetVal
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

End Class
