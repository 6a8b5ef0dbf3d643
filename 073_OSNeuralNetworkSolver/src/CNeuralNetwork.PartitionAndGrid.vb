' Rescales values back to their original scale, checks them against grid ranges, splits a dataset
' at random into training, validation and generalization sets, and builds per-input bins with
' statistics. PartitionDataSet records each row's role in the Use column of a database table: 1
' for training, 2 for validation, 3 for generalization. CreateGrid bins every input, sets mabPerf,
' fills matVariableStats and then calls CalculateStatistics. CalculateStatistics asks
' GetSortedTargetPerBin for each bin's targets, filtered on Use = 1, so the spread figures cover
' only rows that PartitionDataSet last marked as training. InvRescale and IsWithinRange read
' mafGrid and the mabPerf flags that CreateGrid sets, and the long jobs stop early when mbQuit is
' set.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports OSUtility.CException
Imports OSUtility.modUtilities
Imports EldeLin.modStatic
Imports EldeLin.modLocalize
Imports EldeLin.modMain
Imports EldeLin.modDeclare
Imports EldeLin.modTrace
Imports EldeLin.modOTError
Imports OSUtility.modFile
Imports OSUtility
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Math
Imports System.ComponentModel
Imports System.Security.Permissions
Imports System.Runtime.Serialization

Partial Public Class CNeuralNetwork
    Implements ISerializable

#Region " Classes "


#End Region

#Region " Enums "

#End Region

#Region " Events "


#End Region

#Region " Constants "

#End Region

#Region " Variables "

#End Region

#Region " Utility/Calculate Functions "
    ''' <summary>
    ''' Returns the value unchanged for inputs whose mabPerf flag is False and for the None method.
    ''' It returns 0, the function's default, when mafGrid is Nothing, when mnRescaleMethod matches
    ''' no case, or when an exception is logged.
    ''' </summary>
    Public Function InvRescale(ByVal fValue As Double, ByVal nInp As Integer) As Single
        Dim fBound1 As Double
        Dim fBound2 As Double
        Dim sMsg As String = String.Empty

        Try
            '==========================================================================
            'inverse rescale method. It performs the exact inverse 
            'of the rescale process to recover the original value

            If (Not (mafGrid Is Nothing)) Then
                If (mabPerf(nInp)) Then
                    Select Case mnRescaleMethod
                        Case enuRescaleMethod.enuNone
                            InvRescale = CSng(fValue)
                            Exit Function
                        Case enuRescaleMethod.enuLinear
                            ' The linear bounds are grid points trimmed by mnSamplesOutOfRange at
                            ' each end, so 0 maps to fBound1 and 1 maps to fBound2. For example,
                            ' bounds 10 and 30 with a value of 0.25 give 10 + 20 * 0.25 = 15.
                            fBound1 = mafGrid(nInp, mnSamplesOutOfRange)
                            fBound2 = mafGrid(nInp, GRID_POINTS - mnSamplesOutOfRange)
                            ' Equal bounds would give a zero-width range, so the value is passed
                            ' through unchanged instead of collapsing to a single point.
                            If (fBound2 = fBound1) Then
                                InvRescale = CSng(fValue)
                            Else
                                InvRescale = CSng(fBound1 + (fBound2 - fBound1) * fValue)
                            End If
                            Exit Function
                        Case enuRescaleMethod.enuZScore
                            'Return the de-standardized value by multiplying the 
                            'standard deviation and adding the average (z-score rescale method)
                            If (matVariableStats(nInp).dStandardDeviation = 0) Then
                                InvRescale = CSng(fValue)
                            Else
                                ' For example, a standard deviation of 2, an average of 5 and a
                                ' value of 1.5 give 1.5 * 2 + 5 = 8.
                                InvRescale = CSng(fValue * matVariableStats(nInp).dStandardDeviation + matVariableStats(nInp).dAverage)
                            End If
                            Exit Function
                    End Select
                Else
                    InvRescale = CSng(fValue)
                    Exit Function
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try

    End Function

    ''' <summary>
    ''' Returns False when no grid exists. Inputs whose mabPerf flag is False always count as in
    ''' range. nBound trims the grid symmetrically, so nBound = 5 tests against grid(nInp, 5) and
    ''' grid(nInp, GRID_POINTS - 5).
    ''' </summary>
    Public Function IsWithinRange(ByVal fValue As Double, ByVal nInp As Integer, ByVal nBound As Integer) As Boolean
        Dim fBound1 As Double
        Dim fBound2 As Double
        Dim sMsg As String = String.Empty

        Try
            '==========================================================================
            'this function checks if the value is within Range. Either 5% (nbound) from the 
            'extremes of the variable (mafGrid(nInp,0) and mafGrid(nInp,99)) at least one time

            If (mafGrid Is Nothing) Then
                IsWithinRange = False
            Else
                If Not (mabPerf(nInp)) Then
                    IsWithinRange = True
                Else
                    fBound1 = mafGrid(nInp, nBound)
                    fBound2 = mafGrid(nInp, GRID_POINTS - nBound)

                    ' Both comparisons are inclusive, so a value equal to either bound counts as
                    ' within range; the non-short-circuit And just evaluates both sides.
                    IsWithinRange = ((fValue >= fBound1) And (fValue <= fBound2))

                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)

        End Try

    End Function
#End Region
#Region " Data Partition Functions"
    ''' <summary>
    ''' Returns the number of training rows and replaces the ByRef training arrays. The validation
    ''' and generalization arrays are replaced only when their modes are on and data mining is off.
    ''' Each sampled source row is also marked in the database through the anRec identifier at the
    ''' same index, so anRec must run parallel to the rows of afDataSetIn.
    ''' </summary>
    Public Function PartitionDataSet(ByVal afDataSetIn(,) As Single, ByVal afTargetIn() As Single, ByVal anRec() As Integer, ByVal asSymbol() As String, ByVal adDates() As Date, ByRef afDataSetTraining(,) As Single, ByRef afTargetTraining() As Single, ByRef afDataSetValidation(,) As Single, ByRef afTargetValidation() As Single, ByRef afDataSetGeneralization(,) As Single, ByRef afTargetGeneralization() As Single, ByVal nSize As Integer, ByVal nNumSamples As Integer, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Integer
        'this function selects a number of N random samples from the training dataset, where N = nNumSamples
        'It reads the samples from the input parameters (afDataSetIn and afTargetIn) and copy them to the
        'training, validation and generalization datasets

        Dim bUsed() As Boolean
        Dim lSample As Integer
        Dim lEnd As Integer
        Dim lInp As Integer

        'number of validation samples
        Dim nValSamples As Integer

        'number of generalization samples
        Dim nGenSamples As Integer

        'used as a flag in order to check if the sample becomes part of training, validation or generalization dataset
        Dim nUsed As Integer

        Dim sDataTable As String
        Dim sWhere As String
        Dim con As CADOConnection

        Dim sMsg As String = String.Empty

        Try

            'create a connection with data
            con = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            con.Open()

            'get the name of the data table - long or short-term period
            sDataTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
            ' nIndividual is passed as 0 here, while GetSortedTargetPerBin passes the real value.
            ' The reset to Use = 0 that follows applies to every row this WHERE clause selects, so
            ' rows not drawn stay marked as unused.
            sWhere = AddWhereStatement(sSymbol, dStartDate, dEndDate, 0, True)

            'initialize all samples as non used
            con.ExecuteNonQuery("UPDATE [" & sDataTable & "] SET [Use] = 0" & sWhere)

            ' ==== NO VALIDATION - NO GENERALIZATION - NO DATA RESIZING============================
            If (Not mbValidation And Not mbGeneralization) Then
                ' When the source holds fewer than 5% more rows than requested, everything is
                ' copied instead of drawn. For example, 1000 rows for 960 samples gives 1000 <
                ' 1008, so all 1000 rows are copied and returned.
                If nSize < 1.05 * nNumSamples Then
                    afDataSetTraining = CType(afDataSetIn.Clone, Single(,))
                    afTargetTraining = CType(afTargetIn.Clone, Single())
                    'update data table and set all samples used in the training process
                    con.ExecuteNonQuery("UPDATE [" & sDataTable & "] SET [Use] = 1" & sWhere)
                    con.Close()
                    con.Dispose()
                    ' Setting the connection to Nothing before returning stops the Finally block
                    ' from closing and disposing it a second time.
                    con = Nothing
                    Return nSize
                End If
            End If

            Try
                ' Clamping keeps the number of draws no larger than the number of distinct rows,
                ' which the rejection loop below needs in order to finish.
                If nNumSamples > nSize Then nNumSamples = nSize

                'here we keep track if the sample is already picked (used in training, validation or generalization)
                ReDim bUsed(nSize - 1)

                'if validation is used knowledge prior determines the number of validation samples
                If mbValidation AndAlso Not mbDataMining Then
                    ' The floating result is rounded when stored in the Integer, so 15% of 333
                    ' samples (49.95) becomes 50. In data-mining mode both counts stay 0, every
                    ' draw goes to training, and the validation and generalization arrays are left
                    ' as passed.
                    nValSamples = (nNumSamples * mfValidationSamples) / 100.0F
                    ReDim afTargetValidation(nValSamples - 1)
                    ReDim afDataSetValidation(nValSamples - 1, mnNumInputs - 1)
                End If

                If mbGeneralization AndAlso Not mbDataMining Then
                    nGenSamples = (nNumSamples * mfGeneralizationSamples) / 100.0F
                    ReDim afTargetGeneralization(nGenSamples - 1)
                    ReDim afDataSetGeneralization(nGenSamples - 1, mnNumInputs - 1)
                End If

                'Resize the arrays
                ReDim afTargetTraining(nNumSamples - nValSamples - nGenSamples - 1)
                ' For example, 1000 samples with 200 for validation and 100 for generalization
                ' size the training arrays to rows 0..699.
                ReDim afDataSetTraining(nNumSamples - nValSamples - nGenSamples - 1, mnNumInputs - 1)

                ' The loop position decides where a row goes: the first nValSamples draws go to
                ' validation, the next nGenSamples to generalization and the rest to training. The
                ' random pick only decides which source row is used.
                For lSample = 0 To nNumSamples - 1
RepeatStep:
                    'the sample is picked randomly
                    Randomize()
                    ' Randomize reseeds from the system timer on every attempt. Rnd returns a
                    ' value in [0, 1), so lEnd always falls in 0..nSize-1.
                    lEnd = Int(nSize * Rnd())
                    ' A row that was already taken sends control back to RepeatStep for another
                    ' draw. This ends because there are at least as many rows as draws, but the
                    ' number of retries grows as fewer unused rows remain.
                    If (bUsed(lEnd) = False) Then
                        If lSample < nValSamples Then
                            'this part of the function is training the validation dataset
                            For lInp = 0 To mnNumInputs - 1
                                afDataSetValidation(lSample, lInp) = afDataSetIn(lEnd, lInp)
                            Next lInp
                            afTargetValidation(lSample) = afTargetIn(lEnd)
                            nUsed = 2 'validation

                        ElseIf (lSample < nValSamples + nGenSamples) Then
                            'this part of the function is training the generalization dataset
                            For lInp = 0 To mnNumInputs - 1
                                afDataSetGeneralization(lSample - nValSamples, lInp) = afDataSetIn(lEnd, lInp)
                            Next lInp
                            afTargetGeneralization(lSample - nValSamples) = afTargetIn(lEnd)
                            nUsed = 3 'generalization

                        Else
                            'this part of the function is training the training dataset
                            For lInp = 0 To mnNumInputs - 1
                                afDataSetTraining(lSample - nValSamples - nGenSamples, lInp) = afDataSetIn(lEnd, lInp)
                            Next lInp
                            afTargetTraining(lSample - nValSamples - nGenSamples) = afTargetIn(lEnd)
                            nUsed = 1
                        End If

                        ' The Use code written here is 1, 2 or 3 according to the branch taken
                        ' above, and the row is located through its Rec value rather than its
                        ' array index.
                        con.ExecuteNonQuery("UPDATE [" & sDataTable & "] SET [Use] = " & nUsed & " WHERE [Rec] = " & anRec(lEnd))
                        bUsed(lEnd) = True
                    Else
                        GoTo RepeatStep
                    End If

                    ' Progress is reported every 250 draws, and DoEvents keeps the host responsive
                    ' during long partitions.
                    If (lSample Mod 250 = 0) Then
                        RaiseEvent Message("", TL("%1%", Format(lSample / nNumSamples * 100, "#.00")))
                        goProcess.DoEvents(True)
                    End If

                Next lSample

                RaiseEvent Message("", TL("%1%", Format(GRID_POINTS, "#.00")))

                con.Close()
                con.Dispose()
                con = Nothing

                ' Only the training count is returned; callers derive the other set sizes from the
                ' arrays themselves.
                Return nNumSamples - nValSamples - nGenSamples

            Catch ex As System.OutOfMemoryException
                ' The memory error is rethrown as a CException, which the outer Catch handles only
                ' when its FilterNativeException filter accepts it.
                MsgBox(TL("Try collecting fewer data samples (use a smaller data collection period and/or symbol list)."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Insufficient memory"))
                Throw New CException(Err.Number, Err.Description, ex)
            End Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        Finally
            ' This runs on exception paths, where the connection may still be open; the normal
            ' return paths have already set it to Nothing.
            If con IsNot Nothing Then
                con.Close()
                con.Dispose()
            End If
        End Try

    End Function


    ''' <summary>
    ''' Draws the requested number of distinct rows at random, without touching any database and
    ''' without splitting. Returns the row count placed in the output arrays, and nNumInputs sets
    ''' how many columns are copied.
    ''' </summary>
    Public Function ResizeDataSet(ByVal nNumInputs As Short, ByVal afDataSetIn(,) As Single, ByVal afTargetIn() As Single, ByRef afDataSetOut(,) As Single, ByRef afTargetOut() As Single, ByVal nSize As Integer, ByVal nNumSamples As Integer) As Integer
        'this function selects a number of N random samples from the training dataset, where N = nNumSamples
        'It reads the samples from the input parameters (afDataSetIn and afTargetIn) and copy them to the
        'training dataset

        Dim bUsed() As Boolean
        Dim lSample As Integer
        Dim lStart As Integer
        Dim lStop As Integer
        Dim lEnd As Integer
        Dim lInp As Integer

        Dim sMsg As String = String.Empty

        Try
            ' The random path runs only when nSize is at least 1.05 times nNumSamples, which also
            ' guarantees enough distinct rows for the draws. For example, 2000 rows for 1000
            ' samples are drawn, while 1040 rows for 1000 samples are copied whole and 1040 is
            ' returned.
            If nSize < 1.05 * nNumSamples Then
                'Update the number of samples value
                afDataSetOut = CType(afDataSetIn.Clone, Single(,))
                afTargetOut = CType(afTargetIn.Clone, Single())
                Return nSize
            End If

            lStop = nSize - 1
            lStart = 0
            'here we keep track if the sample is already picked (used in training, validation or generalization)
            ReDim bUsed((lStop))

            ReDim afTargetOut(nNumSamples - 1)
            ReDim afDataSetOut(nNumSamples - 1, nNumInputs - 1)

            For lSample = 0 To nNumSamples - 1
RepeatStep:
                'the sample is picked randomly
                Randomize()
                ' lStart is 0 and lStop is nSize - 1, so this yields an index in 0..nSize-1, the
                ' same range as in PartitionDataSet.
                lEnd = Int((lStop - lStart + 1) * Rnd()) + lStart
                ' Rows already taken are rejected and drawn again, so no source row appears twice
                ' in the output.
                If (bUsed(lEnd) = False) Then

                    For lInp = 0 To nNumInputs - 1
                        afDataSetOut(lSample, lInp) = afDataSetIn(lEnd, lInp)
                    Next lInp
                    afTargetOut(lSample) = afTargetIn(lEnd)
                    bUsed(lEnd) = True
                Else
                    GoTo RepeatStep
                End If

            Next lSample

            'Update the number of samples value
            Return nNumSamples
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
        End Try

    End Function
#End Region
#Region " Grid calculation function"
    ''' <summary>
    ''' Returns True when the user quits or an exception is logged, and False when it completes. All
    ''' binning happens only in data-mining mode; otherwise the function just resets
    ''' matVariableStats and returns False.
    ''' </summary>
    Public Function CreateGrid(ByVal afDataSet(,) As Single, ByVal afTarget() As Single, ByVal lSize As Long, ByVal anInputTypes() As Integer, ByVal sUniqueID As String, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer) As Boolean
        Dim lSort As Integer
        Dim nInp As Integer
        Dim lCurr As Integer
        Dim lBins As Integer
        Dim lTotal As Integer
        Dim lPrevBin As Integer
        'used for the equal frequency bins
        Dim lFillBins As Integer
        Dim lPelatis As Integer
        'Variables used for the statistical measures
        Dim fZ As Single
        Dim fTotal As Single
        Dim fMedTotal As Single
        Dim fMinBin As Single
        Dim fMaxBin As Single
        Dim fMinValBin As Single
        Dim fMaxValBin As Single
        'Object that holds the input values after a sorting call
        Dim afBinLimits() As Single
        Dim adMedValues() As Single
        Dim sCaption As String
        Dim lNumBins As Integer
        Dim lGetSorted As Integer
        Dim sMsg As String = String.Empty

        Try

            ' ReDim without Preserve throws away every statistic from an earlier grid. Indexes
            ' 0..mnNumInputs are allocated, although only 0..mnNumInputs-1 are filled below.
            ReDim matVariableStats(mnNumInputs)

            If mbDataMining Then
                'Get the information about the performance
                ReDim mabPerf(mnNumInputs - 1)
                ' SetBinArray is called before manBins is read in the loop below, since
                ' manBins(nInp) sizes each input's arrays.
                SetBinArray(anInputTypes)

                Dim afSortedDataSet(mnNumInputs - 1, mnMaxBins - 1) As Single
                'Go for each input one by one
                For nInp = 0 To mnNumInputs - 1
                    RaiseEvent Message("Discretizing Data Samples for " & IIf(bLong, "Long", "Short") & " Network (Input " & (nInp + 1) & " of " & mnNumInputs & ").", "")
                    ' Every per-bin array is sized from manBins(nInp); bins that are never filled
                    ' keep their zero values.
                    lNumBins = manBins(nInp)
                    ReDim matVariableStats(nInp).afAvg(lNumBins - 1)
                    ReDim matVariableStats(nInp).afMedian(lNumBins - 1)
                    ReDim matVariableStats(nInp).afMax(lNumBins - 1)
                    ReDim matVariableStats(nInp).afMin(lNumBins - 1)
                    ReDim matVariableStats(nInp).afBinHigh(lNumBins - 1)
                    ReDim matVariableStats(nInp).afBinLow(lNumBins - 1)
                    ReDim matVariableStats(nInp).anSamples(lNumBins - 1)
                    ReDim matVariableStats(nInp).afStDev(lNumBins - 1)
                    ReDim matVariableStats(nInp).afQuartileUp(lNumBins - 1)
                    ReDim matVariableStats(nInp).afQuartileDown(lNumBins - 1)
                    With matVariableStats(nInp)

                        'Quick check if variable have to be rejected or no associated with the target value
                        If (Not (anInputTypes(nInp) = enuAIMeasurementType.enuFilter) And Not (anInputTypes(nInp) = enuAIMeasurementType.enuSystem)) Then
                            ' Only inputs other than filter and system types get mabPerf = True.
                            ' The rest keep False from the ReDim, so InvRescale passes them
                            ' through and IsWithinRange always accepts them.
                            mabPerf(nInp) = True
                            ' GetSortedData returns the row count and fills two arrays. The
                            ' adMedValues values are compared for ties and give each bin's low and
                            ' high; the afBinLimits values are averaged and give each bin's min
                            ' and max.
                            lGetSorted = GetSortedData(sUniqueID, adMedValues, afBinLimits, bLong, sSymbol, dStartDate, dEndDate, nIndividual, nInp + 1)
                            If (lGetSorted > 0) Then
                                lTotal = lGetSorted
                                ' This is the target size for equal-frequency bins, rounded when
                                ' stored in the Integer.
                                lFillBins = lTotal / mnNumBins
                                lBins = 0
                                lSort = 0
                                fTotal = 0
                                fMedTotal = 0
                                fMinBin = System.Single.PositiveInfinity
                                fMaxBin = System.Single.NegativeInfinity
                                fMinValBin = System.Single.PositiveInfinity
                                fMaxValBin = System.Single.NegativeInfinity
                                ' lBins counts across all bins while lCurr counts within the
                                ' current bin only, so lFillBins acts as a cumulative threshold
                                ' rather than a per-bin size.
                                For lPelatis = 0 To lGetSorted - 1
                                    lBins = lBins + 1
                                    lCurr = lCurr + 1
                                    fZ = afBinLimits(lPelatis)
                                    fTotal = fTotal + fZ
                                    fMedTotal = fMedTotal + adMedValues(lPelatis)
                                    fMinBin = Min(fMinBin, fZ)
                                    fMaxBin = Max(fMaxBin, fZ)
                                    fMinValBin = Min(fMinValBin, adMedValues(lPelatis))
                                    fMaxValBin = Max(fMaxValBin, adMedValues(lPelatis))
                                    'Is bin end? If unique values continue to fill last bin
                                    'no more new bins
                                    If lBins >= lFillBins Then
                                        'Check for unique values
                                        While lPelatis < lGetSorted - 1
                                            If (Not (adMedValues(lPelatis + 1) = adMedValues(lPelatis))) Then
                                                Exit While
                                            End If
                                            lPelatis = lPelatis + 1
                                            lBins = lBins + 1
                                            lCurr = lCurr + 1
                                            fZ = afBinLimits(lPelatis)
                                            fTotal = fTotal + fZ
                                            fMedTotal = fMedTotal + adMedValues(lPelatis)
                                            fMinBin = Min(fMinBin, fZ)
                                            fMaxBin = Max(fMaxBin, fZ)
                                            fMinValBin = Min(fMinValBin, adMedValues(lPelatis))
                                            fMaxValBin = Max(fMaxValBin, adMedValues(lPelatis))
                                        End While
                                        ' The stored average and median are means over the bin:
                                        ' afAvg uses the afBinLimits values and afMedian uses the
                                        ' adMedValues values.
                                        .anSamples(lSort) = lCurr
                                        .afBinLow(lSort) = fMinValBin
                                        .afBinHigh(lSort) = fMaxValBin
                                        .afAvg(lSort) = fTotal / lCurr
                                        .afMedian(lSort) = fMedTotal / lCurr
                                        .afMin(lSort) = fMinBin
                                        .afMax(lSort) = fMaxBin
                                        lSort = lSort + 1
                                        'Clear for the next set of values
                                        fTotal = 0
                                        fMedTotal = 0
                                        lCurr = 0
                                        fMinBin = System.Single.PositiveInfinity
                                        fMaxBin = System.Single.NegativeInfinity
                                        fMinValBin = System.Single.PositiveInfinity
                                        fMaxValBin = System.Single.NegativeInfinity
                                        'This is for the unique values. The bins always have a total number of
                                        'seen values in order to have a "balance " sized bins. But lCurr can be
                                        'always "greater" than the lFillBins value. That's why an extra for
                                        'had to be done (for unique values).
                                        lFillBins = 0
                                        ' The next threshold is the samples stored so far plus one
                                        ' more target share. For example, with 100 rows and 4
                                        ' bins, a first bin stretched by ties to 28 rows gives a
                                        ' next threshold of 28 + 25 = 53, so the second bin closes
                                        ' after 25 rows.
                                        For lPrevBin = 0 To lSort - 1
                                            lFillBins = lFillBins + .anSamples(lPrevBin)
                                        Next
                                        lFillBins = lFillBins + CInt(lTotal / mnNumBins)
                                        'Just in case
                                        If lFillBins > lTotal Then
                                            lFillBins = lTotal
                                        End If
                                        'Just to leave this procedure if all bins were filled
                                        If lSort = mnNumBins Then
                                            Exit For
                                        End If
                                    End If
                                Next
                            End If
                        Else
                            'Enumerate the variable value
                            sCaption = TL("Creating Grid for " & IIf(bLong, "Long", "Short") & " Network (Input " & (nInp + 1) & " of " & mnNumInputs & ").")
                            ' Filter and system inputs are treated as integer categories
                            ' 0..lNumBins-1. Each category scans every row, and afDataSet is
                            ' indexed input-first here, unlike the row-first arrays in
                            ' PartitionDataSet.
                            For lSort = 0 To lNumBins - 1
                                lTotal = 0
                                fTotal = 0
                                lCurr = 0
                                fMinBin = System.Single.PositiveInfinity
                                fMaxBin = System.Single.NegativeInfinity
                                For lPelatis = 0 To lSize - 1
                                    ' The exact equality test means only whole-number input values
                                    ' can match a category.
                                    If (afDataSet(nInp, lPelatis) = lSort) Then
                                        fZ = afTarget(lPelatis)
                                        fMinBin = Min(fMinBin, fZ)
                                        fMaxBin = Max(fMaxBin, fZ)
                                        fTotal = fTotal + fZ
                                        lTotal = lTotal + 1
                                    End If

                                    If (lPelatis Mod 250 = 0) Then
                                        RaiseEvent Message(sCaption, TL("%1%", Format((lPelatis * (lSort + 1)) / (lSize * lNumBins) * 100, "#.00")))
                                    End If
                                Next
                                ' A category with no matching rows keeps a sample count of 0, so
                                ' CalculateStatistics skips it.
                                If lTotal > 0 Then
                                    .afAvg(lSort) = fTotal / lTotal
                                    .afMin(lSort) = fMinBin
                                    .afMax(lSort) = fMaxBin
                                    .anSamples(lSort) = lTotal
                                End If
                                ' Setting low and high to the category value makes
                                ' GetSortedTargetPerBin use an equality filter for this bin.
                                .afMedian(lSort) = lSort
                                .afBinLow(lSort) = lSort
                                .afBinHigh(lSort) = lSort
                            Next
                        End If
                    End With
                    goProcess.DoEvents(True)
                    ' Quitting here returns True before any statistics are calculated.
                    If (mbQuit) Then Return True
                Next

                'Calculate distribution parameters
                CalculateStatistics(sUniqueID, sSymbol, dStartDate, dEndDate, nIndividual, bLong)

                ' mbQuit is checked again because CalculateStatistics can also stop early when it
                ' is set.
                If mbQuit Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sMsg, False)
            ' A logged exception is reported to the caller the same way as a quit.
            Return True
        End Try

    End Function

    ''' <summary>
    ''' For every input and every bin that has samples, fetches the bin's training targets from the
    ''' database and stores their standard deviation and quartiles in matVariableStats. Progress is
    ''' reported throughout, and it stops when mbQuit is set.
    ''' </summary>
    Private Sub CalculateStatistics(ByVal sUniqueID As String, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal bLong As Boolean)
        Dim lPelatis As Integer
        Dim lStat As Integer
        Dim nInp As Integer
        Dim lNumBins As Integer
        Dim lNumValues As Integer
        Dim fAvg As Single
        Dim lValues As Integer
        Dim afValues() As Single
        Dim fTemp As Single
        Dim sCaption As String

        sCaption = TL("Calculating Statistics for " & IIf(bLong, "Long", "Short") & " Network.")
        RaiseEvent Message(sCaption, TL("%1%", Format(0, "#.00")))
        For nInp = 0 To mnNumInputs - 1
            lNumBins = manBins(nInp)
            With matVariableStats(nInp)
                For lStat = 0 To lNumBins - 1
                    ' Bins with no samples, and bins with only one fetched target, keep a standard
                    ' deviation and quartiles of 0.
                    If .anSamples(lStat) > 0 Then
                        fTemp = 0
                        lNumValues = 0
                        fAvg = .afAvg(lStat)
                        lNumValues = GetSortedTargetPerBin(sUniqueID, afValues, bLong, sSymbol, dStartDate, dEndDate, nIndividual, nInp + 1, .afBinLow(lStat), .afBinHigh(lStat))
                        For lPelatis = 0 To lNumValues - 1
                            ' Deviations are measured from the stored bin average afAvg, not from
                            ' a mean recomputed over the fetched targets.
                            fTemp = fTemp + CSng((afValues(lPelatis) - fAvg) ^ 2)
                        Next
                        If lNumValues > 1 Then
                            ' Dividing by n - 1 gives the sample standard deviation, which needs
                            ' at least two values.
                            .afStDev(lStat) = Sqrt(fTemp / (lNumValues - 1))
                            ' The quartile indexes are Doubles rounded to the nearest even integer
                            ' on use. With 10 values, 7.5 becomes index 8 for the upper quartile
                            ' and 2.5 becomes index 2 for the lower; this works because the
                            ' fetched targets are sorted in ascending order.
                            .afQuartileUp(lStat) = afValues(Min(lNumValues - 1, (lNumValues / 4) * 3))
                            .afQuartileDown(lStat) = afValues(lNumValues / 4)
                        End If
                    End If
                    ' Progress combines finished inputs with the share of bins done in the current
                    ' one. For example, with 2 inputs of 4 bins, input 1 at bin 1 gives (0.5 +
                    ' 2/8) * 100 = 75%.
                    RaiseEvent Message(sCaption, TL("%1%", Format(((nInp / mnNumInputs) + ((lStat + 1) / (mnNumInputs * lNumBins))) * 100, "#.00")))
                    If mbQuit Then Exit Sub
                    goProcess.DoEvents(True)
                Next
            End With
        Next
    End Sub

    ''' <summary>
    ''' Builds a query for rows marked Use = 1 whose InputN value falls in the given bin, and
    ''' returns their Target values in ascending order through afTarget. The function result is the
    ''' number of values returned.
    ''' </summary>
    Private Function GetSortedTargetPerBin(ByVal sUniqueID As String, ByRef afTarget() As Single, ByVal bLong As Boolean, ByVal sSymbol As String, ByVal dStartDate As Date, ByVal dEndDate As Date, ByVal nIndividual As Integer, ByVal nVariable As Integer, ByVal fBinLow As Single, ByVal fBinHigh As Single) As Integer
        Dim lPelatis As Integer
        Dim sSQLStatement As String
        Dim sDataTable As String
        Dim db As CADOConnection
        Dim tbTemp As System.Data.DataTable
        Dim lNumValues As Integer
        Dim sWhere As String

        db = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        db.Open()

        sDataTable = sUniqueID & IIf(bLong, LONG_DATA_TABLE, SHORT_DATA_TABLE)
        sWhere = AddWhereStatement(sSymbol, dStartDate, dEndDate, nIndividual, True)
        sSQLStatement = "SELECT * FROM [" & sDataTable & "]" & sWhere
        ' The code assumes sWhere is either empty or a full WHERE clause, so it chooses between
        ' WHERE and AND.
        sSQLStatement = sSQLStatement & IIf(sWhere.Length = 0, " WHERE ", " AND ") & "USE = 1"
        ' Equal bounds, as for category bins, use an exact match; otherwise the bin is the
        ' half-open range (low, high]. For example, low 1.5 and high 2.5 on input 3 add "AND
        ' Input3 > 1.5 AND Input3 <= 2.5".
        If fBinLow = fBinHigh Then
            sSQLStatement = sSQLStatement & " AND Input" & nVariable & " = " & fBinHigh.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Else
            ' An infinite bound adds no condition. The invariant culture keeps a dot as the
            ' decimal separator in the SQL whatever the machine's locale.
            If Not Single.IsNegativeInfinity(fBinLow) Then sSQLStatement = sSQLStatement & " AND Input" & nVariable & " > " & fBinLow.ToString(System.Globalization.CultureInfo.InvariantCulture)
            If Not Single.IsPositiveInfinity(fBinHigh) Then sSQLStatement = sSQLStatement & " AND Input" & nVariable & " <= " & fBinHigh.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
        ' Ascending order is required by the quartile indexing in CalculateStatistics.
        sSQLStatement = sSQLStatement & " ORDER BY Target ASC"

        Try
            tbTemp = db.GetDataTable(sSQLStatement, sDataTable)

            ' When no table comes back, the function returns 0 and leaves afTarget untouched.
            If (Not (tbTemp Is Nothing)) Then
                lNumValues = tbTemp.Rows.Count
                ' A result with zero rows gives an empty array.
                ReDim afTarget(lNumValues - 1)

                For lPelatis = 0 To lNumValues - 1
                    afTarget(lPelatis) = tbTemp.Rows(lPelatis)("Target")
                Next

                tbTemp.Dispose()
                tbTemp = Nothing
            End If

        Finally
            ' The connection is closed even when the query fails; there is no Catch here, so the
            ' exception goes on to the caller.
            db.Close()
            db.Dispose()
        End Try

        Return lNumValues

    End Function
#End Region


End Class
