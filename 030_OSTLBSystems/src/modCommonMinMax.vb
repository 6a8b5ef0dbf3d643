Public Module modCommonMinMax
	
#Region "Abstract"
' Module for high / lows
' should move to nsdpCommon
#End Region
	
#Region "Helpers"
	''' <summary>
	''' Marker for an erased point, the most negative Single. Values already equal to it on input
	''' are skipped, so a caller can pre-mask records.
	''' </summary>
	Private Const FLT_FLOOR As Single = -3.4028235E+38F
	Private Const ALMOST_ZERO As Double = 0.000001
	
	''' <summary>
	''' Finds the local maxima and marks the other values as SHRT_MIN or FLT_FLOOR
	''' this code was written originally in VB6 IIV
	''' </summary>
	''' <param name="afDataHi"></param>
	''' <remarks></remarks>
	Public Sub FindMaximaFirstEq(ByRef afDataHi() As Single)
		'------------------------------------------------------------------------------------------------------
		'   support for this method...
		'   we find flat peaks...
		'   this method is a replacement for the one that IIV used in VB6.
		'   in IIV, the SetFlatPeaks method was not called for Finds so flat peaks were not support
		'------------------------------------------------------------------------------------------------------
		
		Dim bFirstTime As Boolean
		Dim bFirstPass As Boolean
		Dim nTempDI As Integer
		Dim fStartMaxima As Double
		Dim nI, nEnd, nFlatEndMaxima As Integer
		Dim nStartMaximaPrevRec As Integer
		Dim nPrevRecord As Integer
		
		' Keeps one point per local high and erases the rest. Examples: 1,3,3,2 becomes F,3,F,F,
		' keeping the first of equal highs; 1,2,3 becomes F,F,3; 3,1,1,2 becomes 3,F,F,2.
		nEnd = UBound(afDataHi)
		nI = 0
		nTempDI = -1
		bFirstPass = True
		
		' Skips leading markers. If every entry is marked, the scan stops on the last one and
		' nothing changes. The array must hold at least one element.
		Do Until nI >= nEnd OrElse Not IsZero(afDataHi(nI) - FLT_FLOOR)
			nI = nI + 1
		Loop
		fStartMaxima = afDataHi(nI)
		nFlatEndMaxima = nI
		nStartMaximaPrevRec = nI
		
		For nPrevRecord = nI + 1 To nEnd
			If Not IsZero(afDataHi(nPrevRecord) - FLT_FLOOR) Then
				' An equal value right after a drop, or right after the first point, counts as
				' part of the descent and is erased.
				If ((afDataHi(nPrevRecord) < fStartMaxima) Or (afDataHi(nPrevRecord) = fStartMaxima And bFirstPass)) Then
					
					If (afDataHi(nPrevRecord) < fStartMaxima) Then nStartMaximaPrevRec = -1
					
					fStartMaxima = afDataHi(nPrevRecord)
					afDataHi(nPrevRecord) = FLT_FLOOR
					nTempDI = -1
					nFlatEndMaxima = nPrevRecord
					bFirstPass = True
					
				Else
					If (afDataHi(nPrevRecord) = fStartMaxima) Then
						If (nTempDI = -1) Then
							nTempDI = nFlatEndMaxima
						End If
						afDataHi(nPrevRecord) = FLT_FLOOR
						
					Else
						If (nTempDI <> -1) Then
							afDataHi(nTempDI) = FLT_FLOOR
							nTempDI = -1
						ElseIf (nStartMaximaPrevRec <> -1) Then
							afDataHi(nStartMaximaPrevRec) = FLT_FLOOR
							nStartMaximaPrevRec = -1
						End If
						
						fStartMaxima = afDataHi(nPrevRecord)
						If bFirstTime Then
							bFirstTime = False
						Else
							afDataHi(nFlatEndMaxima) = FLT_FLOOR
						End If
					End If
					
					nFlatEndMaxima = nPrevRecord
					bFirstPass = False
				End If
			End If
		Next nPrevRecord
	End Sub
	''' <summary>
	''' PREFERRED - Finds the local maxima and marks the other values as SHRT_MIN or FLT_FLOOR.
	''' this code was written originally in VB6 IIV
	''' </summary>
	''' <param name="afDataLo"></param>
	''' <remarks></remarks>
	Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single)
		FindMinimaFirstEq(afDataLo, UBound(afDataLo))
	End Sub
	''' <summary>
	''' Finds the local maxima and marks the other values as SHRT_MIN or FLT_FLOOR.
	''' this code was written originally in VB6 IIV
	''' </summary>
	''' <param name="afDataLo"></param>
	''' <remarks></remarks>
	Public Sub FindMinimaFirstEq(ByRef afDataLo() As Single, ByVal nUBound As Integer)
		' same as FindLowPeaks except for making last point higher than previouse for EQUALS.
		
		Dim bFirstPass As Boolean
		Dim fStartMinima As Double
		Dim nI As Integer
		Dim nTempDI As Integer
		Dim nFlatEndMinima As Integer
		Dim nStartMinimaPrevRec As Integer
		Dim nPrevRecord As Integer
		
		' Mirror of the maxima scan, keeping one point per local low, and only indices 0 to
		' nUBound are looked at. Survivors keep their values, so a minimum search over the result
		' must skip FLT_FLOOR entries, which are lower than any price.
		nI = 0
		nTempDI = -1
		bFirstPass = True
		
		Do Until nI >= nUBound OrElse Not IsZero(afDataLo(nI) - FLT_FLOOR)
			nI = nI + 1
		Loop
		fStartMinima = afDataLo(nI)
		nFlatEndMinima = nI
		nStartMinimaPrevRec = nI
		
		For nPrevRecord = nI + 1 To nUBound
			If Not IsZero(afDataLo(nPrevRecord) - FLT_FLOOR) Then
				If (afDataLo(nPrevRecord) > fStartMinima) Or (afDataLo(nPrevRecord) = fStartMinima And bFirstPass) Then
					If (afDataLo(nPrevRecord) > fStartMinima) Then nStartMinimaPrevRec = -1
					fStartMinima = afDataLo(nPrevRecord)
					afDataLo(nPrevRecord) = FLT_FLOOR
					nTempDI = -1
					nFlatEndMinima = nPrevRecord
					bFirstPass = True
				Else
					If (afDataLo(nPrevRecord) = fStartMinima) Then
						If (nTempDI = -1) Then
							nTempDI = nFlatEndMinima
						End If
						afDataLo(nPrevRecord) = FLT_FLOOR
						
					Else
						If (nTempDI <> -1) Then
							afDataLo(nTempDI) = FLT_FLOOR
							nTempDI = -1
						ElseIf (nStartMinimaPrevRec <> -1) Then
							afDataLo(nStartMinimaPrevRec) = FLT_FLOOR
							nStartMinimaPrevRec = -1
						End If
						fStartMinima = afDataLo(nPrevRecord)
						afDataLo(nFlatEndMinima) = FLT_FLOOR
					End If
					nFlatEndMinima = nPrevRecord
					bFirstPass = False
				End If
			End If
		Next nPrevRecord
	End Sub
	  
	''' <summary>
	''' Only an exact FLT_FLOOR passes here, since neighbouring Single values that large differ by
	''' far more than 1e-6.
	''' </summary>
	Private Function IsZero(ByVal fArg As Double) As Boolean
		Return (Math.Abs(fArg) < ALMOST_ZERO)
	End Function
#End Region
End Module
