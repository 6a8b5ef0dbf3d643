' Builds and maintains the bar series that the class keeps in parallel arrays (mafOpen, mafHigh,
' mafLow, mafClose, mafVolume, madDate, madCloseDate, malTBO, mafOpenInt), indexed 0 to mlNumRec -
' 1. For point-and-figure tick processing, ProcessTickPointAndFigure asks
' GetNumPointAndFigureBoxes how many whole boxes a tick moved. It then either extends the current
' column through UpdateExistingBar or opens a reversal column through CreateNewBar, and it stores
' each column's box size in mafOpenInt. Bulk loads go through AddBarsToDP, which compacts input
' with AdjustData, runs Calculate, then replaces or appends to the arrays and reprocesses with
' ProcessDP. ReduceData drops the oldest bars, DeleteData drops the newest, and these three
' methods hold moDataLock's writer lock while they change the arrays.
Option Strict On
Option Explicit On

Imports System.Threading
Imports System.ComponentModel
Imports System.Math
Imports System.Runtime.InteropServices
Imports OSUtility
Imports EldeLin

Partial Public Class CDP
    Inherits EldeLin.COTDPBase
    Implements IDisposable

    ''' <summary>
    ''' Columns alternate direction: the last bar rises when its close is above its open, and any
    ''' other bar, including close = open, is treated as falling. A tick in the column's direction
    ''' extends it using the stored box size. A tick against it opens a new bar only when a freshly
    ''' computed box size gives at least mfUserParam1 boxes. Ticks that change nothing record the
    ''' time of the first such tick in mdOpenCalcDate.
    ''' </summary>
    Private Sub ProcessTickPointAndFigure(ByVal dTime As Date, ByVal fPrice As Single, ByVal fVolume As Single, ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)
        Dim fBoxSize As Single, nNumBoxes As Integer, fPrevClose As Single, dStartTime As Date, fNewBarOpen As Single

        ' Defaults the new column's start to this tick; a pending mdOpenCalcDate replaces it when
        ' a reversal bar is created.
        dStartTime = dTime

        If mlNumRec > 0 Then
            fPrevClose = mafClose(mlNumRec - 1)
        End If

        If mlNumRec = 0 Then    'First Calc
            If mnCalcParamUnit = enuPriceUnit.enuPriceUnitPoints Then
                ' The first bar's price is floored to a multiple of mfCalcParam and kept at 0.01
                ' or more. Example: 103.7 with 3 gives floor(34.57) * 3 = 102.
                CreateNewBar(CSng(Max(Floor(fPrice / mfCalcParam) * mfCalcParam, 0.01)), fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
                ' mafOpenInt holds the column's box size here, not open interest. CreateNewBar
                ' zeroes it, so this assignment has to come after that call.
                mafOpenInt(0) = mfCalcParam    'Current box size
                Return
            Else
                ' fClose equals fPrevClose, so the box count is 0 and the return value is always
                ' False here; only the box size output is used.
                GetNumPointAndFigureBoxes(dTime, fPrice, fPrice, True, fBoxSize, 0)
                ' fBoxSize stays 0 when the ATR path returns before assigning it, so no bar is
                ' made and the next tick tries again.
                If fBoxSize <> 0 Then
                    CreateNewBar(fPrice, fVolume, dTime, dTime, bProcessDP, nNumBarsAdded)
                    mafOpenInt(0) = fBoxSize    'Current box size
                    Return
                Else
                    Return
                End If
            End If
        End If

        If mafClose(mlNumRec - 1) > mafOpen(mlNumRec - 1) Then
            If fPrice > fPrevClose Then
                ' Continuation reads the box size stored on the last bar. Example: close 100, box
                ' 2 and price 105 give floor(5 / 2) = 2 boxes, so the close becomes 104.
                If GetNumPointAndFigureBoxes(dTime, fPrice, fPrevClose, False, fBoxSize, nNumBoxes) Then
                    UpdateExistingBar(dTime, mafClose(mlNumRec - 1) + (nNumBoxes * fBoxSize), fVolume)
                    ' The column moved, so no stall time is pending any more.
                    mdOpenCalcDate = #12:00:00 AM#
                Else
                    ' Keeps the earliest time of a run of ticks that did not move the column, so
                    ' the next reversal bar can start there.
                    If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                    Exit Sub
                End If
            ElseIf fPrice < fPrevClose Then
                If GetNumPointAndFigureBoxes(dTime, fPrice, fPrevClose, True, fBoxSize, nNumBoxes) Then
                    ' A reversal too small for the minimum box count is ignored. Example: with
                    ' mfUserParam1 = 3 and box 1, a drop from 110 to 108.5 is floor(1.5) = 1 box,
                    ' which is fewer than 3.
                    If nNumBoxes < mfUserParam1 Then
                        If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                        Exit Sub
                    End If

                    ' The falling column starts one box below the old close. With a prior close of
                    ' 110, box 1 and 3 boxes, the open and high are 109 and the low and close are
                    ' 106.
                    fNewBarOpen = mafClose(mlNumRec - 1) - fBoxSize
                    If mdOpenCalcDate <> #12:00:00 AM# Then
                        dStartTime = mdOpenCalcDate
                    End If
                    ' In a falling column the high equals the open and the low equals the close;
                    ' the tick's volume becomes the bar's volume.
                    CreateNewBar(fNewBarOpen, fNewBarOpen, fNewBarOpen - (nNumBoxes * fBoxSize), fNewBarOpen - (nNumBoxes * fBoxSize), fVolume, dStartTime, dTime, bProcessDP, nNumBarsAdded)
                    mdOpenCalcDate = #12:00:00 AM#
                Else
                    If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                    Exit Sub
                End If
            Else
                If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                Exit Sub
            End If
        ElseIf fPrice < fPrevClose Then
            If GetNumPointAndFigureBoxes(dTime, fPrice, fPrevClose, False, fBoxSize, nNumBoxes) Then
                UpdateExistingBar(dTime, mafClose(mlNumRec - 1) - (nNumBoxes * fBoxSize), fVolume)
                mdOpenCalcDate = #12:00:00 AM#
            Else
                If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                Exit Sub
            End If
        ElseIf fPrice > fPrevClose Then
            If GetNumPointAndFigureBoxes(dTime, fPrice, fPrevClose, True, fBoxSize, nNumBoxes) Then
                If nNumBoxes < mfUserParam1 Then
                    If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                    Exit Sub
                End If

                ' Mirror of the falling case. With a prior close of 100, box 2 and 3 boxes, the
                ' open and low are 102 and the high and close are 108.
                fNewBarOpen = mafClose(mlNumRec - 1) + fBoxSize
                If mdOpenCalcDate <> #12:00:00 AM# Then
                    dStartTime = mdOpenCalcDate
                End If
                CreateNewBar(fNewBarOpen, fNewBarOpen + (nNumBoxes * fBoxSize), fNewBarOpen, fNewBarOpen + (nNumBoxes * fBoxSize), fVolume, dStartTime, dTime, bProcessDP, nNumBarsAdded)
                mdOpenCalcDate = #12:00:00 AM#
            Else
                If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
                Exit Sub
            End If
        Else
            If mdOpenCalcDate = #12:00:00 AM# Then mdOpenCalcDate = dTime
            Exit Sub
        End If

        ' After a continuation this rewrites the same size. After a reversal it stores the newly
        ' computed size, which the next continuation reads back. Without it the new bar would keep
        ' the 0 written by CreateNewBar.
        mafOpenInt(mlNumRec - 1) = fBoxSize    'New box size

    End Sub

    ''' <summary>
    ''' Returns True only when the box size is positive and at least one whole box lies between the
    ''' two prices. fBoxSize can be set even when the result is False. The non-reversing path reads
    ''' the last bar, so it needs mlNumRec &gt; 0.
    ''' </summary>
    Private Function GetNumPointAndFigureBoxes(ByVal dTime As Date, ByVal fClose As Single, ByVal fPrevClose As _
            Single, ByVal bReversing As Boolean, ByRef fBoxSize As Single, ByRef nNumBoxes As Integer) As Boolean
        Dim oDP As CNSDPBase
        Dim lATRIndex As Integer
        Dim fATR As Single

        'Note currently this is same for reversing or non-reversing bars - except that for non-reversing we override box size with
        'current box size (mafOpenInt(mlNumRec - 1)).
        If bReversing Then
            Select Case mnCalcParamUnit
                Case enuPriceUnit.enuPriceUnitPoints
                    fBoxSize = mfCalcParam      'Box size is just user entered parameter
                Case enuPriceUnit.enuPriceUnitPercent
                    If mlNumRec = 0 Then
                        ' The percent box is taken from the latest bar's close, or from the
                        ' incoming price when there are no bars yet. Example: 2 percent of 50
                        ' gives a box of 1.
                        fBoxSize = fClose * mfCalcParam / 100.0F
                    Else
                        fBoxSize = mafClose(mlNumRec - 1) * mfCalcParam / 100.0F
                    End If
                Case enuPriceUnit.enuPriceUnitATR
                    If moPeriod.BasePeriodicity = enuPeriodicity.enuPeriodTicks Then
                        ' Tick-based series measure ATR on a daily companion series; other series
                        ' use their own base periodicity and compression.
                        oDP = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
                    Else
                        oDP = GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, moPeriod.BasePeriodicity, moPeriod.BaseCompression)
                    End If
                    If oDP Is Nothing Then Return False

                    lATRIndex = oDP.FindRecordByDate(dTime)
                    If lATRIndex < 0 OrElse lATRIndex >= oDP.NumRec Then Return False

                    fATR = oDP.ATREx(lATRIndex, mnCalcATRPeriods)
                    ' A non-positive ATR or Single.MinValue counts as no value, so no box size is
                    ' produced.
                    If fATR <= 0 OrElse fATR = Single.MinValue Then Return False

                    fBoxSize = mfCalcParam * fATR
                Case Else
                    Throw New ApplicationException("Invalid period parameter: Unit=" & mnCalcParamUnit.ToString)
            End Select
        Else
            fBoxSize = mafOpenInt(mlNumRec - 1)
        End If

        If fBoxSize <= 0 Then
            Return False
        Else
            ' Example: |105.5 - 100| / 2 = 2.75, which floors to 2 boxes.
            nNumBoxes = CInt(Floor(Abs(fClose - fPrevClose) / fBoxSize))
            If nNumBoxes > 0 Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Appends a bar whose open, high, low and close all equal fPrice. It increments the caller's
    ''' bar counter and optionally reprocesses the DP from the previous bar onward.
    ''' </summary>
    Private Sub CreateNewBar(ByVal fPrice As Single, ByVal fVolume As Single, ByVal dOpenTime As Date, ByVal dCloseTime As Date, _
            ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)

        If mlNumRec > 0 Then
            ' Nudging a repeated open time by 1 ms keeps consecutive madDate values distinct.
            If madDate(mlNumRec - 1) = dOpenTime Then dOpenTime = dOpenTime.AddMilliseconds(1)    'Make sure date/time is unique
        End If

        ' Grows storage when the series is empty or within one slot of capacity, adding 32 slots
        ' beyond the current count.
        If mlNumRec <= 0 OrElse mlNumRec + 1 >= mafOpen.Length Then
            ResizeArrays(True, mlNumRec + 32)
        End If

        mlNumRec += 1
        nNumBarsAdded += 1  'Keep track of number of bars added by this call
        mafOpen(mlNumRec - 1) = fPrice
        mafHigh(mlNumRec - 1) = fPrice
        mafLow(mlNumRec - 1) = fPrice
        mafClose(mlNumRec - 1) = fPrice
        mafVolume(mlNumRec - 1) = fVolume

        madDate(mlNumRec - 1) = dOpenTime
        If moPeriod IsNot Nothing Then
            ' Close times are stored only for calculated or non-time-based periods; otherwise
            ' madCloseDate is left untouched.
            If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                madCloseDate(mlNumRec - 1) = dCloseTime
            End If
        End If
        ' Clears the slot; point-and-figure callers write the box size after this call.
        mafOpenInt(mlNumRec - 1) = 0

        If bProcessDP Then
            ' Starts processing at the bar before the new one (index mlNumRec - 2, floored at 0),
            ' so that bar's final values are included.
            ProcessDP(True, True, Max(0, mlNumRec - 2), False)

        End If

    End Sub

    ''' <summary>
    ''' Same as the single-price overload, but with separate open, high, low and close values, as
    ''' used for point-and-figure reversal columns.
    ''' </summary>
    Private Sub CreateNewBar(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal dOpenTime As Date, ByVal dCloseTime As Date, _
            ByVal bProcessDP As Boolean, ByRef nNumBarsAdded As Integer)

        If mlNumRec > 0 Then
            If madDate(mlNumRec - 1) = dOpenTime Then dOpenTime = dOpenTime.AddMilliseconds(1)    'Make sure date/time is unique
        End If

        If mlNumRec <= 0 OrElse mlNumRec + 1 >= mafOpen.Length Then
            ResizeArrays(True, mlNumRec + 32)
        End If

        mlNumRec += 1
        nNumBarsAdded += 1  'Keep track of number of bars added by this call
        mafOpen(mlNumRec - 1) = fOpen
        mafHigh(mlNumRec - 1) = fHigh
        mafLow(mlNumRec - 1) = fLow
        mafClose(mlNumRec - 1) = fClose
        mafVolume(mlNumRec - 1) = fVolume

        madDate(mlNumRec - 1) = dOpenTime
        If moPeriod IsNot Nothing Then
            If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                madCloseDate(mlNumRec - 1) = dCloseTime
            End If
        End If
        mafOpenInt(mlNumRec - 1) = 0

        If bProcessDP Then ProcessDP(True, True, Max(0, mlNumRec - 2), False)

    End Sub

    ''' <summary>
    ''' Folds one price into the last bar: it widens the high and low, moves the close and adds the
    ''' volume to the bar's total.
    ''' </summary>
    Private Sub UpdateExistingBar(ByVal dTime As Date, ByVal fPrice As Single, ByVal fVolume As Single)

        ' The filter runs only for raw time-based periods. FilterTick may replace fPrice with the
        ' last close before the bar is updated.
        If mbFilterBadTicks AndAlso Not moPeriod.Calculated AndAlso moPeriod.TimeBased Then
            FilterTick(fPrice)
        End If

        If fPrice > mafHigh(mlNumRec - 1) Then mafHigh(mlNumRec - 1) = fPrice
        If fPrice < mafLow(mlNumRec - 1) Then mafLow(mlNumRec - 1) = fPrice
        mafClose(mlNumRec - 1) = fPrice
        mafVolume(mlNumRec - 1) += fVolume
        If moPeriod IsNot Nothing Then
            If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                madCloseDate(mlNumRec - 1) = dTime
            End If
        End If

    End Sub

    ''' <summary>
    ''' Overwrites every value of the last bar. Volume is replaced rather than added, unlike the
    ''' single-price overload.
    ''' </summary>
    Private Sub UpdateExistingBar(ByVal dTime As Date, ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single)

        mafOpen(mlNumRec - 1) = fOpen
        mafHigh(mlNumRec - 1) = fHigh
        mafLow(mlNumRec - 1) = fLow
        mafClose(mlNumRec - 1) = fClose
        mafVolume(mlNumRec - 1) = fVolume
        If moPeriod IsNot Nothing Then
            If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                madCloseDate(mlNumRec - 1) = dTime
            End If
        End If
    End Sub

    ''' <summary>
    ''' Replaces an outlying price with the last close. The allowed range runs from half the low to
    ''' 1.5 times the high, with the factors swapped for negative values so each bound stays on the
    ''' correct side. Example: high 100 and low 90 allow 45 to 150.
    ''' </summary>
    Private Sub FilterTick(ByRef fPrice As Single)
        Dim fMaxPrice As Single, fMinPrice As Single

        moDataLock.AcquireReaderLock(TIMEOUT)
        Try
            If mafHigh(mlNumRec - 1) < 0 Then
                fMaxPrice = CSng(mafHigh(mlNumRec - 1) * 0.5)
            Else
                fMaxPrice = CSng(mafHigh(mlNumRec - 1) * 1.5)
            End If

            If mafLow(mlNumRec - 1) < 0 Then
                fMinPrice = CSng(mafLow(mlNumRec - 1) * 1.5)
            Else
                fMinPrice = CSng(mafLow(mlNumRec - 1) * 0.5)
            End If

            ' Or evaluates both comparisons; the result is the same as OrElse because neither side
            ' has side effects.
            If fPrice > fMaxPrice Or fPrice < fMinPrice Then
                fPrice = mafClose(mlNumRec - 1)
            End If
        Finally
            moDataLock.ReleaseReaderLock()
        End Try
    End Sub

    Public Property Name() As String
        Get
            Dim sProcName As String = String.Empty
            Try
                ' If the exception filter accepts an exception, it is logged and the getter falls
                ' through, returning Nothing.
                Return msName
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal sName As String)
            msName = sName
        End Set
    End Property

    Public Property Group() As String
        Get
            Dim sProcName As String = String.Empty
            Try
                ' Same pattern as Name: a logged exception makes the getter return Nothing.
                Return msGroup
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal sGroup As String)
            msGroup = sGroup
        End Set
    End Property

    ''' <summary>
    ''' Keeps only the newest lNumRec bars by shifting them to the front of each array, then shrinks
    ''' the arrays. It returns False when nothing would be removed, and also when an exception is
    ''' logged.
    ''' </summary>
    Public Function ReduceData(ByVal lNumRec As Integer) As Boolean
        Dim sProcName As String = String.Empty, lDelta As Integer, lCnt As Integer

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If lNumRec >= mlNumRec Then Return False
                ' Example: 100 bars reduced to 30 gives lDelta = 70, so index 0 receives bar 70
                ' and index 29 receives bar 99.
                lDelta = mlNumRec - lNumRec

                'Recreate the records we want to keep
                For lCnt = 0 To lNumRec - 1
                    mafOpen(lCnt) = mafOpen(lCnt + lDelta)
                    mafHigh(lCnt) = mafHigh(lCnt + lDelta)
                    mafLow(lCnt) = mafLow(lCnt + lDelta)
                    mafClose(lCnt) = mafClose(lCnt + lDelta)
                    mafVolume(lCnt) = mafVolume(lCnt + lDelta)
                    madDate(lCnt) = madDate(lCnt + lDelta)
                    If moPeriod IsNot Nothing Then
                        If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                            ' For non-time-based calculated series the trade bar index is
                            ' renumbered to the bar's new position, because it equals the position
                            ' there.
                            If moPeriod.TimeBased Then
                                malTBO(lCnt) = malTBO(lCnt + lDelta)
                            Else
                                malTBO(lCnt) = lCnt
                            End If
                            madCloseDate(lCnt) = madCloseDate(lCnt + lDelta)
                        Else
                            malTBO(lCnt) = malTBO(lCnt + lDelta)
                        End If
                    Else
                        malTBO(lCnt) = malTBO(lCnt + lDelta)
                    End If
                    mafOpenInt(lCnt) = mafOpenInt(lCnt + lDelta)    'Should probably not get this value, since probably recalculated, but can't right now
                Next lCnt

                mlNumRec = lNumRec

                ' Shrinking happens only after the copy, because the copy reads from indices
                ' beyond the new size.
                ResizeArrays(True, lNumRec)
                mdLastUpdated = Date.Now
                Return True
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

    'Processes data and adds it at the end or beginning
    Public Overrides Function AddBarsToDP(ByVal nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef _
            afLow() As Single, ByRef afClose() As Single, ByRef afVolume() As Single, ByRef adDate() As Date, ByRef _
            afOpenInt() As Single, ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean) As Integer
        ' Returns the net change in mlNumRec, which is 0 when it exits early. nNewStartNumBars
        ' counts the bars added or replaced, and ProcessDP reprocesses from the first of them.
        Dim nNumBarsAdded As Integer, lSavNumRec As Integer, bAddAtEnd As Boolean, nNewStartNumBars As Integer  'Number of bars added (note this is equal to nNewTotalNumBars - nCurrentNumBars)
        Dim aadCloseDate() As Date, lCnt As Integer, anTmp() As Integer
        Dim sProcName As String = String.Empty

        Try
            mbAdjustDailyData = bAdjustDailyData
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                ' Rejects empty input and invalid or tick periodicity; tick series are built
                ' through ProcessTicks instead.
                If nNumBars <= 0 Or _
                        moPeriod.Periodicity = enuPeriodicity.enuPeriodInvalid Or moPeriod.Periodicity = enuPeriodicity.enuPeriodTicks Or _
                        moPeriod.Compression <= 0 Then
                    Exit Function
                End If

                'Clean up data (date check)
                ReDim anTmp(nNumBars - 1)
                ' AdjustData compacts the input in place and may lower nNumBars. anTmp receives
                ' each kept bar's trade bar index.
                AdjustData(nNumBars, afOpen, afHigh, afLow, afClose, afVolume, adDate, anTmp, bAdjustDailyData, bUseRawData)
                If nNumBars <= 0 Then Exit Function

                If Not Calculate(moPeriod.NumBarsToLoad, nNumBars, _
                        afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, _
                        adDate, aadCloseDate, anTmp) Then
                    Exit Function
                End If

                'Figure out if we are adding data at beginning or end
                lSavNumRec = mlNumRec
                ' An empty series, or input that starts before the first stored bar, takes the
                ' replace path below.
                If mlNumRec <= 0 Then
                    bAddAtEnd = True
                ElseIf adDate(0) < madDate(0) Then  'Have to add to beginning
                    bAddAtEnd = True
                End If

                If bAddAtEnd Then 'Overwrite existing data (assumes we are adding data to end - if not delete everything)
                    ' Every input bar counts as new, so ProcessDP restarts at index 0.
                    nNewStartNumBars = nNumBars
                    If nNumBars < mlNumRec Then mlNumRec = nNumBars

                    ' Assigns array references, so the series now uses the caller's arrays
                    ' directly instead of its own.
                    mafOpen = afOpen
                    mafHigh = afHigh
                    mafLow = afLow
                    mafClose = afClose
                    mafVolume = afVolume
                    madDate = adDate
                    madCloseDate = aadCloseDate
                    malTBO = anTmp
                    mafOpenInt = afOpenInt

                    mlNumRec = nNumBars
                Else
                    ' Capacity for the worst case where every input bar is appended.
                    ResizeArrays(True, mlNumRec + nNumBars)

                    For lCnt = 0 To nNumBars - 1
                        ' Each input date is compared with the current last bar, which moves
                        ' forward as bars are appended. Example: with the last bar at 10:00, input
                        ' 10:00 overwrites it, 10:05 is appended, and a following 09:55 is older
                        ' than 10:05 and is ignored.
                        If adDate(lCnt) = madDate(mlNumRec + nNewStartNumBars - 1) Then
                            mafOpen(mlNumRec + nNewStartNumBars - 1) = afOpen(lCnt)
                            mafHigh(mlNumRec + nNewStartNumBars - 1) = afHigh(lCnt)
                            mafLow(mlNumRec + nNewStartNumBars - 1) = afLow(lCnt)
                            mafClose(mlNumRec + nNewStartNumBars - 1) = afClose(lCnt)
                            mafVolume(mlNumRec + nNewStartNumBars - 1) = afVolume(lCnt)
                            mafOpenInt(mlNumRec + nNewStartNumBars - 1) = afOpenInt(lCnt)
                            malTBO(mlNumRec + nNewStartNumBars - 1) = anTmp(lCnt)
                        ElseIf adDate(lCnt) > madDate(mlNumRec + nNewStartNumBars - 1) Then
                            mafOpen(mlNumRec + nNewStartNumBars) = afOpen(lCnt)
                            mafHigh(mlNumRec + nNewStartNumBars) = afHigh(lCnt)
                            mafLow(mlNumRec + nNewStartNumBars) = afLow(lCnt)
                            mafClose(mlNumRec + nNewStartNumBars) = afClose(lCnt)
                            mafVolume(mlNumRec + nNewStartNumBars) = afVolume(lCnt)
                            madDate(mlNumRec + nNewStartNumBars) = adDate(lCnt)
                            If moPeriod IsNot Nothing Then
                                If moPeriod.Calculated OrElse Not moPeriod.TimeBased Then
                                    madCloseDate(mlNumRec + nNewStartNumBars) = aadCloseDate(lCnt)
                                End If
                            End If
                            mafOpenInt(mlNumRec + nNewStartNumBars) = afOpenInt(lCnt)
                            malTBO(mlNumRec + nNewStartNumBars) = anTmp(lCnt)
                            nNewStartNumBars += 1
                        Else
                            goRTTracing.TraceVerbose("{0}: Date already exists in DP (past date), data ignored (DateReceived={1}, LastDPDate={2})", _
                                    msSymbol, adDate(lCnt), madDate(mlNumRec + nNewStartNumBars - 1))
                        End If
                    Next lCnt

                    ' Only appended bars raise the count; overwriting the last bar does not.
                    mlNumRec += nNewStartNumBars

                End If

                mdLastOptionChainSorted = #12:00:00 AM#

                If mlNumRec > 0 Then
                    ' With bars present, the last close is passed to
                    ' CalculateBaseStrikeAndIncrement together with mfOptionStrikeIncrement; with
                    ' no bars the increment is zeroed.
                    CalculateBaseStrikeAndIncrement(mafClose(mlNumRec - 1), True, True, 0, mfOptionStrikeIncrement)
                Else
                    mfOptionStrikeIncrement = 0
                End If

                'Reprocess DP cause data has changed
                If nNewStartNumBars > 0 AndAlso Not bUseRawData Then
                    ProcessDP(False, True, Max(mlNumRec - nNewStartNumBars, 0), False)
                End If

                If CPeriod.IsNonTimeBased(moPeriod.Periodicity) Then
                    ' For non-time-based periodicity the trade bar index is simply the position.
                    For lCnt = 0 To mlNumRec - 1
                        malTBO(lCnt) = lCnt
                    Next lCnt
                    If moPeriod.Periodicity = enuPeriodicity.enuPeriodTicks And mlNumRec > 0 Then mnNumTicks = CInt(mafVolume(mlNumRec - 1))  'Reset tick #
                End If

                mdLastUpdated = Date.Now
                ' Can be negative on the replace path. Example: 50 stored bars replaced by 40
                ' input bars returns -10.
                Return mlNumRec - lSavNumRec

            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Function

    ''' <summary>
    ''' Compacts the input arrays in place. It validates and adjusts each date against a trade
    ''' period and writes kept bars to the front. Bars that map to the previous kept bar's trade bar
    ''' index are merged into it, and bars with a lower index are dropped. nNumBars is set to the
    ''' number kept.
    ''' </summary>
    Public Sub AdjustData(ByRef nNumBars As Integer, ByRef afOpen() As Single, ByRef afHigh() As Single, ByRef afLow() As Single, ByRef afClose() As Single, _
            ByRef afVolume() As Single, ByRef adDate() As Date, ByRef alTBO() As Integer, _
            ByVal bAdjustDailyData As Boolean, ByVal bUseRawData As Boolean)
        Dim sProcName As String = String.Empty, lTBO As Integer, nActCnt As Integer, dDate As Date, bOK As Boolean
        Dim lCnt1 As Integer, dAdjustedDate As Date, oTradePeriodPC As INSTradePeriodPC

        Try
            'If a period has the same base and compression we want to use the trade period specific to that period. This way
            'important details such as start/end dates, start/end times, etc. can be set by user at a detailed level
            If (moPeriod.TimeBased AndAlso moPeriod.Periodicity <> enuPeriodicity.enuPeriodDaily) OrElse _
                    (moPeriod.Periodicity = moPeriod.BasePeriodicity AndAlso moPeriod.Compression = moPeriod.BaseCompression) Then
                ' A period that matches its base uses its own trade period; otherwise one is
                ' fetched for the base periodicity, with ticks mapped to daily.
                oTradePeriodPC = moTradePeriodPC
            Else
                If moPeriod.BasePeriodicity = enuPeriodicity.enuPeriodTicks Then
                    oTradePeriodPC = goTradePeriodMgr.GetReference(String.Empty, moTradePeriodPC.Country, moTradePeriodPC.Exchange, enuPeriodicity.enuPeriodDaily, 1, enuNSTimeZone.enuTZSystem, Nothing)
                Else
                    oTradePeriodPC = goTradePeriodMgr.GetReference(String.Empty, moTradePeriodPC.Country, moTradePeriodPC.Exchange, moPeriod.BasePeriodicity, moPeriod.BaseCompression, enuNSTimeZone.enuTZSystem, Nothing)
                End If
            End If

            For lCnt1 = 0 To nNumBars - 1
                bOK = True

                If Not bUseRawData Then
                    If bAdjustDailyData AndAlso Not CPeriod.IsIntradayPeriodicity(moPeriod.BasePeriodicity) Then
                        'For higher timeframes (daily or less) adjust dates that have no time component
                        If adDate(lCnt1).TimeOfDay.Ticks = 0 Then
                            If Not oTradePeriodPC.AdjustDailyDate(adDate(lCnt1), False, dAdjustedDate) Then
                                bOK = False
                            Else
                                adDate(lCnt1) = dAdjustedDate
                            End If
                        End If
                    End If
                End If


                If bOK Then
                    If bUseRawData Then
                        ' Raw data skips validation: positions become trade bar indices 1, 2, 3,
                        ' and dates are kept as given.
                        lTBO = lCnt1 + 1
                        dDate = adDate(lCnt1)
                    End If

                    'Validate to make sure it's a valid date (time) for trade period - will adjust date if too early or late for this period
                    'And get what the trade bar index would be (usually just one more than previous, but not necessarily in all cases)
                    If Not bUseRawData AndAlso Not oTradePeriodPC.ValidateDate(adDate(lCnt1), -1, dDate, lTBO) Then
                        bOK = False
                    Else
                        'Check to see if TBO "duplicated", if so combine data - just combine highs and lows, add volume and make close = close of last bar
                        'If duplicated we check so we don't get an error trying to add a dup date to end while adding data to the end of DP
                        If nActCnt > 0 Then
                            ' Merge example: the previous kept bar has index 5, high 10 and volume
                            ' 4. An incoming bar with index 5, high 12 and volume 3 leaves high
                            ' 12, volume 7, the incoming close and the incoming date.
                            If lTBO = alTBO(nActCnt - 1) Then
                                adDate(nActCnt - 1) = dDate
                                If afHigh(lCnt1) > afHigh(nActCnt - 1) Then afHigh(nActCnt - 1) = afHigh(lCnt1)
                                If afLow(lCnt1) < afLow(nActCnt - 1) Then afLow(nActCnt - 1) = afLow(lCnt1)
                                afVolume(nActCnt - 1) += afVolume(lCnt1)
                                afClose(nActCnt - 1) = afClose(lCnt1)
                                bOK = False

                            ElseIf lTBO <= alTBO(nActCnt - 1) Then
                                bOK = False
                            End If
                        End If

                        If bOK Then
                            ' nActCnt never exceeds lCnt1, so writing to the front never
                            ' overwrites an input bar that is still unread.
                            adDate(nActCnt) = dDate

                            alTBO(nActCnt) = lTBO
                            afOpen(nActCnt) = afOpen(lCnt1)
                            afHigh(nActCnt) = afHigh(lCnt1)
                            afLow(nActCnt) = afLow(lCnt1)
                            afClose(nActCnt) = afClose(lCnt1)
                            afVolume(nActCnt) = afVolume(lCnt1)

                            nActCnt = nActCnt + 1
                        End If
                    End If
                End If
            Next lCnt1
            ' If an exception is logged, this line is skipped and nNumBars keeps its caller value.
            nNumBars = nActCnt
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    'NOTE: if you want to delete everything lStartRec should be set to 0
    Public Sub DeleteData(ByVal lStartRec As Integer)
        ' Removes every bar from lStartRec to the end. A start outside 0 to mlNumRec - 1 leaves
        ' the data unchanged.
        Dim sProcName As String = String.Empty, nNumRec As Integer

        Try
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                If lStartRec >= mlNumRec Or lStartRec < 0 Then Exit Sub
                nNumRec = mlNumRec - lStartRec
                If nNumRec <= 0 Then Exit Sub

                mlNumRec -= nNumRec
                ResizeArrays(True, mlNumRec)
                ' Reprocessing starts at the new last bar.
                ProcessDP(False, False, mlNumRec - 1, False)
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Sub

    ''' <summary>
    ''' Feeds each tick to ProcessTick and returns the largest bar count it reports. It returns -1
    ''' for rejected input or when no count exceeds -1, and 0 if an exception is logged.
    ''' </summary>
    Public Function ProcessTicks(ByRef adTimes() As Date, ByRef afPrices() As Single, ByRef afVolume() As Single, ByVal nTicks As Integer) As Integer
        Dim sProcName As String = String.Empty, lCnt As Integer, nBarsAdded As Integer
        Dim nNumBarsAdded As Integer

        Try
            nNumBarsAdded = -1

            If nTicks <= 0 Or _
                    moPeriod.Periodicity = enuPeriodicity.enuPeriodInvalid Or moPeriod.Periodicity = enuPeriodicity.enuPeriodTicks Or _
                    moPeriod.Compression <= 0 Then
                nNumBarsAdded = -1
                Return nNumBarsAdded
            End If

            For lCnt = 0 To nTicks - 1
                ' The count from ProcessTick is kept as a maximum rather than a sum across ticks.
                ProcessTick(adTimes(lCnt), afPrices(lCnt), afVolume(lCnt), True, False, nBarsAdded)
                If nBarsAdded > nNumBarsAdded Then nNumBarsAdded = nBarsAdded
            Next lCnt

            mdLastUpdated = Date.Now
            Return nNumBarsAdded
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the trade period that AdjustData uses for time-based non-daily periods and for
    ''' periods that match their base.
    ''' </summary>
    Public Sub UpdateTradePeriodPC(ByVal oTradePeriodPC As INSTradePeriodPC)

        Dim sProcName As String = String.Empty
        Try
            moTradePeriodPC = oTradePeriodPC
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sProcName)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try

    End Sub

End Class
