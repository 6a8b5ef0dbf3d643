Option Strict On
Option Explicit On
Option Infer On

Imports EldeLin
Imports EldeLin.CPatternBase


''' <summary>
''' CTrendline fits one straight line, value = CoefA + CoefB * rec, through same-side pivots of the
''' selected Low or High data. It then walks the line forward or backward bar by bar to decide
''' whether it breaks, bounces or runs out of data.
''' </summary>
Public Class CTrendline

    '---------------------------------------------------------------------------------------------------------
    ' Constants
    '---------------------------------------------------------------------------------------------------------
    Public Const nATR_PERIOD As Integer = 14
    ''' <summary>
    ''' Lowest finite Single; used as the starting maximum and compared against min/max layers.
    ''' </summary>
    Private Const FLT_FLOOR As Single = -Single.MaxValue
    Private Const CONSTRUCTIONLINE1 As Integer = 0  ' index of the first construction line
    ''' <summary>
    ''' Fraction of the span that an end gap may not reach if the end bar is to be removed.
    ''' </summary>
    Private Const nMAXSPACE As Single = 0.5 'Max space between fit points as a fraction of the span
    Private mfReqCorrelation As Single
    Private mnMinPoints As Integer           ' minimum number of points eligible as a line
    Private mnDataSelection As enuDataSelection  ' Selecting High or Low data
    Private mnDataSign As Integer ' +1 for high (for price high) and -1 for low (for price low)
    Private mbIsValid As Boolean
    Private mbIsRightDir As Boolean
    '
    ' Step and Index variables
    '
    Private mnStepDir As Integer    ' this is +1 or -1 and defines the running direction of the search step
    Private mnNdxFirst As Integer   ' Index variable either to the first point in the LS fit or the search point
    Private mnNdxLast As Integer    ' Index variable to the last point in the LS fit or the last search point
    '
    Private mnNdxFirstFound As Integer   ' Index of first rec of the trendline--aka first pivot rec in most cases
    Private mnNdxLastFound As Integer    ' Index of last touch to the trendline. 
    Private mnNdxFoundAt As Integer      ' Index of rec where a break/bounce found or search range ends
    Private mnNdxBreakBounce As Integer  ' if broken, then the break index. If a bounce then the bounce index
    Private mnNdxLastSearch As Integer   ' Recalculated last rec to searched for a break/bounce
    '
    Private mbFoundBreak As Boolean         ' = true if broken
    Private mbFoundBounce As Boolean
    Private mbFoundReverseBreak As Boolean  ' = true if broken in reverse
    '
    Private moTLClone As CTrendline      ' when extended, then a copy of the original prior to being extended
    '
    Private mnType As enuPatternType     ' pattern type
    '
    ' Least squares coefficients and correlation
    '
    Private mfCoefA As Double
    Private mfCoefB As Double
    Private mfCorrelationCoef As Single
    '
    Private manTouches As List(Of Integer)   ' records of the line
    Private mnNumTouches As Integer          ' number of touch points in the line
    Private mnNumPivots As Integer           ' total pivots found during scan
    Private mbDataSelectionInitialized As Boolean  ' true if data selection has been set
    Private mbConstructionLines As Boolean
    Private moConstructionLines As CMultiLines

    '---------------------------------------------------------------------------------------------------------
    ' Public Methods and Properties
    '---------------------------------------------------------------------------------------------------------
    '
    Public Sub New(ByVal fReqCorrelation As Single, ByVal nMinPoints As Integer)
        mfReqCorrelation = fReqCorrelation
        mnMinPoints = nMinPoints
        '
        manTouches = New List(Of Integer)
        ' Pre-filled with zeros so touches can be written by index up to MinPoints - 1.
        For nCount = 0 To mnMinPoints - 1
            manTouches.Add(0)
        Next
        '
        mbFoundBreak = False
        mbFoundBounce = False
        mbIsValid = False
        mbIsRightDir = False
        mnNdxLast = -1
        mnNdxFirst = -1
        mnNdxLastSearch = -1
    End Sub
    '
    Public Function Dispose() As CTrendline
        Return Nothing
    End Function
    '
    Public Function Clone() As CTrendline
        ' MemberwiseClone shares reference fields. The touch list is rebuilt so the copy can
        ' change its touches alone; the construction lines and the expired clone stay shared.
        Dim oTL As CTrendline = DirectCast(MemberwiseClone(), CTrendline)
        '
        ' copy over the list of pivots
        '
        oTL.manTouches = New List(Of Integer)
        For nCount = 0 To manTouches.Count - 1
            oTL.manTouches.Add(manTouches.Item(nCount))
        Next
        '
        Return oTL
    End Function
    '
    ReadOnly Property Dir() As enuDirection
        Get
            ' A zero slope counts as up.
            Return CType(IIf(mfCoefB >= 0.0, enuDirection.enuDirectionUp, enuDirection.enuDirectionDown), enuDirection)
        End Get
    End Property
    '
    ReadOnly Property DirSign() As Integer  '+1 for up, -1 for down
        Get
            Return MakeSign(Dir)
        End Get
    End Property
    '
    Property DataSelection() As enuDataSelection  ' Low or High data to search for pivots
        Get
            Return mnDataSelection
        End Get
        Set(ByVal value As enuDataSelection)

            mnDataSelection = value
            ' Low gives -1 and High gives +1.
            mnDataSign = MakeSign(mnDataSelection)
            mbDataSelectionInitialized = True
        End Set
    End Property
    '
    ReadOnly Property DataSign() As Integer  ' -1 for low, +1 for high
        Get
            Return mnDataSign
        End Get
    End Property
    '
    Property StepDir() As Integer   ' +1 for forward search, backward search with -1
        Get
            Return mnStepDir
        End Get
        'Indicates the direction of the search
        Set(ByVal value As Integer)
            '
            ' validate value
            Select Case value
                Case +1, -1
                    '
                    ' save the valid values
                    mnStepDir = value
                Case Else
                    ' Only +1 and -1 are ever stored through this property. The field still starts
                    ' at 0 until it is set.
                    Err.Raise(vbObjectError + 513, "CTrendline", "StepDir must be 1 or -1.")
            End Select
        End Set
    End Property
    '
    Property IndexFirstData() As Integer
        Get
            Return mnNdxFirst
        End Get
        Set(ByVal value As Integer)
            ' Negative values are clamped to 0.
            If value < 0 Then value = 0
            mnNdxFirst = value
        End Set
    End Property
    '
    Property IndexFoundAt() As Integer
        Get
            Return mnNdxFoundAt
        End Get
        Set(ByVal value As Integer)
            mnNdxFoundAt = value
        End Set
    End Property
    '
    Property IndexLastData() As Integer 'Inclusive last fit index
        Get
            Return mnNdxLast
        End Get
        Set(ByVal value As Integer)
            mnNdxLast = value
        End Set
    End Property
    Property IndexFirstFound() As Integer
        Get
            Return mnNdxFirstFound
        End Get
        Set(ByVal value As Integer)
            mnNdxFirstFound = value
        End Set
    End Property
    '
    Property IndexLastFound() As Integer  'Rec bar of the last fit point
        Get
            Return mnNdxLastFound
        End Get
        Set(ByVal value As Integer)
            mnNdxLastFound = value
        End Set
    End Property
    '
    Property IndexLastSearchBar() As Integer
        Get
            Return mnNdxLastSearch
        End Get
        Set(ByVal value As Integer)
            mnNdxLastSearch = value
        End Set
    End Property
    '
    Property IndexBreakBounce() As Integer 'If FoundBreak is true, Rec bar of the break close. If FoundBounce is true, then it's the bounce bar.
        Get
            Return mnNdxBreakBounce
        End Get
        Set(ByVal value As Integer)
            mnNdxBreakBounce = value
        End Set
    End Property
    '
    Property MinPoints() As Integer
        Get
            Return mnMinPoints
        End Get
        Set(ByVal value As Integer)
            mnMinPoints = value
        End Set
    End Property
    '
    Property RSquared() As Single
        Get
            ' RSquared reads and writes the required minimum, not the fitted value;
            ' CorrelationCoef holds the fitted value.
            Return mfReqCorrelation
        End Get
        Set(ByVal value As Single)
            mfReqCorrelation = value
        End Set
    End Property
    '
    Default ReadOnly Property Value(ByVal nRec As Integer) As Double
        Get
            ' When the line is invalid the property returns the default 0.0 for every rec.
            If mbIsValid Then
                Value = CLeastSquares.Value(mfCoefA, mfCoefB, nRec)
            End If
        End Get
    End Property
    '
    Property CoefA() As Double
        Get
            Return mfCoefA
        End Get
        Set(ByVal value As Double)
            mfCoefA = value
        End Set
    End Property
    '
    Property CoefB() As Double
        Get
            Return mfCoefB
        End Get
        Set(ByVal value As Double)
            mfCoefB = value
        End Set
    End Property
    '
    Property CorrelationCoef() As Single 'Gets and puts the actual value, in contrast to mfReqCorrelation which requests minimum correlation
        Get
            Return mfCorrelationCoef
        End Get
        Set(ByVal value As Single)
            mfCorrelationCoef = value
        End Set
    End Property
    Property [Type]() As enuPatternType
        Get
            Return mnType
        End Get
        Set(ByVal value As enuPatternType)
            mnType = value
        End Set
    End Property
    '
    ReadOnly Property ExpiredLine() As CTrendline
        Get
            Return moTLClone
        End Get
    End Property
    '
    Property FoundBreak() As Boolean   ' tell us we busted the trendline
        Get
            Return mbFoundBreak
        End Get
        Set(ByVal value As Boolean)
            mbFoundBreak = value
        End Set
    End Property
    '
    ReadOnly Property FoundReverseBreak() As Boolean   ' tell us we busted the trendline reversing
        Get
            Return mbFoundReverseBreak
        End Get
    End Property
    '
    Property FoundBounce() As Boolean   ' trendline shakeout
        Get
            Return mbFoundBounce
        End Get
        Set(ByVal value As Boolean)
            mbFoundBounce = value
        End Set
    End Property
    '
    Property IsValid() As Boolean
        Get
            Return mbIsValid
        End Get
        Set(ByVal value As Boolean)
            mbIsValid = value
        End Set
    End Property
    '
    ReadOnly Property IsRightSlope() As Boolean  'Slope assumes a min/max direction when DataSelection is set
        Get
            If mbIsValid Then
                ' The slope must oppose the data sign: highs need a falling line and lows a rising
                ' one. A flat line never qualifies.
                Return mfCoefB * CDbl(mnDataSign) < 0.0
            Else
                Return False
            End If
        End Get

    End Property
    '
    ReadOnly Property PassedR2() As Boolean
        Get
            Return mfCorrelationCoef >= mfReqCorrelation
        End Get
    End Property
    '
    Property NumPivots() As Integer
        Get
            Return mnNumPivots
        End Get
        Set(ByVal value As Integer)
            mnNumPivots = value
        End Set
    End Property
    '
    Property TouchingPivots() As List(Of Integer)
        Get
            Return manTouches
        End Get
        Set(ByVal value As List(Of Integer))
            ' The caller's list is stored as is, not copied.
            manTouches = value
            mnNumTouches = manTouches.Count            ' if it is set directly then set mnNumTouches accordingly
        End Set
    End Property
    '
    Public Sub SetTouchingPivots(ByVal anPivots() As Integer)
        manTouches.Clear()
        For nCount = 0 To anPivots.Length - 1
            manTouches.Add(anPivots(nCount))
        Next
        mnNumTouches = manTouches.Count
    End Sub
    '
    ReadOnly Property LengthFirstFoundLastFound() As Integer
        Get
            ' Zero in IndexFirstFound is treated as unset, and the first data index is used
            ' instead. Lengths are inclusive counts in StepDir order. Example: first 10 and last
            ' 14 with step +1 give 5; first 14 and last 10 with step -1 also give 5.
            If mnNdxFirstFound = 0 Then
                Return (mnNdxLastFound - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxLastFound - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property
    '
    ReadOnly Property LengthFirstFoundFoundAt() As Integer
        Get
            If mnNdxFirstFound = 0 Then
                Return (mnNdxFoundAt - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxFoundAt - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property
    '
    ReadOnly Property LengthFromFirstFound() As Integer
        Get
            If mnNdxFirstFound = 0 Then
                Return (mnNdxLast - mnNdxFirst + mnStepDir) * mnStepDir
            Else
                Return (mnNdxLast - mnNdxFirstFound + mnStepDir) * mnStepDir
            End If
        End Get
    End Property
    '
    ReadOnly Property LengthFromFirstData() As Integer
        Get
            Return (mnNdxLast - mnNdxFirst + mnStepDir) * mnStepDir
        End Get
    End Property
    Property DrawConstructionLines() As Boolean
        Get
            Return mbConstructionLines
        End Get
        Set(ByVal value As Boolean)
            mbConstructionLines = value
        End Set
    End Property
    '
    Property ConstructionLines() As CMultiLines
        Get
            Return moConstructionLines
        End Get
        Set(ByVal value As CMultiLines)
            moConstructionLines = value
        End Set
    End Property
    ' *************************** End of Public properties **********************
    ' 
    ' Fits a trendline backwards from the current record through the previous same side pivots
    '
    Public Sub ReverseFitPivots(ByVal tStopCondition As enuStopCondition, _
                                ByVal nCurrRec As Integer, _
                                ByRef oData As structData, ByVal bConsolidation As Boolean)   ' Entrance is in nCurrRec
        Dim afData() As Single
        Dim lLags As List(Of Integer)
        Dim bQuit As Boolean, lCount As Integer
        Dim fSlope As Double, fAtPoint As Double, fCorrelationCoef As Single
        Dim lSkippedNdx As Integer
        Dim nPivotRec As Integer, nPivotNdx As Integer
        '
        ' init variables
        '
        afData = oData.ArrData(mnDataSelection)            ' this is a reference to the array
        ' One slot per bar up to nCurrRec. Touches are stored newest first.
        lLags = New List(Of Integer)                        ' create the list of touch points
        For nCount = 0 To nCurrRec
            lLags.Add(0)                                ' and initialize to zero 
        Next
        '
        ' intialize the report level variables for a pattern search. IsValid is used in GetTLParametersForRec
        InitReportVars()
        '
        '
        lCount = 1
        nPivotNdx = nCurrRec
        nPivotRec = nCurrRec
        ' Without a current pivot the loop is skipped and the line is invalid unless MinPoints is
        ' 1 or less.
        bQuit = Not GetCurPivot(oData, mnDataSelection, nPivotRec, nPivotNdx, bConsolidation)
        mnNdxLastFound = nPivotRec                  ' last touch is the current pivot
        lLags(lCount - 1) = mnNdxLastFound          ' first touch point is the current pivot
        While Not bQuit
            bQuit = Not GetPrevSSPivot(oData, mnDataSelection, nPivotRec, nPivotNdx)
            If Not bQuit Then           ' see if there is a previous pivot
                lCount += 1             ' means that we can test two points--this one and previous one
                ' LinearFit is given the inclusive last index, lCount - 1.
                lLags(lCount - 1) = nPivotRec  ' add this rec to the test points
                ' now do the LSQ fit for the current test data       
                CLeastSquares.LinearFit(afData, lLags, lCount - 1, fAtPoint, fSlope, fCorrelationCoef)
                ' at this point the fit points reside in lLags
                If fCorrelationCoef >= mfReqCorrelation AndAlso (lSkippedNdx = 0 OrElse (CLeastSquares.Value(fAtPoint, fSlope, lSkippedNdx) - afData(lSkippedNdx)) * CDbl(mnDataSign) >= 0.0) Then
                    ' A pivot is accepted only if the correlation holds and, when a pivot was
                    ' skipped earlier, the new line keeps that skipped bar on or beyond the data
                    ' side. Zero in lSkippedNdx means none is skipped.
                    lSkippedNdx = 0         ' reset the skipped ndx
                    mfCoefB = fSlope        ' save the lsq info in case this is the last one
                    mfCoefA = fAtPoint
                    mfCorrelationCoef = fCorrelationCoef
                Else                        ' remove the last addition to the test set
                    ' The rejected pivot is dropped. With AllowOneSkippedPivot the first rejection
                    ' is remembered and the search goes on; a second one ends it.
                    lCount -= 1
                    If tStopCondition = enuStopCondition.AllowOneSkippedPivot Then
                        If lSkippedNdx = 0 Then
                            lSkippedNdx = nPivotRec
                        Else
                            bQuit = True
                        End If
                    Else
                        bQuit = True               ' break out of the loop and throw away last addition
                    End If
                End If
            Else        ' if bQuit test
                bQuit = True
            End If
        End While
        '
        ' We are done! The line is valid if enough pivots were found
        '
        mnNumPivots = lCount
        ' Keep the fitted pivots as the touches, oldest first.
        manTouches.Clear()
        For nCount = lCount - 1 To 0 Step -1
            manTouches.Add(lLags(nCount))
        Next
        mnNumTouches = lCount
        ' The oldest kept pivot, since lLags runs newest first.
        mnNdxFirst = lLags(lCount - 1)    ' this is now the first rec
        mnNdxFirstFound = mnNdxFirst
        ' IndexFoundAt must be set before the call; it becomes the end of the line.
        mnNdxLast = mnNdxFoundAt
        ' Valid when the kept pivot count is at least MinPoints.
        If lCount - 1 < mnMinPoints - 1 Then
            mbIsValid = False
        Else
            mbIsValid = True
        End If
    End Sub
    '
    Public Sub MMPivot(ByVal nMMOrder As Integer, _
                       ByVal nPivotRec As Integer, ByVal nCurrRec As Integer, _
                       ByRef oData As structData)
        Dim nFoundAt As Integer
        Dim afData() As Single
        '
        ' init variables
        '
        afData = oData.ArrData(mnDataSelection)            ' this is a reference to the array
        '
        ' intialize the report level variables for a pattern search. IsValid is used in GetTLParametersForRec
        InitReportVars()
        '
        '
        nFoundAt = oData.MM(nMMOrder).PivotFoundAt(mnDataSelection)(nCurrRec)
        ' No pivot is known at nCurrRec yet; the line stays invalid.
        If nFoundAt < 0 Then  'no pivot recorded
            Exit Sub
        End If
        '
        If nFoundAt >= nPivotRec Then
            ' A pivot found at or after nPivotRec is replaced by the one recorded at nPivotRec.
            nFoundAt = oData.MM(nMMOrder).PivotFoundAt(mnDataSelection)(nPivotRec)
            If nFoundAt < 0 Then Exit Sub
        End If
        '
        CLeastSquares.PointSlope(nFoundAt, afData(nFoundAt), nCurrRec, afData(nCurrRec), _
                mfCoefA, mfCoefB, mfCorrelationCoef)
        '
        ' We are done! The line runs through two points
        '
        mnNumPivots = 2
        mnNdxFirst = nFoundAt    ' this is now the first rec
        mnNdxFirstFound = nFoundAt
        ' The line passes through nFoundAt and nCurrRec, but the last touch is reported as
        ' nPivotRec.
        mnNdxLastFound = nPivotRec
        mnNdxLast = mnNdxFoundAt
        mbIsValid = True
    End Sub
    '
    Public Sub SimpleFit(ByVal afData() As Single)
        Dim nStart As Integer
        Dim nEnd As Integer
        Dim nStep As Integer
        '
        ' init variables
        '
        InitReportVars()
        ' The fit always runs in ascending rec order, whichever index is larger.
        nStart = DirectCast(IIf(mnNdxLast >= mnNdxFirst, mnNdxFirst, mnNdxLast), Integer)
        nEnd = DirectCast(IIf(mnNdxLast >= mnNdxFirst, mnNdxLast, mnNdxFirst), Integer)
        nStep = 1
        ' The gap between the two indexes, not the bar count, must reach MinPoints. Example: 10
        ' and 14 give 4.
        If Math.Abs(mnNdxLast - mnNdxFirst) < mnMinPoints Then  ' the line isn't long enough
            mbIsValid = False
        Else
            mbIsValid = True
            CLeastSquares.LinearFit(afData, nStart, nEnd, mfCoefA, mfCoefB, mfCorrelationCoef)
        End If
    End Sub
    '
    Public Sub ReduceDataNBars(ByRef oData As structData)              ' fits the bars between the first and last index
        Dim afData() As Single
        Dim nStop As Integer
        Dim nStep As Integer
        Dim fDistX As Double, fDistMax As Double
        Dim nNumTestP As Integer, nMinStage As Integer, lAt As Integer
        Dim lSwingNdx As Integer
        Dim nNumPivotsAdded As Integer

        Dim nNdx As Integer
        Dim nRank As Integer
        Dim lLast As Integer, lFirstNdx As Integer
        Dim alErrorRank() As Integer 'generate an array of sub of least squares error, then sort to find closest to zero array indices
        Dim alTouches As List(Of Integer)         'this generates the touch points from the points array

        Dim bIsRightDirectionData As Boolean

        Dim lBufferSize As Integer
        '
        ' init variables
        '
        afData = oData.ArrData(mnDataSelection)            ' this is a reference to the array
        ' True for Low data; used as an Xor operand to flip comparisons for lows.
        bIsRightDirectionData = SignToXORBool(mnDataSign)
        alTouches = New List(Of Integer)
        '
        For nCount = 0 To oData.NumRec - 1
            alTouches.Add(0)    
        Next
        '
        ' init the report level values here after the setup (data sign intialization)
        '
        InitReportVars()
        '
        ' start the fit process here
        '
        nStop = DirectCast(IIf(mnNdxLast >= mnNdxFirst, mnNdxFirst, mnNdxLast), Integer)
        lFirstNdx = DirectCast(IIf(mnNdxLast >= mnNdxFirst, mnNdxLast, mnNdxFirst), Integer)
        nStep = 1
        ' Example: first 10 and last 14 give last index 4, which is five bars.
        nNumTestP = Math.Abs(mnNdxLast - mnNdxFirst)
        If nNumTestP < mnMinPoints Then
            mbIsValid = False           ' make sure its invalid before exiting to disable other actions
            Exit Sub
        End If
        For nCount = 0 To nNumTestP
            alTouches(nCount) = nStop + nCount
        Next
        ' nMinStage counts the contiguous runs of bars still in the set; all bars from first to
        ' last form one run at the start.
        nMinStage = 1
        nNumPivotsAdded = 1
        ' Example: MinPoints 3 gives 8 and MinPoints 5 gives 11. Reduction by whole passes stops
        ' once the last index is at or below this.
        lBufferSize = Math.Max(8, 2 * mnMinPoints + 1)  'required buffer size to remove intermediary maxima
        '
        ' now start the automated fit routine. Repeat while points are still being removed.
        '
        While nNumTestP > lBufferSize AndAlso nNumPivotsAdded > 0
            nNumPivotsAdded = 0
            CLeastSquares.LinearFit(afData, alTouches, nNumTestP, mfCoefA, mfCoefB, mfCorrelationCoef)
            '
            ' now look for the largest error relative to the lsq fit parallel to the trend
            ' look for all points below the line with up data and remove one point for each
            ' down data point as well
            '
            lAt = -1
            For nCount = 0 To nNumTestP
                nNdx = alTouches(nCount)
                ' Positive means the bar lies on the data side of the fit (above it for highs,
                ' below it for lows). Negative bars are removal candidates.
                fDistX = (afData(nNdx) - (mfCoefA + mfCoefB * nNdx)) * CDbl(mnDataSign)
                ' The first bar kept in a pass is never removed, since lAt is still -1 there.
                If fDistX < 0.0 And lAt <> -1 Then  'see if we need to check this line for fewer points
                    ' Compaction happens in place: lAt is the write index and nCount the read
                    ' index, so kept bars stay in time order.
                    If QuicklyTestPivots(mnMinPoints, nCount, lAt, alTouches, nNumTestP, nMinStage) Then
                        nNumPivotsAdded += 1                ' if true the point is noise and is not saved
                    Else
                        lAt += 1                            ' otherwise the point is saved
                        alTouches(lAt) = alTouches(nCount)
                    End If
                Else
                    lAt += 1
                    alTouches(lAt) = alTouches(nCount)      ' this includes the case where lAt = -1 (bottom case)
                End If
            Next
                
            ' nNumTestP is an inclusive last index throughout, not a count.
            nNumTestP = lAt
            '
            ' When no more points are removed nothing changes... use nNumPivotsAdded to detect a lack of change
            '
        End While
        ' Now for the final fit...
        '
        ' Go back to a general lsq fit on the remaining points
        ' and find the points that represent the largest error point relative to the tl.
        ' Then check that point for noise by using our more careful TestPivots function. if it
        ' passes then discard it and try again.

        '
        CLeastSquares.LinearFit(afData, alTouches, nNumTestP, mfCoefA, mfCoefB, mfCorrelationCoef)
        '
        ' if nMinStage equals the minimum points then no further reduction is possible
        '
        If nMinStage <> mnMinPoints Then
            ' next go back and find the largest error relative to the new line and see
            ' if its noise.
            ' Label each pivot with the index from largest negative error (close to tl) to least.
            '
            alErrorRank = ComputeDirectionalErrors(alTouches, nNumTestP, afData, _
                                                    CSng(mfCoefA), CSng(mfCoefB), bIsRightDirectionData)
            ' Inclusive span of the remaining bars in StepDir units. Example: bars 10 to 40 with
            ' StepDir +1 give 31.
            lLast = alTouches.Item(nNumTestP) - alTouches.Item(0) + mnStepDir 'span of this line
            '
            ' Now with the points ranked starting from the first one, go
            ' through the list and find the next point that is not noise.
            '
            nRank = 0
            ' Runs while more runs remain than MinPoints (or only one run exists) and at least
            ' three bars are left. Candidates are taken in rank order, most negative error first.
            While (nMinStage > mnMinPoints OrElse nMinStage = 1) AndAlso nNumTestP > 1
                nNdx = alErrorRank(nRank)
                '
                ' in this case, we allow the shakeouts while trying to pick up 
                ' the terminal points
                '
                If CarefullyTestPivots(mnMinPoints, _
                                      nNdx, lLast, alTouches, _
                                      nNumTestP, nMinStage) Then
                    ' Shifts the tail left over the removed position.
                    For nCount2 = 0 To nNumTestP - nNdx - 1
                        alTouches.Item(nNdx + nCount2) = alTouches.Item(nNdx + nCount2 + 1)
                    Next
                    nNumTestP -= 1
                    ' Later ranks point at positions, so every position past the removed one moves
                    ' down by one to keep naming the same bar.
                    For lScan = nRank + 1 To UBound(alErrorRank)
                        If alErrorRank(lScan) > nNdx Then alErrorRank(lScan) -= 1
                    Next
                End If
                nRank += 1
            End While
        End If
        '
        ' Now find the member best aligned with the regression line to represent the trendline
        ' Call this a touch and use it to number the touches
        ' This is called the touch point here, but it is not necessarily a pivot. With higher numbers
        ' of touches there may be only 1 touch between pivots, or there may be more
        ' than one in which case only the one farthest out from the trend line is identified as a touch point.
        '
        lAt = -1
        ' Each contiguous run of remaining bars contributes one touch: the bar farthest out on the
        ' data side of the line.
        lSwingNdx = -1
        fDistMax = FLT_FLOOR
        For nCount = 0 To nNumTestP
            nNdx = alTouches.Item(nCount)
            fDistX = (afData(nNdx) - (mfCoefA + mfCoefB * nNdx)) * CDbl(mnDataSign)
            If fDistMax < fDistX Then
                lSwingNdx = nCount      ' this is the new index to the new max value
                fDistMax = fDistX       ' and its value
            End If
            ' A run closes at the last bar or where the next rec is not the following bar.
            If lSwingNdx <> -1 And (nCount = nNumTestP OrElse alTouches.Item(nCount) + 1 <> alTouches.Item(nCount + 1)) Then
                lAt += 1
                manTouches(lAt) = alTouches(lSwingNdx) 'Add the rec to the touch point array
                lSwingNdx = -1              ' and prepare to search for a new one
                fDistMax = FLT_FLOOR
            End If
        Next
        '
        ' done. Now compute the final least squares fit to the time points
        ' and save the points that define the TL
        '
        CLeastSquares.LinearFit(afData, manTouches, lAt, mfCoefA, mfCoefB, mfCorrelationCoef)
        '
        ' Record the found point or points and exit
        '
        If lAt = -1 Then   ' nothing was found
            mbIsValid = False
        Else
            mnNumTouches = lAt + 1
            mnNdxFirstFound = manTouches(0)
            mnNdxLastFound = manTouches(lAt)
            ' A pivot count set before this call is kept.
            If mnNumPivots = 0 Then mnNumPivots = mnNumTouches
            If mnNumTouches < mnMinPoints Then
                mbIsValid = False
            Else
                mbIsValid = True
            End If
        End If
    End Sub
    '
    Public Sub ExtendToBreak(ByVal tConstraint As enuExtendConstraint, _
                              ByVal tStopCondition As enuExtendStop, _
                              ByRef oData As structData)
        Dim bIsWrongSide As Boolean
        Dim bIsRightDirectionData As Boolean, bIsReversedata As Boolean
        Dim fATR As Single            ' holds the atr at the test rec
        Dim afLSQFit() As Single
        Dim afData() As Single        ' closes if available, otherwise the selected data
        Dim alTouches As List(Of Integer)
        Dim nHoldPivot As Integer     ' rec of the refitted touch, zero while there is none
        Dim fHoldCoefA As Double, fHoldCoefB As Double
        Dim fHoldCorrelation As Single
        Dim fHoldAtPivot As Double     ' this is the lsq at the test rec moved by an ATR
        Dim fData As Single                   ' data value at test rec
        Dim lStop As Integer                  ' current search bar
        Dim fChkLastAt As Double                ' change in the lsq per step
        Dim fChkAtRec As Double                 ' used while searching--trend value at the new search point
        Dim fLSQTestPoint As Double  ' this is the extension of the linear fit to the new point
        Dim lLSQLag As Integer    '  index of the last touch
        Dim lStep As Integer
        '
        ' setup to handle extension calculations
        '
        lLSQLag = mnNumTouches - 1
        bIsRightDirectionData = SignToXORBool(mnDataSign)
        ' Breaks are judged on closes when a close array exists, otherwise on the selected data.
        If oData.ArrClose Is Nothing Then   ' use close if you have it
            afData = oData.ArrData(mnDataSelection)
        Else
            afData = oData.ArrClose
        End If
        ' you must set up for the search using the mnStepDir flag
        Debug.Assert(mnStepDir <> 0, "nStepDir not initialized")
        ' A zero step would never advance lStop.
        If mnStepDir = 0 Then Exit Sub  ' otherwise crash
        '
        ' init variables
        '
        InitReportVars()
        ' -1 stays when the walk ends without setting a break or bounce bar.
        mnNdxBreakBounce = -1
        '
        ' copy the touches to set up the trendline
        '
        alTouches = New List(Of Integer)(mnMinPoints + 1)
        For nCount = 0 To manTouches.Count - 1
            alTouches.Add(CInt(manTouches(nCount)))
        Next
        ' Spare slot at position mnNumTouches for the trial search bar used by FitTheBreak.
        alTouches.Add(0)        ' dummy value for the first search point
        '
        ' set up the start and stop conditions differently depending on the constraint type
        '
        If tConstraint = enuExtendConstraint.SimpleReverseExtension Then
            ' The backward walk starts one bar before the first fit point. mnNdxLastSearch is
            ' clamped at 0.
            lStep = -mnStepDir
            lStop = mnNdxFirst + lStep
            If mnNdxLastSearch < 0 Then mnNdxLastSearch = 0
        Else  'SimpleForwardExtension and FitTheBreak
            lStep = mnStepDir
            ' The forward walk starts one bar after mnNdxFoundAt, and its limit is clamped to the
            ' last bar.
            lStop = mnNdxFoundAt + lStep
            If mnNdxLastSearch >= oData.NumRec Then mnNdxLastSearch = oData.NumRec - 1
        End If
        ' True only when stepping backward. The Xor flips the loop test, so a forward walk runs
        ' while lStop <= mnNdxLastSearch and a backward walk runs while lStop > mnNdxLastSearch.
        ' The backward walk therefore never tests mnNdxLastSearch itself.
        bIsReversedata = SignToXORBool(lStep)
        Debug.Assert(mnNdxLastSearch >= 0 And mnNdxLastSearch < oData.NumRec)   ' this is the range set by LoadData
        Debug.Assert((mnNdxLastSearch - lStop) * lStep >= -1 OrElse lStop = oData.NumRec, "NdxLastSearch is on the wrong side of starting rec")
        '
        fChkLastAt = CDbl(mfCoefB * lStep)  ' change in lsq per bar
        ' it starts one step before the first search point
        fLSQTestPoint = mfCoefA + mfCoefB * (lStop - lStep)
        ' The projection is advanced by adding CoefB * lStep each bar instead of being recomputed.
        ' Example: A = 100, B = 0.5, lStop = 20, step +1 starts at 109.5 and first tests 110.0 at
        ' rec 20.
        While (lStop <= mnNdxLastSearch) Xor bIsReversedata
            '
            ' compute the breach parameters here
            '
            fLSQTestPoint += fChkLastAt   'the LSQ at the next test point
            fATR = oData.afATR(lStop)         'the atr at the test rec
            fData = afData(lStop)      'close at the new test point
            If nHoldPivot <> 0 Then
                ' Once a refit is held, the band is measured against the held line rather than the
                ' original projection.
                fChkAtRec = CLeastSquares.Value(fHoldCoefA, fHoldCoefB, lStop) + fATR * -mnDataSign
            Else
                ' The band edge sits one ATR inside the line on the data side. For highs with the
                ' line at 110 and ATR 2 the edge is 108; for lows with the line at 50 and ATR 2 it
                ' is 52.
                fChkAtRec = fLSQTestPoint + fATR * -mnDataSign   'does the close cross the trendline projection + or - an ATR?
            End If
            ' our terminal condition relative to the old trend
            If (fData > fChkAtRec) Xor bIsRightDirectionData Then
                ' Wrong side means the close has come within an ATR of the line or past it. For
                ' highs that is a close above the edge; for lows a close at or below it.
                bIsWrongSide = True  'this tags any penetration outside of the ATR band
            Else
                ' A close back outside the band after being inside it is a bounce. The Else branch
                ' only reaches this after at least one bar set bIsWrongSide.
                If bIsWrongSide Then
                    bIsWrongSide = False
                    mnNumPivots += 1
                    If nHoldPivot <> 0 Then
                        ' Clone must run before the coefficients are overwritten, so ExpiredLine
                        ' keeps the pre-refit line with its bounce at the bar before the close
                        ' returned.
                        moTLClone = Clone()
                        moTLClone.IndexBreakBounce = lStop - lStep  'the break bounce is a bar before the close returns
                        moTLClone.Type = enuPatternType.enuPatternExpired
                        moTLClone.IsValid = True
                        mfCoefA = fHoldCoefA
                        mfCoefB = fHoldCoefB
                        mfCorrelationCoef = fHoldCorrelation
                        ' The held pivot replaces the last touch rather than being appended, so
                        ' the touch count does not grow.
                        manTouches(lLSQLag) = nHoldPivot  ' This is effectively resetting the LSQ fit
                        mnNdxLastFound = nHoldPivot  ' the pivot marks the end of the reset tl
                        mnNdxFoundAt = lStop
                        mnNdxLast = lStop
                    End If
                    ' With StopAtBreak the bounce is counted in mnNumPivots, but the walk
                    ' continues.
                    If tStopCondition <> enuExtendStop.StopAtBreak Then
                        ' the trend returned inside the band after a penetration--a bounce
                        mnNdxBreakBounce = lStop
                        mnNdxLast = lStop - lStep
                        mbFoundBounce = True
                        GoTo ReportResults
                    End If
                End If
            End If
            '
            ' Now the breakout conditions are met:
            '
            If (fData >= fLSQTestPoint) Xor bIsRightDirectionData Then ' new rec is past tl if true
                '
                '   Extension if we are past the LSQ in an uptrend | downtrend
                '
                Select Case tConstraint
                    ' The break test above is strict for lows (close below the line) and inclusive
                    ' for highs (close at or above it).
                    Case enuExtendConstraint.FitTheBreak
                        '
                        ' this is the case to check for a straightline fit to the breakout at lsq + - ATR
                        '
                        If nHoldPivot = 0 OrElse ((fData > CLeastSquares.Value(fHoldCoefA, fHoldCoefB, lStop)) Xor bIsRightDirectionData) Then
                            ' Fit to the breakout if the correlation holds and the close stays within an ATR
                            fHoldAtPivot = fLSQTestPoint + CDbl(IIf(bIsRightDirectionData, -fATR, fATR))
                            ' Restored on every attempt, so each trial refit starts from the
                            ' original last touch and not from an earlier trial bar.
                            alTouches(lLSQLag) = manTouches(lLSQLag)
                            ' The spare slot added after the copied touches holds the trial bar,
                            ' so this first fit covers the touches plus lStop.
                            alTouches(mnNumTouches) = lStop
                            ' Closes decide the break, but the refit always uses the selected Low
                            ' or High data.
                            afLSQFit = oData.ArrData(mnDataSelection)

                            CLeastSquares.LinearFit(afLSQFit, alTouches, mnNumTouches, fHoldCoefA, fHoldCoefB, fHoldCorrelation)
                            ' The trial is kept only if the correlation still meets the
                            ' requirement and the close has not gone more than an ATR past the
                            ' line. Otherwise the old line is broken at lStop.
                            If fHoldCorrelation >= mfReqCorrelation AndAlso ((fData <= fHoldAtPivot) Xor bIsRightDirectionData) Then
                                ' both of these conditions must be be true to continue on
                                '
                                alTouches(lLSQLag) = lStop
                                ' The trial bar now takes the last touch's place and the line is
                                ' refitted without the spare slot.
                                CLeastSquares.LinearFit(afLSQFit, alTouches, lLSQLag, fHoldCoefA, fHoldCoefB, fHoldCorrelation)
                                nHoldPivot = lStop
                            Else
                                ' the old trendline is done for extensions
                                mnNdxBreakBounce = lStop
                                ' The line ends on the bar before the break in search order.
                                mnNdxLast = lStop - lStep
                                mbFoundBreak = True
                                Exit While
                            End If
                        End If
                    Case enuExtendConstraint.SimpleReverseExtension
                        ' the reverse search stops at the first cross
                        '
                        mnNdxBreakBounce = lStop
                        ' Reverse extension moves the start of the line rather than its end.
                        mnNdxFirst = lStop - lStep
                        mbFoundReverseBreak = True
                        Exit While
                    Case enuExtendConstraint.SimpleForwardExtension
                        ' the forward search stops at the first cross
                        mnNdxBreakBounce = lStop
                        mnNdxLast = lStop - lStep
                        mbFoundBreak = True
                        Exit While
                End Select
            End If
            lStop += lStep
        End While
ReportResults:
        '
        ' test for values out of scope and determine if its a break or a bounce
        '
        If (lStop <= mnNdxLastSearch) Xor bIsReversedata Then    ' if true, then the loop was exited early
            ' Any early exit, including the bounce jump, arrives here with lStop still inside the
            ' range and is typed nTrendBreak. FoundBreak, FoundBounce and FoundReverseBreak tell
            ' which event it was.
            mnType = enuPatternType.enuPatternFormed
        Else
            If lStop >= oData.NumRec Then
                ' The forward walk passed the last bar without an event.
                mnType = enuPatternType.enuPatternForming ' ran out of data
                mnNdxBreakBounce = oData.NumRec - 1
            Else
                ' Also reached by every backward walk that finds nothing, since lStop cannot
                ' exceed NumRec going down.
                mnType = enuPatternType.enuPatternExpired
                mnNdxBreakBounce = mnNdxLastSearch
            End If
        End If
        ' Set even when nothing was found; Type carries the outcome.
        mbIsValid = True

    End Sub

    Public Shared Function ToData(ByVal nDir As Integer) As enuDataSelection
        ' These plain casts keep the numeric value, so they map correctly only while the enums
        ' share 0 for Low/down and 1 for High/up.
        Return CType(nDir, enuDataSelection)
    End Function
    '
    Public Shared Function ToData(ByVal nDir As enuDirection) As enuDataSelection
        Return CType(nDir, enuDataSelection)
    End Function
    '
    Public Shared Function ToDir(ByVal nDataSelection As Integer) As enuDirection
        Return CType(nDataSelection, enuDirection)
    End Function
    '
    Public Shared Function ToDir(ByVal nDataSelection As enuDataSelection) As enuDirection
        Return CType(nDataSelection, enuDirection)
    End Function
    '
    Public Shared Function ReverseData(ByVal nDir As Integer) As enuDataSelection
        ' 1 - n: 0 gives 1 and 1 gives 0.
        Return CType(-(nDir - 1), enuDataSelection)
    End Function
    '
    Public Shared Function ReverseData(ByVal nDir As enuDirection) As enuDataSelection
        Return CType(-(CInt(nDir) - 1), enuDataSelection)
    End Function
    '
    Public Shared Function ReverseData(ByVal nDir As enuDataSelection) As enuDataSelection
        Return CType(-(CInt(nDir) - 1), enuDataSelection)
    End Function
    '
    Public Shared Function ReverseDir(ByVal nDir As Integer) As Integer
        Return CInt(-(nDir - 1))
    End Function
    '
    Public Shared Function ReverseDir(ByVal nDir As enuDirection) As enuDirection
        Return CType(-(CInt(nDir) - 1), enuDirection)
    End Function
    '
    Public Shared Function MakeSign(ByVal nDir As Integer) As Integer  'one is up and zero is down
        ' 0 gives -1 and 1 gives +1.
        Return nDir * 2 - 1
    End Function
    '
    Public Shared Function MakeSign(ByVal nDir As enuDirection) As Integer  'one is up and zero is down.
        Return CInt(nDir) * 2 - 1
    End Function
    '
    Public Shared Function MakeSign(ByVal nDir As enuDataSelection) As Integer
        Return CInt(nDir) * 2 - 1
    End Function
    '
    Public Shared Function SignToData(ByVal nDir As Integer) As Integer
        ' Integer division: -1 gives 0 and +1 gives 1.
        Return (nDir + 1) \ 2
    End Function
    '
    Public Shared Function SignToData(ByVal nDir As enuDirection) As Integer
        Return (CInt(nDir) + 1) \ 2
    End Function
    '
    Public Shared Function SignToXORBool(ByVal nSign As Integer) As Boolean
        ' True for a negative sign (Low data or a backward step), so it can be used to flip
        ' comparisons with Xor.
        Return nSign < 0
    End Function
    '
    Public Shared Function ToXORBool(ByVal nDir As enuDirection) As Boolean
        Return CInt(nDir) = 0
    End Function
    '
    Public Shared Function ToXORBool(ByVal nData As enuDataSelection) As Boolean
        Return CInt(nData) = 0
    End Function
    '
    Public Sub ATRBands(ByVal fMultiplier As Single, ByVal nStartRec As Integer, _
                         ByVal nEndRec As Integer, ByRef anXHi() As Short, _
                         ByRef afYHi() As Single, ByRef anXLo() As Short, _
                         ByRef afYLo() As Single, ByRef oData As structData)
        Dim nCount As Integer
        Dim nSize As Integer
        Dim nRec As Integer
        '
        nSize = nEndRec - nStartRec
        nRec = nStartRec
        ReDim anXHi(nSize), afYHi(nSize), anXLo(nSize), afYLo(nSize)
        For nCount = 0 To nSize
            ' CShort throws OverflowException for recs above 32767.
            anXHi(nCount) = CShort(nRec)
            afYHi(nCount) = CSng(CLeastSquares.Value(mfCoefA, mfCoefB, nRec) + oData.afATR(nRec) * fMultiplier)
            anXLo(nCount) = CShort(nRec)
            afYLo(nCount) = CSng(CLeastSquares.Value(mfCoefA, mfCoefB, nRec) - oData.afATR(nRec) * fMultiplier)
            nRec += 1
        Next
    End Sub
    '
    Public Sub ToPolyLine(ByVal nStartRec As Integer, _
                           ByVal nEndRec As Integer, ByRef anX() As Short, _
                           ByRef afY() As Single)
        '
        ReDim anX(1), afY(1)
        ' Two endpoints fully describe a straight line.
        anX(0) = CShort(nStartRec)
        anX(1) = CShort(nEndRec)
        afY(0) = CSng(CLeastSquares.Value(mfCoefA, mfCoefB, nStartRec))
        afY(1) = CSng(CLeastSquares.Value(mfCoefA, mfCoefB, nEndRec))
    End Sub
    '
    '---------------------------------------------------------------------------------------------------------
    ' Private Methods and Properties
    '---------------------------------------------------------------------------------------------------------
    '
    Private Shared Function QuicklyTestPivots(ByVal nMinPoints As Integer, ByVal nFitNdx As Integer, ByVal nFitPrev As Integer, _
                                            ByVal anFitPoints As List(Of Integer), ByVal nNumPointsRemaining As Integer, _
                                            ByRef nNumTouches As Integer) As Boolean

        'Only one end needs to be tested--
        If (nFitNdx = 0 AndAlso anFitPoints(nFitNdx) + 1 <> anFitPoints(nFitNdx + 1)) OrElse _
        (nFitNdx = nNumPointsRemaining AndAlso anFitPoints(nFitPrev) <> anFitPoints(nFitNdx) - 1) Then
            ' QuicklyTestPivots tracks the number of contiguous runs. Removing an isolated bar
            ' drops a run, removing a bar inside a run splits it into two, and removing a run's
            ' end leaves the count unchanged. nFitPrev is the last kept position, so adjacency is
            ' judged against the compacted list.
            If nNumTouches <= nMinPoints Then Return False
            nNumTouches -= 1
        '
        ' Both ends need testing--
        '
        ElseIf (nFitPrev < 0 OrElse anFitPoints(nFitPrev) <> anFitPoints(nFitNdx) - 1) AndAlso _
            anFitPoints(nFitNdx) + 1 <> anFitPoints(nFitNdx + 1) Then
            ' Neither neighbour is the adjacent bar, so the bar is a run by itself. Removal is
            ' refused once the run count is at MinPoints.
            If nNumTouches <= nMinPoints Then Return False
            nNumTouches -= 1
        ElseIf (nFitPrev >= 0 AndAlso anFitPoints(nFitPrev) = anFitPoints(nFitNdx) - 1) AndAlso _
            anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1) Then
            ' Both neighbours are adjacent bars, so removal splits one run into two.
            nNumTouches += 1
        End If
        ' True means the bar is noise and may be removed.
        Return True
    End Function
    '
    Private Shared Function CarefullyTestPivots(ByVal nMinPoints As Integer, ByVal nFitNdx As Integer, ByVal nLength As Integer, _
                                               ByVal anFitPoints As List(Of Integer), ByVal nNumPointsRemaining As Integer, _
                                               ByRef nNumTouches As Integer) As Boolean
        'Only one end needs to be tested--
        If nFitNdx = 0 Then
            ' CarefullyTestPivots follows the same run rules, but an isolated end bar is also kept
            ' when the gap to its neighbour reaches half the span. Example: span 31 and gap 16
            ' give 0.52, so the bar stays.
            If anFitPoints(nFitNdx) + 1 <> anFitPoints(nFitNdx + 1) Then
                If nNumTouches <= nMinPoints Then Return False
                If (CDbl(anFitPoints(nFitNdx + 1) - anFitPoints(nFitNdx)) / CDbl(nLength)) >= nMAXSPACE Then Return False
                nNumTouches -= 1
            End If
        ElseIf nFitNdx = nNumPointsRemaining Then
            If anFitPoints(nFitNdx - 1) <> anFitPoints(nFitNdx) - 1 Then
                If nNumTouches <= nMinPoints Then Return False
                If ((CDbl(anFitPoints(nFitNdx) - anFitPoints(nFitNdx - 1)) / CDbl(nLength)) >= nMAXSPACE) Then Return False
                nNumTouches -= 1
            End If
        Else
            If (anFitPoints(nFitNdx - 1) <> anFitPoints(nFitNdx) - 1) And (anFitPoints(nFitNdx) + 1 <> anFitPoints(nFitNdx + 1)) Then
                If nNumTouches <= nMinPoints Then Return False
                nNumTouches -= 1
            ElseIf (anFitPoints(nFitNdx - 1) = anFitPoints(nFitNdx) - 1) And (anFitPoints(nFitNdx) + 1 = anFitPoints(nFitNdx + 1)) Then
                nNumTouches += 1
            End If
        End If
        ' An end bar adjacent to its neighbour is removed without changing the run count.
        Return True
    End Function
    '
    ' Computes the directional error of each fit point relative to the trendline
    ' and returns the point indices sorted by that error.
    Private Shared Function ComputeDirectionalErrors(ByVal anFitPoints As List(Of Integer), ByVal nLastPointIndex As Integer, _
                                            ByVal afData() As Single, _
                                            ByVal fCoefA As Single, ByVal fCoefB As Single, ByVal bDataSign As Boolean) As Integer()
        Dim nRec As Integer
        Dim fValAtRec As Single
        Dim afSortError() As Single
        Dim anSortIndex() As Integer
        '
        ReDim afSortError(nLastPointIndex)
        ReDim anSortIndex(nLastPointIndex)

        '
        For nCount = 0 To nLastPointIndex
            nRec = anFitPoints.Item(nCount)            ' get the time location from the points
            If bDataSign Then
                ' bDataSign is true for lows, so the error is always (data - line) * data sign,
                ' the same measure as fDistX.
                fValAtRec = -(afData(nRec) - (fCoefA + fCoefB * nRec))
            Else
                fValAtRec = afData(nRec) - (fCoefA + fCoefB * nRec)
            End If
            afSortError(nCount) = fValAtRec       ' the rank array
            anSortIndex(nCount) = nCount          ' and the array of indices to chase the rank array data
        Next
        ' Ascending sort: the returned positions start with the bar farthest on the wrong side of
        ' the line.
        Array.Sort(afSortError, anSortIndex, 0, nLastPointIndex + 1)  ' sort the indirect reference array relative to the errors in the rank array
        Return anSortIndex
    End Function
    '
    Public Shared Function GetNextPivot(ByVal oData As CTrendline.structData, _
                                        ByRef nPivotDataSelection As CTrendline.enuDataSelection, _
                                        ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer) As Boolean

        ' find the rec higher in time between last high and last low
        '
        While nPivotNdx < Math.Min(oData.NumRec, oData.Pivots.PivotFoundAt(0).Length)
            ' When both sides have a pivot past nPivotRec, the earlier one wins and ties go to
            ' High.
            If oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) > nPivotRec And oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) > nPivotRec Then
                If oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) < oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) Then
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDirection.enuDirectionDown)
                    Return True
                Else
                    nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx)
                    nPivotDataSelection = ToData(enuDirection.enuDirectionUp)
                    Return True
                End If
            ElseIf oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx) > nPivotRec Then
                nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.Low)(nPivotNdx)
                nPivotDataSelection = ToData(enuDirection.enuDirectionDown)
                Return True
            ElseIf oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx) > nPivotRec Then
                nPivotRec = oData.Pivots.PivotFoundAt(enuDataSelection.High)(nPivotNdx)
                nPivotDataSelection = ToData(enuDirection.enuDirectionUp)
                Return True
            Else
                ' The table index advances only when neither side has a pivot past nPivotRec.
                nPivotNdx += 1
            End If
        End While
        Return False
    End Function
    '
    ' Finds the pivot that is current at nPivotNdx (or at nPivotRec when consolidating).
    ' If there is none then it returns false.
    '
    Public Shared Function GetCurPivot(ByVal oData As CTrendline.structData, _
                                       ByVal nPivotDataSelection As CTrendline.enuDataSelection, _
                                       ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer, _
                                       ByVal bConsolidation As Boolean) As Boolean
        Dim nNdx As Integer
        Dim nTable As Integer
        If nPivotNdx < 0 Then
            Return False   ' no more pivots, return false
        End If
        nNdx = oData.Pivots.PivotFoundAt(nPivotDataSelection)(nPivotNdx)
        ' Consolidation looks up the table by bar nPivotRec. Otherwise it uses the pivot rec
        ' recorded at nPivotNdx.
        If bConsolidation Then
            If nPivotRec < 0 Or nPivotRec >= oData.NumRec Then Return False
            nTable = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec)
            If nTable < 0 Then Return False
        Else
            If nNdx < 0 Then
                Return False   ' no more pivots, return false
            End If
            nTable = oData.Pivots.PivotIndex(nPivotDataSelection)(nNdx)
            If nTable < 0 Then Return False
        End If
        If oData.Pivots.TablePivots(nPivotDataSelection) Is Nothing Or oData.Pivots.TableFoundAt(nPivotDataSelection) Is Nothing Then
            Return False   ' no pivot tables
        End If
        ' Both outputs are replaced: the pivot's rec and the bar where it was found.
        nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nTable)
        nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nTable)
        Return True
    End Function
    ' Returns the previous pivot on the same side. If there is none it returns false.

    Public Shared Function GetPrevSSPivot(ByVal oData As CTrendline.structData, _
                                          ByVal nPivotDataSelection As CTrendline.enuDataSelection, _
                                          ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer) As Boolean
        Dim nIndex As Integer
        ' nPivotRec should be a pivot rec, so PivotIndex - 1 is the previous pivot on the same
        ' side.
        If nPivotRec < 0 Then Return False
        '
        ' get the previous table entry
        '
        nIndex = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec) - 1
        '
        ' If the index is < 0 then no pivot was found so return false
        '
        If nIndex < 0 Then Return False
        nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nIndex)
        nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nIndex)
        Return True
    End Function
    '
    ' Searches back for the previous same side pivot at or before nCurrRec
    '
    Public Shared Function GetPrevSameSidePivot(ByVal nCurrRec As Integer, ByRef nPivotRec As Integer, ByRef nPivotNdx As Integer, _
                                                ByVal oData As CTrendline.structData, _
                                                ByVal nPivotDataSelection As CTrendline.enuDataSelection) As Boolean
        Do
            ' -1 in either value means no earlier pivot exists.
            If nPivotRec = -1 OrElse nPivotNdx = -1 Then
                nPivotRec = -1
            Else
                nPivotNdx = oData.Pivots.PivotIndex(nPivotDataSelection)(nPivotRec)
                While nPivotNdx >= 0
                    ' Scans the table downward for the first pivot strictly before nPivotRec; the
                    ' outer loop repeats until it is at or before nCurrRec.
                    If oData.Pivots.TablePivots(nPivotDataSelection)(nPivotNdx) < nPivotRec Then
                        nPivotRec = oData.Pivots.TablePivots(nPivotDataSelection)(nPivotNdx)
                        nPivotNdx = oData.Pivots.TableFoundAt(nPivotDataSelection)(nPivotNdx)
                        Exit While
                    End If
                    nPivotNdx -= 1
                End While
            End If
            If nPivotRec = -1 OrElse nPivotNdx = -1 Then Return False
        Loop While nPivotRec > nCurrRec
        Return True
    End Function
    '
    ' Averages the swing size between alternating high and low pivots going back from nPivotRec
    '
    Public Shared Function GetAvgPivotSwing(ByVal oData As CTrendline.structData, ByVal nPivotRec As Integer, _
                                            ByVal nPivotDataSelection As CTrendline.enuDataSelection, _
                                            ByVal nNumPivots As Integer) As Single
        Dim fSum As Single
        Dim nCount As Integer
        Dim nNumSwings As Integer
        Dim nDataSel As enuDataSelection, nOtherSel As enuDataSelection
        Dim nOtherNdx As Integer, nNdx As Integer, nHold As Integer
        '
        If nPivotRec < 0 Then Return 0
        nDataSel = nPivotDataSelection
        nNumSwings = 0
        ' NumRec is the padding value in the pivot tables, so this branch handles a request made
        ' from the padding.
        If nPivotRec = oData.NumRec Then
            nNdx = UBound(oData.Pivots.TablePivots(0))
            If oData.Pivots.TablePivots(0)(nNdx) = oData.NumRec Then
                nDataSel = enuDataSelection.High
                nOtherSel = enuDataSelection.Low
                nOtherNdx = nNdx - 1
                While nOtherNdx >= oData.NumRec
                    nOtherNdx = nNdx - 1
                End While
            ElseIf oData.Pivots.TablePivots(1)(nNdx) = oData.NumRec Then
                nDataSel = enuDataSelection.Low
                nOtherSel = enuDataSelection.High
                nOtherNdx = nNdx - 1
                While nOtherNdx >= oData.NumRec
                    nOtherNdx = nNdx - 1
                End While
            Else
                nOtherNdx = nNdx
                If oData.Pivots.TablePivots(0)(nNdx) > oData.Pivots.TablePivots(1)(nOtherNdx) Then
                    nDataSel = enuDataSelection.Low
                    nOtherSel = enuDataSelection.High
                Else
                    nDataSel = enuDataSelection.High
                    nOtherSel = enuDataSelection.Low
                End If
            End If
        Else
            nOtherSel = ReverseData(nDataSel)
            nNdx = oData.Pivots.PivotIndex(nDataSel)(nPivotRec)
            If nNdx < 0 Or oData.Pivots.TablePivots(nOtherSel) Is Nothing Then Return 0
            ' Pairs with the other side's pivot at the same table index if it comes before
            ' nPivotRec, otherwise with the one before it.
            nOtherNdx = DirectCast(IIf(oData.Pivots.TablePivots(nOtherSel)(nNdx) < nPivotRec, nNdx, nNdx - 1), Integer)
            If nOtherNdx < 0 Then Return 0
        End If
        ' Walks back in a zigzag: after each swing the sides swap and the next pair uses the
        ' previous pivot on the other side.
        For nCount = 1 To nNumPivots
            fSum += Math.Abs(oData.ArrData(nDataSel)(oData.Pivots.TablePivots(nDataSel)(nNdx)) - _
                             oData.ArrData(nOtherSel)(oData.Pivots.TablePivots(nOtherSel)(nOtherNdx)))
            nNumSwings += 1
            nNdx -= 1
            If nNdx < 0 Then Exit For
            nHold = nNdx
            nNdx = nOtherNdx
            nOtherNdx = nHold
            nDataSel = nOtherSel
            nOtherSel = ReverseData(nDataSel)
        Next
        ' nNumPivots must be at least 1; with zero the Single division gives NaN.
        Return fSum / nNumSwings
    End Function
    '
    Private Sub InitReportVars()

#If Debug Then
        ' Compiled only in Debug builds.
        Debug.Assert(mnStepDir <> 0)
#End If

        mbFoundBreak = False
        mbFoundBounce = False
        mbFoundReverseBreak = False
        mbIsValid = False
        moTLClone = Nothing
        ' Coefficients and indexes are not reset here; only flags, the clone and the minimum touch
        ' list are.
        If manTouches Is Nothing OrElse manTouches.Count < mnMinPoints Then  ' then set a minimum list
            manTouches = New List(Of Integer)            ' make a new one of the required size
            For nCount = 0 To mnMinPoints - 1
                manTouches.Add(0)
            Next
        End If
    End Sub
    '

    Enum enuPivotTerms
        ''' <summary>
        ''' Bit flags, so the combined members are unions of the single terms.
        ''' </summary>
        nShort = 1
        nMedium = 2
        nLong = 4
        nShortMedium = nShort Or nMedium
        nShortLong = nShort Or nLong
        nMediumLong = nMedium Or nLong
        nAll = nShort Or nMedium Or nLong
    End Enum

    Enum enuConstraint
        FreeFit = 0
    End Enum

    Enum enuExtendConstraint   'indicates the object that has to be fit when trend breaks or bounces
        FitTheBreak = 0
        SimpleForwardExtension ' did not break or bounce
        SimpleReverseExtension ' was not detected as broken. This starts off the reverse extension process
    End Enum

    Enum enuExtendStop
        StopAtBreak
        StopAtBreakOrBounce
        StopAtBounce
    End Enum

    Enum enuStopCondition
        StopAtR2Failure
        AllowOneSkippedPivot
    End Enum

    Enum enuDataSelection
        ''' <summary>
        ''' ArrData has only Low and High slots; closes live in ArrClose.
        ''' </summary>
        Low
        High
        Close
    End Enum

    Public Structure structData

        '--------------------------------------------------------------------------
        ' required variables
        '--------------------------------------------------------------------------
        Public NumRec As Integer   ' total number of bars available
        Public ArrData()() As Single   ' this is an array of low, high, and possibly close data
        Public ArrClose() As Single  ' Nothing if no array of closes is available
        Public Pivots As structPivots  ' holds the representations of the pivots
        Public nPivotTerm As enuTerm    ' duplicate to avoid dipping into the indicator object
        Public oDP As CNSDPBase   ' the data provider
        Public afATR() As Single   ' holds the average true range calc for all bars
        Public bIsIndicator As Boolean ' this variable identifies the zigzag call
        Public MM() As structPivots  ' holds the mm values. Not used except for the pivots and piv tables
        '
        Public Sub New(ByVal ArrLow() As Single, _
                       ByVal ArrHigh() As Single, _
                       ByVal ArrClose() As Single, _
                       ByVal oDP As CNSDPBase, ByVal bIsIndicator As Boolean)

            ' Only indexes 0 and 1 exist.
            ReDim ArrData(1)
            ArrData(CTrendline.enuDataSelection.High) = ArrHigh
            ArrData(CTrendline.enuDataSelection.Low) = ArrLow
            Me.ArrClose = ArrClose
            ' Bar count comes from the data provider, not from the array lengths.
            NumRec = oDP.NumRec
            Me.oDP = oDP
            Me.bIsIndicator = bIsIndicator
        End Sub
        '
        Public Function InitPivotPoints(ByVal nTerm As enuTerm, ByVal oIndicatorLib As CIndicatorLibBase) As Boolean
            Dim nPivotDegree As Integer
            Dim anLowPivots() As Integer, anHighPivots() As Integer, oImmArray As CCalculationsBase
            '
            ' Section to initialize the pivots tables before use.
            '
            Dim fMultiply() As Single = {1.0}
            Dim inputIndicatorObject As COTDPBase = DirectCast(oDP, COTDPBase)
            If Not bIsIndicator Then
                inputIndicatorObject.UpdateCalculations(0)
                oImmArray = inputIndicatorObject.GetDPCalculation(enuDPCalculationType.enuDPCalculationTypePivotPoints, nTerm, fMultiply)
                With Pivots
                    ReDim .PivotFoundAt(1)
                    .PivotFoundAt(enuDataSelection.Low) = oImmArray.ArrayIntegerData(enuDataSelection.High)  ' filled from above
                    .PivotFoundAt(enuDataSelection.High) = oImmArray.ArrayIntegerData(enuDataSelection.Low)   ' filled from above
                End With
                nPivotTerm = nTerm
            Else
                Select Case nTerm
                    Case enuTerm.enuTermShort
                        nPivotDegree = 2
                    Case enuTerm.enuTermMedium
                        nPivotDegree = 7
                    Case enuTerm.enuTermLong
                        nPivotDegree = 16
                End Select
                oIndicatorLib.indZigZag(0, NumRec, ArrData(CTrendline.enuDataSelection.High), ArrData(CTrendline.enuDataSelection.Low), _
                       nPivotDegree, anLowPivots, anHighPivots)
                With Pivots
                    ReDim .PivotFoundAt(1)
                    .PivotFoundAt(CTrendline.enuDataSelection.Low) = anHighPivots
                    .PivotFoundAt(CTrendline.enuDataSelection.High) = anLowPivots
                End With
                '
                ' save the term
                ' 
                nPivotTerm = nTerm
            End If
            ' The result is False when the found-at arrays do not match NumRec.
            Return CalcPivotTables(Pivots.PivotFoundAt, Pivots.PivotIndex, Pivots.TablePivots, Pivots.TableFoundAt, Pivots.NumPivots)
        End Function
        '
        Public Function CalcPivotTables(ByVal aPivotFoundAt()() As Integer, ByRef aPivotIndex()() As Integer, ByRef aTablePivots()() As Integer, ByRef aTableFoundAt()() As Integer, ByRef aNumPivots() As Integer) As Boolean
            Dim nPivotDataType As Integer
            Dim nCount As Integer, nLastAt As Integer, nRec3 As Integer, nFirstAt As Integer
            Dim nMaxPivots As Integer
            Dim nRec As Integer   ' current rec
            Dim nFoundAt As Integer ' found at rec
            '
            Dim lNumRec As Integer = oDP.NumRec  'holds total number of records
            ' this is the real table pointer to both the high and low arrays
            ' for draw overs, for now making the arrays the same size has no 
            ' cost and saves a lot of debugging time.
            '
            ReDim aPivotIndex(1) 'to as many as the number of records. 
            ReDim aTablePivots(1), aTableFoundAt(1), aNumPivots(1)
            ReDim aPivotIndex(0)(lNumRec - 1), aPivotIndex(1)(lNumRec - 1)
            '
            ' convert each record datafound at to an index datafound at
            '
            For nPivotDataType = 0 To 1
                ' Both found-at arrays must hold exactly one entry per bar.
                If UBound(aPivotFoundAt(nPivotDataType)) <> lNumRec - 1 Then
                    Return False
                End If
                nLastAt = -1
                nFoundAt = -1
                nFirstAt = 0
                ' PivotIndex maps each bar to the table index of the latest pivot whose rec is at
                ' or before it. Example: found-at values -1,-1,1,1,1,4 give PivotIndex
                ' -1,0,0,0,1,1, TablePivots 1,4, TableFoundAt 2,5 and NumPivots 2.
                For nRec = 0 To lNumRec - 1
                    If aPivotFoundAt(nPivotDataType)(nRec) <> nLastAt Then
                        nLastAt = aPivotFoundAt(nPivotDataType)(nRec)
                        For nRec2 = nFirstAt To nLastAt - 1
                            aPivotIndex(nPivotDataType)(nRec2) = nFoundAt
                        Next
                        nFoundAt += 1
                        nFirstAt = nLastAt
                    End If
                    aPivotIndex(nPivotDataType)(nFirstAt) = nFoundAt
                    nFirstAt += 1
                Next
                ' Bars past the last written position get the index of the final pivot.
                For nRec3 = nFirstAt To NumRec - 1 'set to a value past the actual number of pivots
                    aPivotIndex(nPivotDataType)(nRec3) = CShort(nFoundAt)
                Next
                ' Converts the last index into a count.
                aNumPivots(nPivotDataType) = CInt(nFoundAt + 1)
            Next
            ' Both sides share one table length, so tables can be indexed in step for high and
            ' low.
            nMaxPivots = Math.Max(aNumPivots(enuDataSelection.High), aNumPivots(enuDataSelection.Low))
            ReDim aTablePivots(0)(nMaxPivots - 1), aTablePivots(1)(nMaxPivots - 1)
            ReDim aTableFoundAt(0)(nMaxPivots - 1), aTableFoundAt(1)(nMaxPivots - 1)
            ' convert each index to a pivot rec and its pivot
            For nPivotDataType = 0 To 1
                nLastAt = -1
                nFoundAt = -1
                nFirstAt = 0
                For nRec = 0 To lNumRec - 1
                    If aPivotFoundAt(nPivotDataType)(nRec) <> nLastAt Then
                        nLastAt = aPivotFoundAt(nPivotDataType)(nRec)
                        nFoundAt += 1
                        ' -1 leading values never enter the table, since nLastAt starts at -1.
                        aTablePivots(nPivotDataType)(nFoundAt) = nLastAt  ' MM Pivot Recs
                        aTableFoundAt(nPivotDataType)(nFoundAt) = nRec               ' MM Pivot Array of found at data
                        nFirstAt = nLastAt
                    End If
                    nFirstAt += 1
                Next
            Next
            ' Padding entries hold NumRec in both tables, marking "no pivot" beyond the side's
            ' real count.
            For nCount = aNumPivots(enuDataSelection.High) To nMaxPivots - 1
                aTablePivots(enuDataSelection.High)(nCount) = NumRec
                aTableFoundAt(enuDataSelection.High)(nCount) = NumRec
            Next
            For nCount = aNumPivots(enuDataSelection.Low) To nMaxPivots - 1
                aTablePivots(enuDataSelection.Low)(nCount) = NumRec
                aTableFoundAt(enuDataSelection.Low)(nCount) = NumRec
            Next
            Return True
        End Function


        Public Sub InitAverageTrueRange(ByVal nPeriod As Integer, ByVal oIndicatorLib As CIndicatorLibBase)
            Dim afLow() As Single, _
                afHigh() As Single, _
                afClose() As Single, _
                fWVI() As Single

            '
            afHigh = ArrData(enuDataSelection.High)
            afLow = ArrData(enuDataSelection.Low)
            ' Without closes, highs stand in for the previous close in the true range.
            afClose = CType(IIf(ArrClose Is Nothing, afHigh, ArrClose), Single())
            ReDim fWVI(NumRec - 1)
            ' Periods under 2 or empty data leave afATR unchanged.
            If nPeriod < 2 Then
                Exit Sub
            End If
            '
            If NumRec <= 0 Then
                Exit Sub
            End If
            indWildersVolatility(0, NumRec, afHigh, afLow, afClose, nPeriod, afATR)
        End Sub

        '---------------------------------------------------------------------------------------------------------
        ' Public Methods and Properties
        '---------------------------------------------------------------------------------------------------------
        Public Function indWildersVolatility( _
        ByVal lStartRec As Integer, _
        ByVal lNumRec As Integer, _
        ByRef afHigh() As Single, _
        ByRef afLow() As Single, _
        ByRef afClose() As Single, _
        ByVal lPeriods As Integer, _
        ByRef afWVI() As Single) As Boolean
            '
            ' Return WilderVolatility for all recs passed in array
            ' Upon error return False
            '
            Dim lCount As Integer
            Dim afTR() As Single               ' True Range values
            Dim fA As Single, fB As Single, fC As Single, fSum As Single
            Dim lLast As Integer
            '
            If lNumRec <= 0 Then
                Exit Function
            End If
            lLast = lStartRec + lNumRec - 1
            If lLast < 0 Then
                Exit Function
            End If
            ReDim afTR(lLast)
            ' Reallocated before the bounds checks, so the checks that follow exit with zeros in
            ' the output.
            ReDim afWVI(lLast)
            If lLast > UBound(afClose) Or _
               lLast > UBound(afHigh) Or _
               lLast > UBound(afLow) Then
                Exit Function
            End If
            ' At least lPeriods + 1 bars are needed.
            If lPeriods <= 0 Or lPeriods > lLast Then
                Exit Function
            End If
            ' establish the initial values by averaging
            '
            afTR(0) = CType(Math.Abs(afHigh(0) - afLow(0)), Single) ' the first point is the tr distance
            fSum = afTR(0)
            For lCount = 1 To lPeriods - 1
                fA = CType(Math.Abs(afHigh(lCount) - afLow(lCount)), Single)
                fB = CType(Math.Abs(afClose(lCount - 1) - afHigh(lCount)), Single)
                fC = CType(Math.Abs(afClose(lCount - 1) - afLow(lCount)), Single)
                afTR(lCount) = AverageTrueRange(fA, fB, fC) 'get the max of fA,fb,fc
                fSum += afTR(lCount)
            Next
            ' Bars before lPeriods - 1 stay 0.
            afWVI(lPeriods - 1) = fSum / lPeriods  ' set the first value as an average
            ' next build up the exponentially weighted average
            '
            For lCount = lPeriods To lLast
                fA = CType(Math.Abs(afHigh(lCount) - afLow(lCount)), Single)
                fB = CType(Math.Abs(afClose(lCount - 1) - afHigh(lCount)), Single)
                fC = CType(Math.Abs(afClose(lCount - 1) - afLow(lCount)), Single)
                afTR(lCount) = AverageTrueRange(fA, fB, fC)
                ' Wilder smoothing. Example: period 14, previous 2.0 and TR 3.4 give (13 * 2.0 +
                ' 3.4) / 14 = 2.1.
                afWVI(lCount) = CType((((lPeriods - 1) * afWVI(lCount - 1) + afTR(lCount)) / lPeriods), Single)
            Next
            indWildersVolatility = True
        End Function

        Private Shared Function AverageTrueRange(ByVal fDistance1 As Single, ByVal fDistance2 As Single, ByVal fDistance3 As Single) As Single
            ' Ties return the first of the equal distances, which has the same value.
            If fDistance1 >= fDistance2 And fDistance1 >= fDistance3 Then
                Return fDistance1
            ElseIf fDistance2 >= fDistance1 And fDistance2 >= fDistance3 Then
                Return fDistance2
            End If
            Return fDistance3
        End Function
        '
        Public Sub InitMinMaxData(ByVal nOrder As Integer)
            Dim nLastData As Integer      'last data index
            Dim nData As Integer
            Dim alData()()() As Single
            Dim lMinMaxOrder As Integer, lRec As Integer, lPivotRec As Integer, lLastRec As Integer
            '
            ' The pivots contain recorded info, but not a min/max difference table of pivots
            ' This table will be calculated here.
            '
            nLastData = UBound(ArrData(0))
            ' Built only once; later calls do nothing, whatever order they pass.
            If MM Is Nothing Then
                ' MM(0) is left empty, so order 1 always uses the branch without the lower-order
                ' pivot tables.
                ReDim alData(nOrder), MM(nOrder)
                ReDim alData(0)(1)
                alData(0)(0) = ArrData(0)
                alData(0)(1) = ArrData(1)
                For nData = 1 To nOrder
                    ReDim alData(nData)(1)
                    ReDim alData(nData)(0)(nLastData) 'dimension this vector to the current size
                    alData(nData - 1)(0).CopyTo(alData(nData)(0), 0)
                    modCommonMinMax.FindMinimaFirstEq(alData(nData)(0))
                    ReDim alData(nData)(1)(nLastData)
                    alData(nData - 1)(1).CopyTo(alData(nData)(1), 0)
                    modCommonMinMax.FindMaximaFirstEq(alData(nData)(1))
                Next
                '
                ' now init the higher order trend pivots using the min max of the lower order
                '
                '
                For lMinMaxOrder = 1 To nOrder
                    ReDim MM(lMinMaxOrder).PivotFoundAt(1)
                    For nDir = 0 To 1
                        ReDim MM(lMinMaxOrder).PivotFoundAt(nDir)(nLastData)
                        ' -1 for lows (dir 0) and +1 for highs (dir 1).
                        Dim nData2 As Integer = nDir * 2 - 1
                        lPivotRec = -1
                        For lRec = 0 To nLastData
                            ' Recs are stored through CShort, so they must fit in a Short.
                            MM(lMinMaxOrder).PivotFoundAt(nDir)(lRec) = CShort(lPivotRec)
                            ' Bars holding FLT_FLOOR at this order are skipped.
                            If alData(lMinMaxOrder)(nDir)(lRec) <> FLT_FLOOR Then
                                lLastRec = lRec
                                lRec += 1  ' look to the next bar
                                If lRec <= nLastData Then  'so there is a next bar 

                                    ' if we were in a candidate pivot from data in the lower order, but not in this case
                                    ' then realize the last record that we were in a min/max and set a pivot at the first
                                    ' record that we are not.

                                    If alData(lMinMaxOrder - 1)(nDir)(lRec) = FLT_FLOOR And Not MM(lMinMaxOrder - 1).PivotIndex Is Nothing Then
                                        ' Jumps to the next lower-order pivot and fills the
                                        ' skipped bars with the current pivot.
                                        Dim nTransNdx As Integer = MM(lMinMaxOrder - 1).PivotIndex(nDir)(lLastRec) + 1
                                        If nTransNdx < MM(lMinMaxOrder - 1).NumPivots(nDir) Then
                                            Dim lFoundAt As Integer = MM(lMinMaxOrder - 1).TableFoundAt(nDir)(nTransNdx)
                                            If lFoundAt <= nLastData Then
                                                Dim lPivot As Integer = MM(lMinMaxOrder - 1).TablePivots(nDir)(nTransNdx)
                                                For lRec2 = lRec To lFoundAt - 1
                                                    MM(lMinMaxOrder).PivotFoundAt(nDir)(lRec2) = CShort(lPivotRec)
                                                Next
                                                lRec = lFoundAt
                                                If (alData(lMinMaxOrder - 1)(nDir)(lPivot) - alData(lMinMaxOrder)(nDir)(lLastRec)) * nData2 < 0 Then
                                                    lPivotRec = lLastRec
                                                End If
                                            End If
                                        End If
                                        MM(lMinMaxOrder).PivotFoundAt(nDir)(lRec) = CShort(lPivotRec)
                                    Else
                                        ' The last candidate bar becomes the pivot when the next
                                        ' lower-order value lies beyond it away from the data
                                        ' side.
                                        If (alData(lMinMaxOrder - 1)(nDir)(lRec) - alData(lMinMaxOrder)(nDir)(lLastRec)) * nData2 < 0 Then
                                            lPivotRec = lLastRec
                                        End If
                                        MM(lMinMaxOrder).PivotFoundAt(nDir)(lRec) = CShort(lPivotRec)
                                    End If
                                End If
                            End If
                        Next
                    Next
                    ' calc other facets here in the pivot
                    CalcPivotTables(MM(lMinMaxOrder).PivotFoundAt, MM(lMinMaxOrder).PivotIndex, _
                                    MM(lMinMaxOrder).TablePivots, MM(lMinMaxOrder).TableFoundAt, MM(lMinMaxOrder).NumPivots)


                Next
            End If
        End Sub
    End Structure

    Public Structure structPivots
        ''' <summary>
        ''' Each array has one entry per bar; TablePivots and TableFoundAt are indexed by pivot
        ''' number and padded with NumRec.
        ''' </summary>
        Public PivotFoundAt()() As Integer ' indicates the pivot recs (as rec index) for the high (dat = 1) or low data sequences
        Public PivotIndex()() As Integer  ' indicates the index to a table indexed by pivots for the data as above
        Public TablePivots()() As Integer  ' unique table indexed by pivot index to find the rec number of that pivot
        Public TableFoundAt()() As Integer   ' unique table indexed by pivot index to find the found at time of that pivot
        Public NumPivots() As Integer  ' total number of pivots
    End Structure
End Class
