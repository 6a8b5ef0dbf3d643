' Turns a commitments-of-traders report series into per-bar values for a chart: for each bar, the
' net long position (long minus short) of commercial, non-commercial and unreportable traders,
' plus the lowest and highest of those three. Calculate walks the bars and the reports forward
' together, takes for each bar the report whose date range contains the bar's date, and then trims
' every array to end at the last bar that got a report. It also lists the indexes of bars whose
' date equals a report date exactly. Every accessor uses the same array numbering: 0 to 4 are the
' Single arrays and 5 is the integer bar-index list. Members this calculation has no use for raise
' error &H80004001. Each handler logs an exception that passes FilterNativeException's filter and
' returns the member's default value.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Exposed to COM under the class and interface GUIDs given in the attribute. The class has no
''' parameters, so its output depends only on the data object passed to Calculate.
''' </summary>
<ComClass("42FABBDA-F7F1-4DB7-BB9F-AB34B773FD24", "FF04E05A-E3A7-4E36-B051-5BC4BFB931C5")> _
Public NotInheritable Class CCalc_DPCOTData
    Inherits CCalculationsBase
    Implements System.IDisposable

#Region "Private member variables"
    ''' <summary>
    ''' During Calculate this starts as the bar count, so the arrays can be sized. It then becomes
    ''' the index of the last matched bar plus one, which is the length ArrayNumRec reports for
    ''' arrays 0 to 4.
    ''' </summary>
    Private mnRecs As Integer
    ''' <summary>
    ''' Number of valid entries in manWeekDPRecs. ArrayNumRec(5) returns it.
    ''' </summary>
    Private mnWeekRecs As Integer
    ''' <summary>
    ''' Array 0: commercial long minus commercial short, one entry per bar. A bar with no matching
    ''' report keeps 0.
    ''' </summary>
    Private mafNetLongCommercial() As Single
    ''' <summary>
    ''' Array 1: non-commercial long minus short, indexed the same way as array 0.
    ''' </summary>
    Private mafNetLongNonCommercial() As Single
    ''' <summary>
    ''' Array 2: unreportable long minus short, indexed the same way as array 0.
    ''' </summary>
    Private mafNetLongUnreportable() As Single
    ''' <summary>
    ''' Array 3: for each matched bar, the smallest of that bar's three net values.
    ''' </summary>
    Private mafMin() As Single
    ''' <summary>
    ''' Array 4: for each matched bar, the largest of that bar's three net values.
    ''' </summary>
    Private mafMax() As Single
    ''' <summary>
    ''' Array 5: indexes of the bars whose date equals a report date. They are stored in the order
    ''' the bars were visited, so the list ascends.
    ''' </summary>
    Private manWeekDPRecs() As Integer
    ''' <summary>
    ''' Only stored by the Term setter, read back by Term, and carried over by Clone. Calculate does
    ''' not read it.
    ''' </summary>
    Private mnTerm As enuTerm
#End Region

#Region "Public methods/properties/variables (from the factory)"
    ''' <summary>
    ''' Only array 5 is integer-typed. Index 5 returns CopyArray's result for manWeekDPRecs, and any
    ''' other index raises.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(nArrayIndex As Integer) As Integer()
        ' ErrSource starts empty and goes to FilterNativeException. Whatever it holds is appended
        ' to the log under the native-exception heading.
        Dim ErrSource As String : ErrSource = ""

        Try
            Select Case nArrayIndex
                Case 5 ' Week DP Records
                    ArrayIntegerData = CopyArray(manWeekDPRecs)
                Case Else
                    ' Err.Raise throws, so the assignment below it is never reached. If the filter
                    ' accepts the exception, it is logged and the function returns Nothing.
                    Err.Raise(&H80004001)
                    ArrayIntegerData = Nothing
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Display names for the six arrays. This index order must match ArrayType, ArrayNumRec,
    ''' ArraySingleData, ArrayIntegerData, SingleData and IntegerData, and any new array needs a
    ''' case in each of them.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Net Long Commercial"
                    Case 1
                        ArrayName = "Net Long Non-Commercial"
                    Case 2
                        ArrayName = "Net Long Unreportable"
                    Case 3
                        ArrayName = "Net Min"
                    Case 4
                        ArrayName = "Net Max"
                    Case 5
                        ArrayName = "Week DP Records"
                    Case Else
                        Err.Raise(&H80004001)
                        ArrayName = Nothing
                End Select

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other members, an unknown index here throws ArgumentOutOfRangeException rather
    ''' than using Err.Raise. It goes through the same filtered handler.
    ''' </summary>
    Public Overrides Function ArrayType(nArrayIndex As Integer) As enumCalculationArrayType
        Dim ErrSource As String : ErrSource = ""

        Try
            Select Case nArrayIndex
                Case 0 ' Net Long Commercial
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 1 ' Net Long Noncommercial
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 2 ' Net Long Unreportable
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 3 ' Net min
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 4 ' Net Max
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 5 ' Week DP Records
                    ArrayType = enumCalculationArrayType.cat_Integer
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Chooses by range, not exact index. For example, index 3 gives mnRecs, index 5 gives
    ''' mnWeekRecs and index 6 raises. A negative index also falls into the first branch and returns
    ''' mnRecs.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(nArrayIndex As Short) As Integer
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                If (nArrayIndex < 5) Then
                    ArrayNumRec = mnRecs

                ElseIf (nArrayIndex < 6) Then
                    ArrayNumRec = mnWeekRecs

                Else
                    Err.Raise(&H80004001)

                End If

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns CopyArray's result for arrays 0 to 4. Index 5 is integer data, so it raises here
    ''' like any other unknown index.
    ''' </summary>
    Public Overrides Function ArraySingleData(nArrayIndex As Integer) As Single()
        Dim ErrSource As String : ErrSource = ""

        Try
            Select Case nArrayIndex
                Case 0 ' Net Long commercial
                    ArraySingleData = CopyArray(mafNetLongCommercial)
                Case 1 ' Net long noncommercial
                    ArraySingleData = CopyArray(mafNetLongNonCommercial)
                Case 2 ' Net long unreportable
                    ArraySingleData = CopyArray(mafNetLongUnreportable)
                Case 3 ' Net Min
                    ArraySingleData = CopyArray(mafMin)
                Case 4 ' Net Max
                    ArraySingleData = CopyArray(mafMax)
                Case Else
                    Err.Raise(&H80004001)
                    ArraySingleData = Nothing
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' lStartRec is not read: every call rebuilds all arrays from bar 0. The bars and the reports
    ''' are walked forward together, the way two sorted lists are merged. The report cursor never
    ''' moves back, so the code relies on both date sequences being in ascending order.
    ''' </summary>
    Public Overrides Sub Calculate(oDP As COTDPBase, lStartRec As Integer)
        '----------------------------------------------------------
        'Modification history:
        ' <20090717.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String : ErrSource = ""

        Try
            Dim oData As CCOTCommodityDataBase
            Dim lDPRec As Integer
            Dim lDataRec As Integer
            Dim dDiff As Single
            Dim dMax As Single
            Dim dMin As Single
            Dim bDateDataOK As Boolean
            Dim lNewNumRecs As Integer
            Dim dDate() As Date
            Dim nNewRec As Integer
            Dim lNewWeeklyRec As Integer

            ' If there is no report data, or the report data is empty, Calculate returns at once.
            ' The arrays and counts from any earlier call are then left untouched.
            oData = oDP.COTCmdtyData
            If oData Is Nothing Then Exit Sub
            If (oData.NumRecs = 0) Then Exit Sub

            ' The arrays are first sized to the full bar count and trimmed after the loop, once
            ' the last matched bar is known.
            mnRecs = oDP.NumRec
            dDate = oDP.ArrDate

            lDataRec = 0
            lDPRec = 0
            nNewRec = 0
            lNewWeeklyRec = 0
            ' ReDim zero-fills the arrays. Any bar the loop never matches therefore keeps 0 in
            ' every value array.
            ReDim mafNetLongCommercial(mnRecs - 1)
            ReDim mafNetLongNonCommercial(mnRecs - 1)
            ReDim mafNetLongUnreportable(mnRecs - 1)
            ReDim mafMin(mnRecs - 1)
            ReDim mafMax(mnRecs - 1)
            ReDim manWeekDPRecs(mnRecs - 1)

            ' lDataRec is not reset for each bar. The search for the next bar resumes at the
            ' report the previous bar matched, so the whole walk costs about bars plus reports
            ' steps.
            For lDPRec = 0 To oDP.NumRec - 1
                bDateDataOK = False

                ' A report at lDataRec needs the next report's date as its upper bound, so the
                ' last report is never matched. Bars on or after the last report date get no
                ' values, and a series with a single report matches no bar at all.
                Do While ((lDataRec < oData.NumRecs - 1) And Not bDateDataOK)
                    ' The match rule is report date <= bar date < next report date, with times
                    ' dropped through .Date. For example, with reports on days 3, 10 and 17, a bar
                    ' on day 12 skips report 0 and matches report 1. A bar on day 2 hits the
                    ' earlier-than branch below and stays unmatched.
                    If (dDate(lDPRec).Date >= oData.Date(lDataRec).Date) And (dDate(lDPRec).Date < oData.Date(lDataRec + 1).Date) Then
                        dDiff = oData.CommercialLong(lDataRec) - oData.CommercialShort(lDataRec)
                        ' Max and min start from the commercial value, so each bar's range covers
                        ' exactly its own three values. Nothing carries over from the previous
                        ' bar.
                        dMax = dDiff
                        dMin = dDiff
                        mafNetLongCommercial(lDPRec) = dDiff

                        dDiff = oData.NonCommercialLong(lDataRec) - oData.NonCommercialShort(lDataRec)
                        dMax = Math.Max(dMax, dDiff)
                        dMin = Math.Min(dMin, dDiff)
                        mafNetLongNonCommercial(lDPRec) = dDiff

                        dDiff = oData.UnreportableLong(lDataRec) - oData.UnreportableShort(lDataRec)
                        dMax = Math.Max(dMax, dDiff)
                        dMin = Math.Min(dMin, dDiff)
                        mafNetLongUnreportable(lDPRec) = dDiff

                        mafMin(lDPRec) = dMin
                        mafMax(lDPRec) = dMax

                        bDateDataOK = True
                        ' Records the most recent matched bar. After the loop this value cuts off
                        ' the unmatched bars at the end, but unmatched bars before it stay in the
                        ' arrays with zeros.
                        lNewNumRecs = lDPRec + 1

                        ' A bar falls exactly on a report date. Each bar adds at most one entry,
                        ' so lNewWeeklyRec never exceeds the bar count that manWeekDPRecs was
                        ' sized to.
                        If (dDate(lDPRec).Date = oData.Date(lDataRec).Date) Then
                            manWeekDPRecs(lNewWeeklyRec) = lDPRec
                            lNewWeeklyRec = lNewWeeklyRec + 1
                        End If

                    ElseIf (dDate(lDPRec).Date < oData.Date(lDataRec).Date) Then
                        ' A bar before the current report is matched to none (its entries keep 0); the report waits for the
                        ' bars that fall on or after its date.
                        Exit Do
                    Else
                        ' The bar is on or after the next report's date, so the cursor moves to
                        ' that report and the same bar is tested again.
                        lDataRec = lDataRec + 1
                    End If
                Loop
            Next
            ' If no bar matched, lNewNumRecs keeps its initial 0, so mnRecs becomes 0.
            mnRecs = lNewNumRecs
            mnWeekRecs = lNewWeeklyRec

            ' With no matched bar, the value arrays are released instead of being kept at zero
            ' length.
            If (mnRecs = 0) Then
                Erase mafNetLongCommercial
                Erase mafNetLongNonCommercial
                Erase mafNetLongUnreportable
                Erase mafMin
                Erase mafMax
            Else
                ' ReDim Preserve keeps the first mnRecs values and drops the tail, which holds
                ' only unmatched bars.
                ReDim Preserve mafNetLongCommercial(mnRecs - 1)
                ReDim Preserve mafNetLongNonCommercial(mnRecs - 1)
                ReDim Preserve mafNetLongUnreportable(mnRecs - 1)
                ReDim Preserve mafMin(mnRecs - 1)
                ReDim Preserve mafMax(mnRecs - 1)
            End If

            ' The weekly list is trimmed or released on its own count. An empty list is erased to
            ' Nothing, the same way as the value arrays.
            If (mnWeekRecs = 0) Then
                Erase manWeekDPRecs
            Else
                ReDim Preserve manWeekDPRecs(mnWeekRecs - 1)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' The copy gets only the term. Its arrays and counts are empty until Calculate is called on
    ''' it.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Dim ErrSource As String : ErrSource = ""

        Try
            Dim oNew As CCalculationsBase

            oNew = New CCalc_DPCOTData
            oNew.Term = mnTerm

            Clone = oNew

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' This calculation has no date arrays. The getter logs through the filtered handler, but the
    ''' setter raises with no handler, so the error reaches the caller.
    ''' </summary>
    Public Overrides Property DateData(nArrayIndex As Short, lRec As Integer) As Date
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Err.Raise(&H80004001)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Gives per-record access to array 5 only. In the getter, an lRec outside the list, or a list
    ''' erased to Nothing, fails inside the filtered handler. The setter has no handler, so its
    ''' errors reach the caller.
    ''' </summary>
    Public Overrides Property IntegerData(nArrayIndex As Short, lRec As Integer) As Integer
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Select Case nArrayIndex
                    Case 5 ' Week DP Record
                        IntegerData = manWeekDPRecs(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 5 ' Week DP Record
                    manWeekDPRecs(lRec) = Value
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Fixed display name. UniqueID returns this same text.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Name = "COT Net Longs"

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Six arrays, numbered 0 to 5 in every indexed member.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property NumArrays() As Short
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090729.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                NumArrays = 6

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' No parameters, which is why ParameterName, ParameterValue and ParameterValueDefault raise.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property NumParameters() As Short
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090729.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                NumParameters = 0

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' There is no parameter to name, so every index raises.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090720.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                Err.Raise(&H80004001)
                ParameterName = Nothing

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter always raises because there are no parameters.
    ''' </summary>
    Public Overloads Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Err.Raise(&H80004001)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get

        Set(ByVal value As Single)
            ' Index 0 is accepted and the value is thrown away. Any other index raises, and with
            ' no handler the error reaches the caller.
            If nIndex <> 0 Then
                Err.Raise(&H80004001)
            End If
        End Set
    End Property

    ''' <summary>
    ''' There are no parameters, so there is no default value. The getter always raises.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Err.Raise(&H80004001)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Replaces array 5 with CopyArray's result. mnWeekRecs is not changed, so ArrayNumRec(5) keeps
    ''' the count from the last Calculate.
    ''' </summary>
    Public Overrides Sub SetArrayIntegerData(nArrayIndex As Short, ByRef anData() As Integer)
        Dim ErrSource As String : ErrSource = ""

        Try
            Select Case nArrayIndex
                Case 5 ' Week DP Records
                    manWeekDPRecs = CopyArray(anData)
                Case Else
                    Err.Raise(&H80004001)
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces one of arrays 0 to 4 with CopyArray's result. mnRecs is not changed, so ArrayNumRec
    ''' still reports the length from the last Calculate.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(nArrayIndex As Short, ByRef afData() As Single)
        '----------------------------------------------------------
        'Modification history:
        ' <20090729.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String : ErrSource = ""

        Try
            Select Case nArrayIndex
                Case 0
                    mafNetLongCommercial = CopyArray(afData)
                Case 1
                    mafNetLongNonCommercial = CopyArray(afData)
                Case 2
                    mafNetLongUnreportable = CopyArray(afData)
                Case 3
                    mafMin = CopyArray(afData)
                Case 4
                    mafMax = CopyArray(afData)
                Case Else
                    Err.Raise(&H80004001)
            End Select

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' No trend lines are produced, so any attempt to store one raises.
    ''' </summary>
    Public Overrides Sub SetTrendLineData(bUpper As Boolean, lTrendLineRec As Integer, ByRef nData As tTrendLine)
        '----------------------------------------------------------
        'Modification history:
        ' <20090729.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String : ErrSource = ""

        Try
            Err.Raise(&H80004001)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Per-record access to arrays 0 to 4, with the same numbering as ArraySingleData. An lRec at
    ''' or beyond mnRecs, or an array erased to Nothing, fails. The getter logs the failure, while
    ''' the setter lets it reach the caller.
    ''' </summary>
    Public Overrides Property SingleData(nArrayIndex As Short, lRec As Integer) As Single
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Select Case nArrayIndex
                    Case 0
                        SingleData = mafNetLongCommercial(lRec)
                    Case 1
                        SingleData = mafNetLongNonCommercial(lRec)
                    Case 2
                        SingleData = mafNetLongUnreportable(lRec)
                    Case 3
                        SingleData = mafMin(lRec)
                    Case 4
                        SingleData = mafMax(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get

        Set(ByVal value As Single)
            Select Case nArrayIndex
                Case 0
                    mafNetLongCommercial(lRec) = value
                Case 1
                    mafNetLongNonCommercial(lRec) = value
                Case 2
                    mafNetLongUnreportable(lRec) = value
                Case 3
                    mafMin(lRec) = value
                Case 4
                    mafMax(lRec) = value
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' The getter returns whatever the setter last stored. Clone passes this value to the new
    ''' instance.
    ''' </summary>
    Public Overloads Overrides Property Term() As enuTerm
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090907.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                Term = mnTerm

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get

        Set(ByVal value As enuTerm)
            mnTerm = value
        End Set
    End Property

    ''' <summary>
    ''' No trend lines are produced, so the function raises. After logging it returns the default
    ''' tTrendLine.
    ''' </summary>
    Public Overrides Function TrendLineData(bUpper As Boolean, lTrendLineRec As Integer) As tTrendLine
        Dim ErrSource As String : ErrSource = ""

        Try
            Err.Raise(&H80004001)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Raises for the same reason as TrendLineData, whatever the record.
    ''' </summary>
    Public Overrides ReadOnly Property TrendLineDataByRecord(bUpper As Boolean, lRec As Integer) As tTrendLine
        Get
            Dim ErrSource As String : ErrSource = ""

            Try
                Err.Raise(&H80004001)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Based on Name, so changing the display name also changes this ID.
    ''' </summary>
    Public Overloads Overrides ReadOnly Property UniqueID() As String
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090907.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                UniqueID = Name

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Point-and-figure output is not produced. The ByRef arguments are left as the caller passed
    ''' them.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        '----------------------------------------------------------
        'Modification history:
        ' <20090729.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String : ErrSource = ""

        Try
            Err.Raise(&H80004001)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Not produced by this calculation. If the filter accepts the raised error, the function
    ''' returns False and leaves the ByRef arguments as they were.
    ''' </summary>
    Public Overrides Function WildersPivotData(nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim ErrSource As String : ErrSource = ""

        Try
            Err.Raise(&H80004001)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function

    ''' <summary>
    ''' A fixed value of 1 is returned.
    ''' </summary>
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            '----------------------------------------------------------
            'Modification history:
            ' <20090729.2252> Added Error Handler
            '----------------------------------------------------------
            Dim ErrSource As String : ErrSource = ""

            Try
                UpdateOrder = 1     'must be < 99

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
    End Property

#End Region

#Region "Method/Properties for OrionVB(6) compatibility"
    ''' <summary>
    ''' There are no date arrays to set, so any index raises.
    ''' </summary>
    Public Overrides Sub SetArrayDateData(nArrayIndex As Short, ByRef adData() As Date)
        '----------------------------------------------------------
        'Modification history:
        ' <20090729.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String = ""

        Try
            Err.Raise(&H80004001)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' There are no date arrays to return. After logging, the result is Nothing.
    ''' </summary>
    Public Overrides Function ArrayDateData(nArrayIndex As Integer) As Date()
        '----------------------------------------------------------
        'Modification history:
        ' <20090729.2252> Added Error Handler
        '----------------------------------------------------------
        Dim ErrSource As String : ErrSource = ""

        Try
            Err.Raise(&H80004001)
            ArrayDateData = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Function


    ''' <summary>
    ''' No string parameters are defined, so both the getter and the setter raise. Only the getter's
    ''' error goes through the filtered handler.
    ''' </summary>
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            '----------------------------------------------------------
            ' Modification history:
            '   <20100318.1545> New Property to enable non-numeric calculation Parameters
            '----------------------------------------------------------
            Dim ErrSource As String = ""

            Try
                Err.Raise(&H80004001)
                StringValue = Nothing

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property
    ''' <summary>
    ''' No boolean parameters are defined, so both accessors raise in the same way as StringValue.
    ''' </summary>
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim ErrSource As String = ""

            Try
                Err.Raise(&H80004001)

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim ErrSource As String = ""

            Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal Value As Date)
        End Set
    End Property
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim ErrSource As String = ""

            Try
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
            End Try
        End Get
        Set(ByVal Value As Double)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Erases the five Single arrays, setting them to Nothing. Calling SingleData or
    ''' ArraySingleData for indexes 0 to 4 after this fails until Calculate or SetArraySingleData
    ''' fills them again.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim ErrSource As String : ErrSource = ""

        Try
            Erase mafNetLongCommercial
            Erase mafNetLongNonCommercial
            Erase mafNetLongUnreportable
            Erase mafMin
            Erase mafMax

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), ErrSource)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & ErrSource, False)
        End Try
    End Sub

End Class
