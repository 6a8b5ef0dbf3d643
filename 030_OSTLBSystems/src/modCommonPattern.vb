' Collects detected chart patterns into a caller-owned SortedList and turns them into result or
' data arrays, alongside slope, term, distance and ATR band helpers. Both AddNewPattern overloads
' fill a structPatterns, filter it by the enuPatterns mode and store it under its
' structPatternKey. Because that key implements IComparable, the SortedList keeps entries ordered
' by end record, then start record, then type. GetResults and GetData later walk that order, so
' both output arrays share the same sequence. RebuildPattern goes the other way, restoring a
' structPatterns from a stored result by looking its records up by date.
Imports System.Diagnostics
Imports EldeLin.CPatternBase
Imports EldeLin

Public Module modCommonPattern
    Public Const nLOW = 0
    Public Const nHIGH = 1

    ''' <summary>
    ''' Precondition: the caller has already set tKey and nFormRec on tPattern, and both key records
    ''' must lie in 0 to NumRec-1 of oDP.
    ''' </summary>
    Public Sub AddNewPattern(ByRef tPattern As structPatterns, ByRef slPatternData As SortedList, ByVal oDP As EldeLin.CNSDPBase, ByVal nPatternsToReturn As enuPatterns)
        Debug.Assert(Not slPatternData Is Nothing)
        ' The three dates are written into the caller's structure before any filtering, so they
        ' are set even when the pattern is then rejected.
        tPattern.dStartDate = oDP.Date(tPattern.tKey.nStartRec)
        tPattern.dFormDate = oDP.Date(tPattern.nFormRec)
        tPattern.dEndDate = oDP.Date(tPattern.tKey.nEndRec)

        Debug.Assert(tPattern.tKey.nStartRec >= 0 And tPattern.tKey.nStartRec < oDP.NumRec)
        Debug.Assert(tPattern.tKey.nEndRec >= 0 And tPattern.tKey.nEndRec < oDP.NumRec)
        Debug.Assert(Not slPatternData.Contains(tPattern.tKey))
        ' In release builds a duplicate key is skipped silently, so the first pattern stored under
        ' a key is kept and never overwritten.
        If Not slPatternData.Contains(tPattern.tKey) Then
            ' Formed patterns are always added, and every type is added under
            ' enuPatternsReturnAll. Forming patterns are added only under
            ' enuPatternsFormedAndFormingOnly. For example, with enuPatternsFormedOnly a forming
            ' pattern fails both tests and the sub exits without touching the list.
            If Not (tPattern.tKey.nType = enuPatternType.enuPatternFormed Or nPatternsToReturn = enuPatterns.enuPatternsReturnAll) Then
                If Not (nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And _
                        tPattern.tKey.nType = enuPatternType.enuPatternForming) Then Exit Sub
            End If
            slPatternData.Add(tPattern.tKey, tPattern)
        End If
    End Sub

    ''' <summary>
    ''' Builds a new structPatterns from the separate values, with dates looked up through oDP, and
    ''' then applies the same duplicate check and mode filter as the other overload.
    ''' </summary>
    Public Sub AddNewPattern(ByVal nTerm As EldeLin.enuTerm, _
                             ByVal sPatternCode As String, ByVal sSlopeCode As String, ByVal sTimeCode As String, _
                             ByVal sPatternKey As String, ByVal sPatternDesc As String, ByVal sPatternName As String, _
                             ByVal nStartRec As Integer, ByVal nFormRec As Integer, ByVal nEndRec As Integer, _
                             ByVal nType As EldeLin.CPatternBase.enuPatternType, ByVal nDirection As EldeLin.CPatternBase.enuSignalSign, _
                             ByVal oBlob As Object, ByVal anBlob() As Byte, _
                             ByRef slPatternData As SortedList, ByVal oDP As EldeLin.CNSDPBase, ByVal afMeasurements() As Single, _
                             ByVal nPatternsToReturn As enuPatterns, ByVal nMinDistance As Integer, ByVal nMaxDistance As Integer)

        Dim tPattern As structPatterns
        Debug.Assert((Not (slPatternData Is Nothing)))
        With tPattern
            .tKey.nStartRec = nStartRec
            .tKey.nEndRec = nEndRec
            .tKey.nType = nType
            .nFormRec = nFormRec
            .dStartDate = oDP.Date(nStartRec)
            .dFormDate = oDP.Date(nFormRec)
            .dEndDate = oDP.Date(nEndRec)
            .nMinDistanceBtwPoints = nMinDistance
            .nMaxDistanceBtwPoints = nMaxDistance
            .nDirection = nDirection
            .sDescription = sPatternDesc
            .sPatternName = sPatternName
            .sPatternKey = sPatternKey
            .nTerm = nTerm
            .sPatternCode = sPatternCode
            .sSlopeCode = sSlopeCode
            .sTimeCode = sTimeCode
            .oBlob = oBlob
            .anBlobData = anBlob
            .afMeasurments = afMeasurements
        End With

        Debug.Assert(tPattern.tKey.nStartRec >= 0 And tPattern.tKey.nStartRec < oDP.NumRec)
        Debug.Assert(tPattern.tKey.nEndRec >= 0 And tPattern.tKey.nEndRec < oDP.NumRec)
        Debug.Assert(Not slPatternData.Contains(tPattern.tKey))
        If Not slPatternData.Contains(tPattern.tKey) Then
            If Not (tPattern.tKey.nType = enuPatternType.enuPatternFormed Or nPatternsToReturn = enuPatterns.enuPatternsReturnAll) Then
                If Not (nPatternsToReturn = enuPatterns.enuPatternsFormedAndFormingOnly And _
                        tPattern.tKey.nType = enuPatternType.enuPatternForming) Then Exit Sub
            End If
            slPatternData.Add(tPattern.tKey, tPattern)
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing instead of an empty array when the list is Nothing or has no entries, so
    ''' callers must test for Nothing before reading.
    ''' </summary>
    Public Function GetResults(ByRef slPatternData As SortedList) As EldeLin.CPatternBase.TypePatternResult()
        If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then
            Return Nothing
        Else
            ' The upper bound is Count-1, so the array holds exactly one element per stored
            ' pattern, in the list's key order.
            Dim atResults(slPatternData.Count - 1) As EldeLin.CPatternBase.TypePatternResult
            Dim nF As Integer
            Dim tPattern As structPatterns
            For nF = 0 To slPatternData.Count - 1
                tPattern = CType(slPatternData.GetByIndex(nF), structPatterns)
                atResults(nF) = tPattern.CopyToPatternResult()
            Next nF
            Return atResults
        End If
    End Function

    ''' <summary>
    ''' Follows the same rules as GetResults, including the Nothing return for an empty list. Each
    ''' element comes from CopyToPatternData, in the same key order.
    ''' </summary>
    Public Function GetData(ByRef slPatternData As SortedList) As EldeLin.CPatternBase.TypePatternData()
        If slPatternData Is Nothing OrElse slPatternData.Count = 0 Then
            Return Nothing
        Else
            Dim atData(slPatternData.Count - 1) As EldeLin.CPatternBase.TypePatternData
            Dim nF As Integer
            Dim tPattern As structPatterns
            For nF = 0 To slPatternData.Count - 1
                tPattern = CType(slPatternData.GetByIndex(nF), structPatterns)
                atData(nF) = tPattern.CopyToPatternData()
            Next nF
            Return atData
        End If
    End Function

#Region "Enums and Structs"
	''' <summary>
	''' Only AddNewPattern reads these values, to decide whether a pattern enters the list.
	''' </summary>
	Public Enum enuPatterns
		enuPatternsFormedOnly = -1
		enuPatternsReturnAll = 0
		enuPatternsFormedAndFormingOnly = 1
	End Enum
	
	''' <summary>
	''' Holds one detected pattern. tKey is its identity in the SortedList, and the three dates
	''' mirror the start, form and end records through oDP.Date.
	''' </summary>
	Public Structure structPatterns
		
		Public tKey As structPatternKey
		
		Public dEndDate As Date
		Public dStartDate As Date
		Public dFormDate As Date
		
		Public nFormRec As Integer
		Public nDirection As EldeLin.CPatternBase.enuSignalSign
		Public nTerm As EldeLin.enuTerm
		
		Public sPatternCode As String
		Public sSlopeCode As String
		Public sTimeCode As String
		Public sPatternKey As String
		Public oBlob As Object
		Public anBlobData() As Byte
		
		Public sDescription As String
		Public sPatternName As String
		
		Public nMinDistanceBtwPoints As Integer
		Public nMaxDistanceBtwPoints As Integer
		
		Public afMeasurments() As Single
		'=========================================
		Function CopyToPatternResult() As EldeLin.CPatternBase.TypePatternResult
			' The function name serves as the return variable. The blob and measurement arrays are
			' assigned by reference, so the result shares them with this structure.
			With CopyToPatternResult
				.anBlobData = anBlobData
				.dEndDate = dEndDate
				.dFormDate = dFormDate
				.dStartDate = dStartDate
				.nDirection = nDirection
				.nTerm = nTerm
				.nType = tKey.nType
				.sDescription = sDescription
				.sPatternKey = sPatternKey
				.sPatternName = sPatternName
				.afMeasurements = afMeasurments
			End With
		End Function
		
		Function CopyToPatternData() As EldeLin.CPatternBase.TypePatternData
			' Copies the record numbers and the pattern, slope and time codes. It omits the form
			' date and record, the text fields and the blob.
			With CopyToPatternData
				.dEndDate = dEndDate
				.dStartDate = dStartDate
				.nEndRec = tKey.nEndRec
				.nDirection = nDirection
				.nStartRec = tKey.nStartRec
				.nTerm = nTerm
				.sPatternCode = sPatternCode
				.sSlopeCode = sSlopeCode
				.sTimeCode = sTimeCode
				.nType = tKey.nType
			End With
		End Function
		
		'=========================================
		Public Function RebuildPattern(ByVal tResult As EldeLin.CPatternBase.TypePatternResult, ByVal oDP As EldeLin.CNSDPBase) As Boolean
			' Dates come straight from tResult. The start, end and form records are then found
			' again by looking those dates up in oDP.
			dStartDate = tResult.dStartDate
			dEndDate = tResult.dEndDate
			dFormDate = tResult.dFormDate
			tKey.nStartRec = oDP.FindRecordByDate(tResult.dStartDate)
			tKey.nEndRec = oDP.FindRecordByDate(tResult.dEndDate)
			tKey.nType = tResult.nType
			nFormRec = oDP.FindRecordByDate(tResult.dFormDate)
			nDirection = tResult.nDirection
			sDescription = tResult.sDescription
			sPatternKey = tResult.sPatternKey
			sPatternName = tResult.sPatternName
			
			Dim sTerm As String
			modPatternUtils.ParseThePatternKey(sPatternKey, sTerm, sPatternCode, sSlopeCode, sTimeCode)
			' Any term letter other than S, M or L leaves nTerm unchanged.
			Select Case sTerm
				Case "S"
					nTerm = enuTerm.enuTermShort
				Case "M"
					nTerm = enuTerm.enuTermMedium
				Case "L"
					nTerm = enuTerm.enuTermLong
			End Select
			
			anBlobData = tResult.anBlobData
			' Returns True when any of the three record lookups gave -1, so True signals that the
			' pattern could not be placed on oDP.
			RebuildPattern = tKey.nStartRec = -1 Or tKey.nEndRec = -1 Or nFormRec = -1
		End Function
	End Structure
	
	Partial Public Structure structPatternKey
		Implements IComparer, IComparable
		
		Public nStartRec As Integer 'OF THE PATTERN
		Public nEndRec As Integer 'OF THE PATTERN
		Public nType As EldeLin.CPatternBase.enuPatternType
		
		''' <summary>
		''' Delegates to Compare so that sorting through IComparable and through IComparer gives the
		''' same order.
		''' </summary>
		Public Function CompareTo(ByVal y As Object) As Integer Implements System.IComparable.CompareTo
			CompareTo = Compare(Me, y)
		End Function
		
		''' <summary>
		''' Orders keys by end record, then start record, then type.
		''' </summary>
		Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
			Dim tX As structPatternKey = CType(x, structPatternKey)
			Dim tY As structPatternKey = CType(y, structPatternKey)
			' For keys with end and start records (10, 5) and (10, 3), the end records tie, and
			' start 5 against 3 then sorts the first key after the second.
			Compare = tX.nEndRec.CompareTo(tY.nEndRec)
			If Compare = 0 Then Compare = tX.nStartRec.CompareTo(tY.nStartRec)
			If Compare = 0 Then Compare = tX.nType.CompareTo(tY.nType)
		End Function
	End Structure
#End Region
#Region "General Patterns"


    ''' <summary>
    ''' Weekly data is multiplied by 5, and minute data by (60 / Compression) * 6.5. Every
    ''' periodicity is then multiplied by 250. For example, a slope of 0.01 gives 2.5 on daily data
    ''' and 12.5 on weekly data. On 30-minute data it gives 0.01 * 2 * 6.5 * 250 = 32.5.
    ''' </summary>
    Public Function NormalizedSlope(ByVal oTLData As CTrendline.structData, ByVal fSlope As Single) As Single
        If oTLData.oDP.Periodicity = EldeLin.enuPeriodicity.enuPeriodWeekly Then
            fSlope *= 5
        ElseIf oTLData.oDP.Periodicity = EldeLin.enuPeriodicity.enuPeriodMinutes Then
            fSlope = fSlope * (60 / oTLData.oDP.Compression) * 6.5
        End If

        fSlope *= 250
        NormalizedSlope = fSlope
    End Function

    ''' <summary>
    ''' Joins the sign letter with the bucket's absolute value. For example, a slope of 0.1 gives
    ''' "P4", and a slope of 0 gives "Z0".
    ''' </summary>
    Public Function LineSlopeWithSign(ByVal dSlope As Double) As String
        Dim sr As String = ""
        Dim t As Integer = LineSlopeAsInteger(dSlope, sr)
        Return sr & Math.Abs(t)
    End Function

    ''' <summary>
    ''' Returns a value from -2 to 2 with P, Z, M used to store direction
    ''' </summary>
    ''' <param name="dSlope"></param>
    ''' <param name="sSign"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LineSlopeAsInteger(ByVal dSlope As Double, ByRef sSign As String) As Integer
        ' Buckets the line's angle in degrees rather than the raw slope.
        Dim dDeg As Double = LineSlopeInDegrees(dSlope)
        Dim nResult As Integer
        ' Angles up to 0.05 degrees give 0, up to 0.25 give ±1, and up to 1 give ±2. Beyond 1
        ' degree the value is round(deg/2.5) ± 2, so it can exceed 2. For example, 5.71 degrees
        ' gives 2 + 2 = 4. Math.Round rounds halves to even, so 6.25 degrees gives round(2.5) = 2,
        ' plus 2, which is 4.
        Select Case Math.Abs(dDeg)
            Case Is <= 0.05
                nResult = 0
            Case Is <= 0.25
                nResult = 1 * Math.Sign(dDeg)
            Case Is <= 1
                nResult = 2 * Math.Sign(dDeg)
            Case Else
                nResult = CInt(Math.Round(dDeg / 2.5)) + (2 * Math.Sign(dDeg))
        End Select

        ' The letter is P for a positive bucket, M for a negative one and Z for zero.
        sSign = IIf(Math.Sign(nResult) > 0, "P", IIf(Math.Sign(nResult) < 0, "M", "Z"))
        LineSlopeAsInteger = nResult
    End Function

    Public Function LineSlopeInDegrees(ByVal dSlope As Double) As Double
        Dim dDeg As Double = Math.Atan(dSlope) * (180.0 / Math.PI)
        Return dDeg
    End Function

    ''' <summary>
    ''' Lengths up to 16 are short, 17 to 32 are medium and above 32 are long. Zero and negative
    ''' lengths fall into short.
    ''' </summary>
    Public Function TermDesc(ByVal nLength As Integer) As enuTerm
        If nLength <= 16 Then TermDesc = enuTerm.enuTermShort
        If nLength > 16 And nLength <= 32 Then TermDesc = enuTerm.enuTermMedium
        If nLength > 32 Then TermDesc = enuTerm.enuTermLong
    End Function

    Public Function TermAsPivotTerm(ByVal nTerm As EldeLin.enuTerm) As EldeLin.enuTerm
        ' Returns the term unchanged.
        TermAsPivotTerm = nTerm
    End Function

    Public Function LengthDescriptor(ByVal nLength As Integer) As String
        ' Uses float division and rounds halves to even, then converts the integer to a string.
        ' For example, 25 gives "2" and 35 gives "4".
        LengthDescriptor = Math.Abs(CInt(Math.Round(nLength / 10)))
    End Function

    ''' <summary>
    ''' Follows exactly the same buckets and sign letters as LineSlopeAsInteger.
    ''' </summary>
    Public Function LineSlopeAsIntegerDescriptor(ByVal dSlope As Double, ByRef sSign As String) As Integer
        Dim nDeg As Double = LineSlopeInDegrees(dSlope)
        Dim nResult As Integer
        Select Case Math.Abs(nDeg)
            Case Is <= 0.05
                nResult = 0
            Case Is <= 0.25
                nResult = (1 * Math.Sign(nDeg))
            Case Is <= 1
                nResult = (2 * Math.Sign(nDeg))
            Case Else
                nResult = CInt(Math.Round(nDeg / 2.5)) + (2 * Math.Sign(nDeg))
        End Select

        sSign = IIf(Math.Sign(nResult) > 0, "P", IIf(Math.Sign(nResult) < 0, "M", "Z"))
        LineSlopeAsIntegerDescriptor = nResult
    End Function

#End Region
#Region "Misc Patterns"
    Public Function XDist(ByVal nX1 As Integer, ByVal nX2 As Integer) As Integer
        XDist = (Math.Abs(nX2 - nX1))
    End Function

    Public Function YDist(ByVal fY1 As Single, ByVal fY2 As Single) As Single
        YDist = (Math.Abs(fY2 - fY1))
    End Function

    Public Function XYDist(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Single
        ' Returns the straight-line distance between the two points.
        XYDist = CSng(Math.Sqrt((fX2 - fX1) ^ 2 + (fY2 - fY1) ^ 2))
    End Function


    ''' <summary>
    ''' Gives the Y change as a percentage of fAPS. For example, Y moving from 100 to 105 with an
    ''' fAPS of 2 gives 250.
    ''' </summary>
    Public Function APSY(ByVal fY1 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
        ' points per APS
        APSY = ((fY2 - fY1) / fAPS) * 100
    End Function


    ''' <summary>
    ''' Divides the APSY value by the X distance. Equal X values or a zero fAPS give infinity or NaN
    ''' rather than an exception, because the arithmetic is floating point.
    ''' </summary>
    Public Function APSSlope(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single, ByVal fAPS As Single) As Double
        Dim fPointsPerAPS As Double
        ' points per APS
        fPointsPerAPS = ((fY2 - fY1) / fAPS) * 100
        ' m 
        APSSlope = fPointsPerAPS / (fX2 - fX1)
    End Function
#End Region

#Region "General Helpers"

    ''' <summary>
    ''' Creates a one-slot array when aItems is Nothing. Otherwise it grows only when the upper
    ''' bound equals nNumItems-1, meaning every slot is used, and keeps the existing values. For
    ''' example, an upper bound of 3 with nNumItems of 4 becomes an upper bound of 8.
    ''' </summary>
    Public Sub Alloc(ByRef aItems() As Integer, ByVal nNumItems As Integer)
        Debug.Assert(nNumItems >= 0)
        If aItems Is Nothing Then
            ReDim aItems(0)
        Else
            Debug.Assert(UBound(aItems) < nNumItems)
            If UBound(aItems) = nNumItems - 1 Then ReDim Preserve aItems(2 * nNumItems)
        End If
    End Sub
#End Region

#Region "ATR Bands"
    ''' <summary>
    ''' ATR uses an array alloc by trendlines class so Trend___, 
	''' performance kludge, takes statement parameters versus PrilaVik var
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal _
                        nEndRec As Integer, ByVal fCoefA As Double, ByVal fCoefB As Double, _
                        ByRef anXHi() As Integer, ByRef afYHi() As Single, _
                        ByRef anXLo() As Integer, ByRef afYLo() As Single, _
                        ByVal oData As CTrendline.structData, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase)
        ' Computes the intermediate-term ATR through oIndicatorLib only when it is missing, so
        ' later calls can reuse it.
        If oData.afATR Is Nothing Then
            oData.InitAverageTrueRange(EldeLin.TERM_INTERMEDIATE, oIndicatorLib)
        End If

        ' The range is inclusive, so nEndRec must be at least nStartRec. For example, records 10
        ' to 14 give an upper bound of 4, five points, and X values 10 to 14.
        Dim nNumRecs As Integer = nEndRec - nStartRec
        Dim nRec As Integer = nStartRec
        Dim nF As Integer
		
		ReDim anXHi(nNumRecs)
		ReDim afYHi(nNumRecs)
		ReDim anXLo(nNumRecs)
		ReDim afYLo(nNumRecs)
		
        ' load the arrays...
		For nF = 0 To nNumRecs
			anXHi(nF) = nRec
			' Each point is the least-squares line value at that record, plus or minus that
			' record's ATR times fMultiplier. The high and low arrays share the same X values.
			afYHi(nF) = CLeastSquares.Value(fCoefA, fCoefB, nRec) + (oData.afATR(nRec) * fMultiplier)
			
			anXLo(nF) = nRec
			afYLo(nF) = CLeastSquares.Value(fCoefA, fCoefB, nRec) - (oData.afATR(nRec) * fMultiplier)
			nRec += 1
		Next nF
	End Sub
    ''' <summary>
    ''' ATR uses the data base - use this version if you can?
    ''' performance kludge, takes Dec array versus PrilaVik var
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal _
                        nEndRec As Integer, ByVal fCoefA As Single, ByVal fCoefB As Single, _
                        ByRef anXHi() As Short, ByRef afYHi() As Single, _
                        ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As EldeLin.CNSDPBase)
        ' Follows the same layout as the overload above, but reads the ATR from oDP per record.
        ' Because the X arrays are Short, record numbers above the Short range raise an overflow.
        Dim nNumRecs As Integer = nEndRec - nStartRec
        Dim nRec As Integer = nStartRec
        Dim nF As Integer

        ReDim anXHi(nNumRecs)
        ReDim afYHi(nNumRecs)
        ReDim anXLo(nNumRecs)
        ReDim afYLo(nNumRecs)

        ' load the arrays...
        For nF = 0 To nNumRecs
            anXHi(nF) = nRec
            afYHi(nF) = CLeastSquares.Value(CSng(fCoefA), CSng(fCoefB), nRec) + (oDP.ATR(nRec) * fMultiplier)

            anXLo(nF) = nRec
            afYLo(nF) = CLeastSquares.Value(CSng(fCoefA), CSng(fCoefB), nRec) - (oDP.ATR(nRec) * fMultiplier)
            nRec += 1
        Next nF
    End Sub
    ''' <summary>
    ''' ATR uses the data base - use this version if you are only working with 1 line.
    ''' for performance graphing code can call this once...
    ''' performance kludge, takes Dec array versus PrilaVik var
    ''' </summary>
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, ByVal _
                        nEndRec As Integer, ByVal fPrice As Single, _
                        ByRef anXHi() As Short, ByRef afYHi() As Single, _
                        ByRef anXLo() As Short, ByRef afYLo() As Single, ByVal oDP As EldeLin.CNSDPBase)
        ' Draws the bands around the constant fPrice instead of a fitted line, so only the ATR
        ' term changes from record to record.
        Dim nNumRecs As Integer = nEndRec - nStartRec
        Dim nRec As Integer = nStartRec
        Dim nF As Integer

        ReDim anXHi(nNumRecs)
        ReDim afYHi(nNumRecs)
        ReDim anXLo(nNumRecs)
        ReDim afYLo(nNumRecs)

        ' load the arrays...
        For nF = 0 To nNumRecs
            anXHi(nF) = nRec
            afYHi(nF) = fPrice + (oDP.ATR(nRec) * fMultiplier)

            anXLo(nF) = nRec
            afYLo(nF) = fPrice - (oDP.ATR(nRec) * fMultiplier)
            nRec += 1
        Next nF
    End Sub

#End Region

End Module
