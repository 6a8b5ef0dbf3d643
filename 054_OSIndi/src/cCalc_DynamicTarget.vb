' Computes, for each record, a price target and an eighth-step value from Wilder's pivot data, and
' exposes both through the CCalculationsBase array interface as two Single arrays. Six numeric
' parameters set through ParameterValue drive Calculate. Calculate fetches the pivot calculation
' from the data provider and recalculates it when needed. It then averages the distances between
' recent pivot highs and lows and projects that average, scaled by a percentage, away from a
' reference price. Callers read the results through ArraySingleData or SingleData, and ArrayNumRec
' reports their length once Calculate has passed its checks. The integer, date, trend-line,
' point-and-figure, pivot and scalar-value members raise error &H80004001 instead of returning
' data.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility.modUtility

''' <summary>
''' The two GUIDs given to ComClass fix the COM class and interface identities that COM clients bind
''' to.
''' </summary>
<ComClass("7F33EBE0-DF34-4d35-A268-061553563D45", "98E46B9E-CFA1-4f36-B97F-EDF9292F3F4C")> _
Public NotInheritable Class CCalc_DynamicTarget
    Inherits CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Stored by the Term setter, returned by the getter and copied by Clone. Calculate and
    ''' UniqueID never read it, and the pivot dependency is requested with enuTermNone.
    ''' </summary>
    Private mnTerm As enuTerm
    ''' <summary>
    ''' Parameter 0. It is passed to the pivot calculation and also sets the first computed record,
    ''' 2 * mnATRPeriods + 1.
    ''' </summary>
    Private mnATRPeriods As Integer
    ''' <summary>
    ''' Parameter 1. A negative value makes Calculate return at once, and the value is doubled into
    ''' the pivots-per-cycle count when mbAllCycles is False.
    ''' </summary>
    Private mnPivotCount As Integer
    ''' <summary>
    ''' Parameter 2. It is only passed through, unchanged, as the third pivot-calculation parameter.
    ''' </summary>
    Private mfPivotSense As Single
    ''' <summary>
    ''' Parameter 3. It selects between averaging every consecutive pivot leg and averaging
    ''' alternate legs chosen by pivot type.
    ''' </summary>
    Private mbAllCycles As Boolean
    ''' <summary>
    ''' Parameter 4. It sets whether the target is projected below (True) or above (False) the
    ''' reference price.
    ''' </summary>
    Private mbShortTarget As Boolean
    ''' <summary>
    ''' Parameter 5. It gives the share of the average pivot distance, in percent, that is added to
    ''' or subtracted from the reference price. For example, 100 applies the full average.
    ''' </summary>
    Private mfTargetPercent As Single
    ''' <summary>
    ''' Set only after Calculate's early-exit checks pass, and reported for both arrays. An aborted
    ''' Calculate therefore leaves the previous count and arrays in place.
    ''' </summary>
    Private mnNumRec As Integer
    ''' <summary>
    ''' One value per record. Entries before the first computed record stay 0.
    ''' </summary>
    Private mafTarget() As Single
    ''' <summary>
    ''' One eighth of the distance between target and reference price. With either direction it
    ''' comes out as the negative of that distance divided by 8.
    ''' </summary>
    Private mafEights() As Single

    Public Sub Dispose() Implements IDisposable.Dispose
        ' This Try/When pattern repeats in every getter and method of the class. The Catch runs
        ' only when FilterNativeException returns True, and the log then includes sNativeStack.
        ' Any other exception continues to the caller, and the Set blocks have no handler at all.
        Dim sNativeStack As String = String.Empty
        Try
            ' Erase leaves both fields Nothing but does not reset mnNumRec, so ArrayNumRec can
            ' still report the old count. SingleData then fails until Calculate or
            ' SetArraySingleData supplies new arrays.
            Erase mafTarget
            Erase mafEights
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' This fixed text is also the prefix of UniqueID.
                Name = "DynamicTarget"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Built from the name and all six parameters, but not Term. With the defaults it
                ' reads "DynamicTarget(14_10_1_True_False_100)", since Booleans concatenate as
                ' True or False.
                UniqueID = _
                  Name & "(" & _
                  mnATRPeriods & "_" & _
                  mnPivotCount & "_" & _
                  mfPivotSense & "_" & _
                  mbAllCycles & "_" & _
                  mbShortTarget & "_" & _
                  mfTargetPercent & _
                  ")"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Property Term() As enuTerm
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Calculate does not use this value.
                Term = mnTerm
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As enuTerm)
            ' Unlike the getter, the setter has no handler.
            mnTerm = Value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Matches the six indexes 0 to 5 accepted by ParameterName, ParameterValue and
                ' ParameterValueDefault.
                NumParameters = 6
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Index order here must match ParameterValue and ParameterValueDefault, because
                ' callers pair them by index.
                Select Case nIndex
                Case 0 : ParameterName = "ATR Periods"
                Case 1 : ParameterName = "Pivot Count"
                Case 2 : ParameterName = "Pivot Sensitivity"
                Case 3 : ParameterName = "All Cycles"
                Case 4 : ParameterName = "Short Target"
                Case 5 : ParameterName = "Target Percentage"
                Case Else
                    ' If the filter catches this exception, the getter returns Nothing rather than
                    ' a name.
                    Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Select Case nIndex
                Case 0 : ParameterValue = mnATRPeriods
                Case 1 : ParameterValue = mnPivotCount
                Case 2 : ParameterValue = mfPivotSense
                ' CInt of a Boolean gives -1 for True and 0 for False, so True comes back as -1.0,
                ' not 1.
                Case 3 : ParameterValue = CInt(mbAllCycles)
                Case 4 : ParameterValue = CInt(mbShortTarget)
                Case 5 : ParameterValue = mfTargetPercent
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' CInt rounds halves to the even integer, so 14.5 stores 14 and 15.5 stores 16. CBool
            ' treats any nonzero value as True, which lets -1 from the getter and the default 1
            ' both round-trip to True. Out-of-range indexes throw straight to the caller.
            Select Case nIndex
            Case 0 : mnATRPeriods = CInt(fValue)
            Case 1 : mnPivotCount = CInt(fValue)
            Case 2 : mfPivotSense = fValue
            Case 3 : mbAllCycles = CBool(fValue)
            Case 4 : mbShortTarget = CBool(fValue)
            Case 5 : mfTargetPercent = fValue
            Case Else
                Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Select Case nIndex
                ' The defaults are 14 ATR periods, 10 pivots, sensitivity 1, All Cycles on (1
                ' becomes True), Short Target off (0) and 100 percent.
                Case 0 : ParameterValueDefault = 14
                Case 1 : ParameterValueDefault = 10
                Case 2 : ParameterValueDefault = 1
                Case 3 : ParameterValueDefault = 1
                Case 4 : ParameterValueDefault = 0
                Case 5 : ParameterValueDefault = 100
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Matches the indexes 0 and 1 used by ArrayName, ArrayType, ArraySingleData and
                ' SingleData.
                NumArrays = 2
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' An unknown index raises error &H80004001 here. ArrayType instead throws
                ' ArgumentOutOfRangeException for the same case.
                Select Case nArrayIndex
                Case 0 : ArrayName = "Target"
                Case 1 : ArrayName = "Eights"
                Case Else
                    Call Err.Raise(&H80004001)
                    ArrayName = ""
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As CCalculationsBase.enumCalculationArrayType
        Dim sNativeStack As String = String.Empty
        Try
            Select Case nArrayIndex
            ' Both outputs are Single arrays, so only the Single accessors return data.
            Case 0 : ArrayType = enumCalculationArrayType.cat_Single
            Case 1 : ArrayType = enumCalculationArrayType.cat_Single
            Case Else
                Throw New System.ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' The index is not checked, so any value, valid or not, yields the shared record
                ' count. The count is 0 before the first successful Calculate.
                ArrayNumRec = mnNumRec
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim sNativeStack As String = String.Empty
        Try
            ' No integer arrays exist, so this raises the unsupported-member error for every
            ' index.
            Call Err.Raise(&H80004001)
            ArrayIntegerData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim sNativeStack As String = String.Empty
        Try
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Raised directly, without the logging filter the getter uses.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Dim sNativeStack As String = String.Empty
        Try
            ' Trend-line data is not produced by this calculation.
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Dim sNativeStack As String = String.Empty
        Try
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim sNativeStack As String = String.Empty
        Try
            ' Point-and-figure output does not apply, and all ByRef arguments are left untouched.
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim sNativeStack As String = String.Empty
        Try
            ' This class consumes pivot data from the provider's pivot calculation, but it does
            ' not supply any itself.
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim sNativeStack As String = String.Empty
        Try
            Select Case nArrayIndex
            Case 0
                ' Returns whatever modMain.CopyArray yields for the field. Before any Calculate or
                ' SetArraySingleData the field is Nothing.
                ArraySingleData = modMain.CopyArray(mafTarget)
            Case 1
                ArraySingleData = modMain.CopyArray(mafEights)
            Case Else
                Call Err.Raise(&H80004001)
                ArraySingleData = Nothing
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim sNativeStack As String = String.Empty
        Try
            Select Case nArrayIndex
            ' Arrays are reference types, so the field now shares the caller's array and sees its
            ' later changes. mnNumRec is not updated, so ArrayNumRec can disagree with this
            ' array's length.
            Case 0 : mafTarget = afData
            Case 1 : mafEights = afData
            Case Else : Call Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Select Case nArrayIndex
                ' lRec must lie in 0 to mnNumRec - 1. Outside that range, or after Dispose, the
                ' index fails and goes through the filter.
                Case 0 : SingleData = mafTarget(lRec)
                Case 1 : SingleData = mafEights(lRec)
                Case Else
                    Call Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            Select Case nArrayIndex
            ' Writes in place into the current array, and any index error reaches the caller
            ' directly.
            Case 0 : mafTarget(lRec) = fValue
            Case 1 : mafEights(lRec) = fValue
            Case Else
                Call Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Fills both arrays over every record of oDP. It computes a new target on each confirmed pivot
    ''' record and carries the last values forward on all other records. The pivot calculation is
    ''' obtained from oDP and reused when it already covers every record.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        Dim sNativeStack As String = String.Empty
        Dim oInd As CIndicatorLib, oATR As CCalculationsBase
        Dim fLastSignal As Single
        Dim lPivotsPerCycle As Integer
        Dim lLastRec As Integer
        Dim nPivotType As Integer, lTargetIdx As Integer
        Dim alPivotLowBar() As Integer, afPivotLow() As Single
        Dim alPivotHighBar() As Integer, afPivotHigh() As Single
        Dim afHighestHigh() As Single, afLowestLow() As Single, bSignalOK As Boolean
        Dim bIgnorePoint As Boolean, nCyclesetSize As Integer
        Dim bEndAverage As Boolean
        Dim fDistSum As Single, fAvgDist As Single, bStartsWithLow As Boolean
        Dim fPivot As Single, lPivotRefIndex As Integer
        Dim nNewPivotBar As Integer

        Try
            ' Created before the parameter checks. It supplies the highest-high and lowest-low
            ' helpers used on index 0.
            oInd = New CIndicatorLib

            ' A negative count exits with the previous results and mnNumRec untouched.
            If mnPivotCount < 0 Then
                Exit Sub
            End If
            ' With Pivot Count 5 the pivot calculation is asked for 10 pivots when alternate legs
            ' are used, and 5 when all cycles are averaged.
            If Not mbAllCycles Then
                lPivotsPerCycle = 2 * mnPivotCount
            Else
                lPivotsPerCycle = mnPivotCount
            End If

            ' The parameter array is ATR periods, pivots per cycle and sensitivity, converted to
            ' Single.
            oATR = oDP.GetDPCalculation(enuDPCalculationType.enuDPCalculationWildersPivots, enuTerm.enuTermNone, New Single() {mnATRPeriods, lPivotsPerCycle, _
              mfPivotSense})
            ' Recalculates the dependency only when its record count differs from the data
            ' provider's. An already current shared calculation is reused as is.
            If oATR.ArrayNumRec(0) <> oDP.NumRec Then
                Call oATR.Calculate(oDP, 0)
            End If
            ' If recalculating still did not cover every record, there is no complete pivot data
            ' to read, so nothing is written.
            If oATR.ArrayNumRec(0) <> oDP.NumRec Then
                Exit Sub
            End If

            ' With 14 ATR periods the first computed record is 29, so the provider needs at least
            ' 30 records or the calculation exits.
            lLastRec = 2 * mnATRPeriods + 1
            If lLastRec > oDP.NumRec - 1 Then
                Exit Sub
            End If

            mnNumRec = oDP.NumRec
            ' ReDim replaces any earlier arrays with zero-filled ones, so records before lLastRec
            ' read 0.
            ReDim mafTarget(mnNumRec - 1)
            ReDim mafEights(mnNumRec - 1)

            For lPivotRefIndex = lLastRec To mnNumRec - 1
                ' These three are reset per record. fLastSignal and fAvgDist are not reset, so
                ' they keep the values from the latest earlier computation in this call, starting
                ' at 0.
                bIgnorePoint = False
                fDistSum = 0
                nCyclesetSize = 0
                ' bSignalOK and the pivot arrays are ByRef outputs of the call. AndAlso tests
                ' bSignalOK only after the call has set it. The arrays list recent pivots from
                ' index 0 upward.
                If oATR.WildersPivotData(lPivotRefIndex, nPivotType, fPivot, nNewPivotBar, alPivotLowBar, afPivotLow, alPivotHighBar, _
                  afPivotHigh, bSignalOK) AndAlso bSignalOK Then
                    ' The pivot data holds every record from 2 * ATR Periods + 1 on; a new target
                    ' is computed on each record where a pivot is confirmed (bSignalOK), and the
                    ' records between carry it forward. bEndAverage starts False and turns True on
                    ' the first carried record, so a confirmation before any carried record
                    ' computes nothing.
                    If bEndAverage Then
                        ' In alternate-leg mode, a short target on pivot type -1, or a long target
                        ' on pivot type 1, pre-sets the skip flag. That makes index 0 and every
                        ' second index after it be measured. Otherwise index 0 is skipped and
                        ' indexes 1, 3 and so on are measured.
                        If Not mbAllCycles Then
                            If mbShortTarget AndAlso nPivotType = -1 Then
                                bIgnorePoint = True
                            End If
                            If Not mbShortTarget AndAlso nPivotType = 1 Then
                                bIgnorePoint = True
                            End If
                        End If
                        ' At most lPivotsPerCycle pivot slots are examined, and each exits early
                        ' once enough legs have been summed.
                        For lTargetIdx = 0 To lPivotsPerCycle - 1
                            ' A zero pivot price marks the end of available pivots, so fewer legs
                            ' are averaged on early data.
                            If afPivotHigh(lTargetIdx) = 0 Then
                                Exit For
                            End If
                            If afPivotLow(lTargetIdx) = 0 Then
                                Exit For
                            End If
                            ' With All Cycles every index is measured. Otherwise the flag
                            ' alternates measured and skipped indexes. With Pivot Count 2 and
                            ' lPivotsPerCycle 4, two legs are summed: from indexes 0 and 2, or
                            ' from 1 and 3.
                            If mbAllCycles OrElse bIgnorePoint Then
                                ' Only index 0 sets fLastSignal. When alternate mode skips index
                                ' 0, the reference price stays the one from the previous computed
                                ' record.
                                If lTargetIdx = 0 Then
                                    If TIIf(mbShortTarget, nPivotType <> -1, nPivotType <> 1) Then
                                        If mbShortTarget Then
                                            ' Short case: finds the highest high from the bar of
                                            ' the latest low pivot through the reference record,
                                            ' whose window length is that bar span plus one.
                                            oInd.indHighestHigh(alPivotLowBar(lTargetIdx), lPivotRefIndex - alPivotLowBar(lTargetIdx) + 1, _
                                              oDP.ArrHigh(), lPivotRefIndex - alPivotLowBar(lTargetIdx), afHighestHigh)
                                            ' The indicator result is read at the reference record
                                            ' itself, which gives the extreme reached since the
                                            ' pivot.
                                            fLastSignal = afHighestHigh(lPivotRefIndex)
                                            ' The first leg is the distance from the low pivot up
                                            ' to that highest high.
                                            fDistSum = fDistSum + Math.Abs(afPivotLow(lTargetIdx) - fLastSignal)
                                        Else
                                            ' Long case: mirrors the short branch using lows since
                                            ' the latest high pivot. The first leg runs from that
                                            ' high pivot down to the lowest low.
                                            oInd.indLowestLow(alPivotHighBar(lTargetIdx), lPivotRefIndex - alPivotHighBar(lTargetIdx) + 1, _
                                              oDP.ArrLow(), lPivotRefIndex - alPivotHighBar(lTargetIdx), afLowestLow)
                                            fLastSignal = afLowestLow(lPivotRefIndex)
                                            fDistSum = fDistSum + Math.Abs(fLastSignal - afPivotHigh(lTargetIdx))
                                        End If
                                    Else
                                        ' Otherwise the reference price is the pivot itself, high
                                        ' for short or low for long. The first leg is the span
                                        ' between the two pivots at index 0.
                                        fLastSignal = TIIf(mbShortTarget, afPivotHigh(lTargetIdx), afPivotLow(lTargetIdx))
                                        fDistSum = fDistSum + Math.Abs(afPivotLow(lTargetIdx) - afPivotHigh(lTargetIdx))
                                    End If
                                    nCyclesetSize = nCyclesetSize + 1
                                    ' True when the low pivot at index 0 lies on an earlier bar
                                    ' than the high pivot. This sets which neighbour pairs form
                                    ' the legs in All Cycles mode.
                                    bStartsWithLow = (alPivotHighBar(lTargetIdx) > alPivotLowBar(lTargetIdx))
                                Else
                                    ' Each later index adds up to two legs. The first is the span
                                    ' of the previous pivot pair, and the second links that pair
                                    ' to the current one. With lPivotsPerCycle 3, index 0 adds one
                                    ' leg and index 1 adds two, reaching 3.
                                    If mbAllCycles Then
                                        If bStartsWithLow Then
                                            fDistSum = fDistSum + Math.Abs(afPivotHigh(lTargetIdx - 1) - afPivotLow(lTargetIdx - 1))
                                            nCyclesetSize = nCyclesetSize + 1
                                            ' Checked between the two legs so that an odd
                                            ' lPivotsPerCycle stops exactly at the count.
                                            If nCyclesetSize = lPivotsPerCycle Then
                                                Exit For
                                            End If
                                            fDistSum = fDistSum + Math.Abs(afPivotLow(lTargetIdx - 1) - afPivotHigh(lTargetIdx))
                                            nCyclesetSize = nCyclesetSize + 1
                                        Else
                                            fDistSum = fDistSum + Math.Abs(afPivotHigh(lTargetIdx - 1) - afPivotLow(lTargetIdx - 1))
                                            nCyclesetSize = nCyclesetSize + 1
                                            If nCyclesetSize = lPivotsPerCycle Then
                                                Exit For
                                            End If
                                            fDistSum = fDistSum + Math.Abs(afPivotHigh(lTargetIdx - 1) - afPivotLow(lTargetIdx))
                                            nCyclesetSize = nCyclesetSize + 1
                                        End If
                                    Else
                                        ' Alternate mode adds one leg per measured index: the span
                                        ' between that index's low and high pivots.
                                        fDistSum = fDistSum + Math.Abs(afPivotLow(lTargetIdx) - afPivotHigh(lTargetIdx))
                                        nCyclesetSize = nCyclesetSize + 1
                                    End If
                                End If
                                ' Clearing the flag makes the next index be skipped in alternate
                                ' mode. In All Cycles mode the flag has no effect.
                                bIgnorePoint = False
                                ' All Cycles mode can reach this count. In alternate mode at most
                                ' half the indexes are measured, so the loop usually ends by its
                                ' own bound or a zero pivot.
                                If nCyclesetSize = lPivotsPerCycle Then
                                    Exit For
                                End If
                            Else
                                ' The skipped index sets the flag so that the following index is
                                ' measured.
                                bIgnorePoint = True
                            End If
                        Next
                        ' With no leg summed, for example Pivot Count 0, fAvgDist keeps its
                        ' previous value, starting at 0. The target then sits that far from
                        ' fLastSignal.
                        If nCyclesetSize > 0 Then
                            fAvgDist = fDistSum / nCyclesetSize
                        End If
                        ' Reference 100, average 4 and 100 percent give a short target of 96 or a
                        ' long target of 104. Eights is -0.5 in both cases.
                        If mbShortTarget Then
                            mafTarget(lPivotRefIndex) = fLastSignal - mfTargetPercent * fAvgDist / 100
                            mafEights(lPivotRefIndex) = (mafTarget(lPivotRefIndex) - fLastSignal) / 8
                        Else
                            mafTarget(lPivotRefIndex) = fLastSignal + mfTargetPercent * fAvgDist / 100
                            mafEights(lPivotRefIndex) = (fLastSignal - mafTarget(lPivotRefIndex)) / 8
                        End If
                    End If
                Else
                    ' No new confirmation on this record, so both values are carried forward.
                    ' lLastRec is at least 1 for any non-negative ATR period count, so the
                    ' previous slot exists.
                    mafTarget(lPivotRefIndex) = mafTarget(lPivotRefIndex - 1)
                    mafEights(lPivotRefIndex) = mafEights(lPivotRefIndex - 1)
                    If Not bEndAverage Then
                        bEndAverage = True
                    End If
                End If
            Next
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Function Clone() As CCalculationsBase
        Dim sNativeStack As String = String.Empty
        Try
            Dim oNewCalculations As CCalculationsBase
            ' The clone starts with empty arrays and mnNumRec 0, so it must be calculated before
            ' its data is read.
            oNewCalculations = New CCalc_DynamicTarget
            oNewCalculations.Term = mnTerm
            ' Copying through ParameterValue passes each Boolean as -1 or 0 and each count as a
            ' Single. The clone's setter converts them back with CBool and CInt.
            oNewCalculations.ParameterValue(0) = Me.ParameterValue(0)
            oNewCalculations.ParameterValue(1) = Me.ParameterValue(1)
            oNewCalculations.ParameterValue(2) = Me.ParameterValue(2)
            oNewCalculations.ParameterValue(3) = Me.ParameterValue(3)
            oNewCalculations.ParameterValue(4) = Me.ParameterValue(4)
            oNewCalculations.ParameterValue(5) = Me.ParameterValue(5)
            Clone = oNewCalculations
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' A constant that does not depend on the parameters.
                UpdateOrder = 10
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Date arrays are not part of this calculation's output.
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            ' The setter raises without going through the logging filter.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim sNativeStack As String = String.Empty
        Try
            ' Date input is unsupported for every index.
            Call Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sNativeStack As String = String.Empty
        Try
            ' No date arrays exist, so the assignment to Nothing is what the function returns if
            ' the error is caught.
            Call Err.Raise(&H80004001)
            ArrayDateData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Parameters are numeric only, so this calculation exposes no string-valued
                ' parameters.
                Call Err.Raise(&H80004001)
                StringValue = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' String parameters cannot be set, and the error goes straight to the caller.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Boolean settings are read and written through ParameterValue indexes 3 and 4
                ' instead.
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Raised directly, without logging.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' No date-valued parameters exist for this calculation.
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            ' The setter raises without the handler the getter has.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sNativeStack As String = String.Empty
            Try
                ' Numeric parameters are exposed only as Single through ParameterValue.
                Call Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            ' Double parameters cannot be set on this calculation.
            Call Err.Raise(&H80004001)
        End Set
    End Property
End Class
