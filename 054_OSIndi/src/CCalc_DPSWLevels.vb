' Fills four per-bar arrays from a database of dated levels: a use-upper flag, an upper level, a
' use-lower flag and a lower level. It does this by matching a data provider's bar dates against
' records read for the symbol from a file in the user application folder. Calculate passes the
' bars to the shared Calc routine, which sizes the arrays to the bar count and copies values only
' on dates found in both sequences. Accessors map indexes 0 and 2 to the integer flag arrays and 1
' and 3 to the single level arrays, while most other base-class members raise the COM
' not-implemented HRESULT. One shared reader for the database is created on the first Calc call
' that finds the file, and every instance reuses it afterwards.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The two GUIDs are the COM class and interface identities, so changing them breaks clients
''' registered against the current values.
''' </summary>
<ComClass("78BE5093-2698-4A70-BAD3-76F9AE141684", "E3FDB5A4-C230-4A58-9200-F96BCE241D94")> _
Public NotInheritable Class CCalc_DPSWLevels
    Inherits EldeLin.CCalculationsBase
    Implements System.IDisposable

    ''' <summary>
    ''' Joined to the user application path in Calc, both for the existence check and for opening
    ''' the reader.
    ''' </summary>
    Friend Const SWLEVELSDATABASE As String = "SWLvls.mdb"

    ''' <summary>
    ''' Shared by every instance and created lazily in Calc. While the file is missing it stays
    ''' Nothing and each Calc call checks again; Dispose never releases it.
    ''' </summary>
    Private Shared moSWLevels As CSWLevels

    ''' <summary>
    ''' Length of each of the four arrays after Calc; Calc compares it with the provider's record
    ''' count to decide whether to resize. The Set accessors and the SetArray methods do not change
    ''' it.
    ''' </summary>
    Private mnRecs As Integer
    ''' <summary>
    ''' 1 when the database record on that bar's date flags an upper level, 0 when it does not or
    ''' when no record matched.
    ''' </summary>
    Private manUseUpperLvl() As Integer
    ''' <summary>
    ''' Upper level per bar; Calc writes 0 whenever the matching record does not use an upper level.
    ''' </summary>
    Private mafUpperLvl() As Single
    ''' <summary>
    ''' 1 when the matching record flags a lower level, 0 otherwise.
    ''' </summary>
    Private manUseLowerLvl() As Integer
    ''' <summary>
    ''' Lower level per bar; Calc writes Single.MaxValue for matched bars whose record does not use
    ''' a lower level.
    ''' </summary>
    Private mafLowerLvl() As Single
    ''' <summary>
    ''' Only stored, returned and copied by Clone; Calc does not read it.
    ''' </summary>
    Private mnTerm As EldeLin.enuTerm


    ''' <summary>
    ''' Returns the live field array rather than a copy, so a caller writing into the result changes
    ''' this indicator's data. Indexes 1 and 3 hold Single data and are refused here.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(nArrayIndex As Integer) As Integer()
        Dim sSource As String
        sSource = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ArrayIntegerData = manUseUpperLvl
                Case 2
                    ArrayIntegerData = manUseLowerLvl
                Case Else
                    ' Inside the Try the raise becomes an exception, so the assignment after it
                    ' never runs; whether it reaches the caller depends on the filter below.
                    Err.Raise(&H80004001)
                    ArrayIntegerData = Nothing
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' Display names in the same index order used by ArrayType and the data accessors: flag arrays
    ''' at 0 and 2, level arrays at 1 and 3.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Use Upper Level"
                    Case 1
                        ArrayName = "Upper Level"
                    Case 2
                        ArrayName = "Use Lower Level"
                    Case 3
                        ArrayName = "Lower Level"
                    Case Else
                        Err.Raise(&H80004001)
                        ArrayName = Nothing
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Unlike its neighbours, this raises ArgumentOutOfRangeException for an unknown index, though
    ''' it passes through the same filter and logging.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Dim sSource As String
        sSource = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ArrayType = enumCalculationArrayType.cat_Integer
                Case 1
                    ArrayType = enumCalculationArrayType.cat_Single
                Case 2
                    ArrayType = enumCalculationArrayType.cat_Integer
                Case 3
                    ArrayType = enumCalculationArrayType.cat_Single
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function


    ''' <summary>
    ''' All four arrays share one length, so any index below 4 returns mnRecs, including a negative
    ''' one.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                If nArrayIndex < 4 Then
                    ArrayNumRec = mnRecs
                Else
                    Err.Raise(&H80004001)
                End If
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Like ArrayIntegerData, this returns the live field array, not a copy.
    ''' </summary>
    Public Overrides Function ArraySingleData(nArrayIndex As Integer) As Single()
        Dim sSource As String
        sSource = String.Empty
        Try
            Select Case nArrayIndex
                Case 1
                    ArraySingleData = mafUpperLvl
                Case 3
                    ArraySingleData = mafLowerLvl
                Case Else
                    Err.Raise(&H80004001)
                    ArraySingleData = Nothing
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function


    ''' <summary>
    ''' Calc receives the last record index rather than the count. When the provider has no records
    ''' that index is -1, and Calc clears all four arrays.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As EldeLin.COTDPBase, ByVal lStartRec As Integer)
        Dim sSource As String
        sSource = String.Empty
        Try
            With oDP
                ' mnRecs is passed ByRef so Calc can update it when it resizes. Both indexes in
                ' Calc's merge only move forward, so dates pair correctly only when the provider's
                ' dates and the database records both ascend.
                Calc(.Symbol, lStartRec, .NumRec - 1, .ArrDate(), manUseUpperLvl, mafUpperLvl, manUseLowerLvl, mafLowerLvl, mnRecs)
            End With
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies only Term; the clone's arrays stay empty and its count zero until its own Calculate
    ''' runs.
    ''' </summary>
    Public Overrides Function Clone() As EldeLin.CCalculationsBase
        Dim sSource As String
        sSource = String.Empty
        Try
            Dim oCalcBase As EldeLin.CCalculationsBase

            oCalcBase = New CCalc_DPSWLevels
            oCalcBase.Term = mnTerm
            Clone = oCalcBase
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ' INTEGER RECORD VALUE
    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            ' lRec is used directly as an array index. A record at or beyond mnRecs, or a read
            ' before Calculate, raises an index or null-reference error, which goes through the
            ' filter.
            Dim sSource As String
            sSource = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        IntegerData = manUseUpperLvl(lRec)
                    Case 2
                        IntegerData = manUseLowerLvl(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setter has no Try block, so a bad index or unknown array raises straight to the
            ' caller without logging.
            Select Case nArrayIndex
                Case 0
                    manUseUpperLvl(lRec) = Value
                Case 2
                    manUseLowerLvl(lRec) = Value
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ' NAME OF INDICATOR
    Public Overrides ReadOnly Property Name() As String
        Get
            ' The same text is returned by UniqueID.
            Dim sSource As String
            sSource = String.Empty
            Try
                Name = "SW Levels"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Four arrays, indexes 0 to 3, in the order given by ArrayName.
    ''' </summary>
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                ' UPPER LVL, LOWER LVL
                NumArrays = 4
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' No parameters are exposed, so ParameterName, ParameterValue and ParameterValueDefault have
    ''' nothing to return and raise instead.
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                NumParameters = 0
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Always raises not-implemented; if the filter swallows it, the caller gets a null string.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
                ParameterName = vbNullString
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter raises not-implemented for every index.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            ' Index 0 is accepted and silently ignored; any other index raises, without logging
            ' because there is no Try here.
            Select Case nIndex
                Case 0
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' No defaults exist because the indicator has no parameters, so this always raises.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    ' SET INTEGER ARRAY VALUES
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        ' Stores a copy, so later changes to the caller's array do not reach this indicator.
        ' Option Strict Off lets the Object returned by Clone be assigned to the typed array.
        ' mnRecs is left unchanged even if the new array has a different length.
        Dim sSource As String
        sSource = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    manUseUpperLvl = anData.Clone
                Case 2
                    manUseLowerLvl = anData.Clone
                Case Else
                    Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    ' SET SINGLE ARRAY VALUES
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        ' Same copying behaviour as SetArrayIntegerData, for the Single level arrays at indexes 1
        ' and 3.
        Dim sSource As String
        sSource = String.Empty
        Try
            Select Case nArrayIndex
                Case 1
                    mafUpperLvl = afData.Clone
                Case 3
                    mafLowerLvl = afData.Clone
                Case Else
                    Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    ' SET TRENDLINE VALUES
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)
        ' Trend lines are not produced by this indicator, so storing one always raises.
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    ' SINGLE RECORD VALUE
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            ' Reads one level by record; the same indexing errors as in IntegerData apply.
            Dim sSource As String
            sSource = String.Empty
            Try
                Select Case nArrayIndex
                    Case 1
                        SingleData = mafUpperLvl(lRec)
                    Case 3
                        SingleData = mafLowerLvl(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            ' Writes straight into the field array with no logging on failure.
            Select Case nArrayIndex
                Case 1
                    mafUpperLvl(lRec) = Value
                Case 3
                    mafLowerLvl(lRec) = Value
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Only the getter is wrapped in the error filter; the setter stores the value as given.
    ''' </summary>
    Public Overrides Property Term() As enuTerm
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Term = mnTerm
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuTerm)
            mnTerm = Value
        End Set
    End Property


    ''' <summary>
    ''' No trend line data exists here; a swallowed error leaves the caller with the structure's
    ''' default value.
    ''' </summary>
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    ''' <summary>
    ''' Always raises, like TrendLineData.
    ''' </summary>
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As EldeLin.tTrendLine
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    ' UNIQUE ID
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' Derived from Name, so renaming the indicator also changes its identifier.
            Dim sSource As String
            sSource = String.Empty
            Try
                UniqueID = Name
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Point-and-figure output is not supported; the ByRef arguments are left untouched.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    ' CALL FOR PIVOT DATA
    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        ' Pivot data is not supported; a swallowed error returns False and leaves every ByRef
        ' argument as passed.
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function
    ' ARRAY UPDATE CALCULATION ORDER
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            ' Returns the fixed value 1 to callers that order array updates.
            Dim sSource As String
            sSource = String.Empty
            Try
                UpdateOrder = 1
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' There are no date arrays; both the getter and the unwrapped setter raise.
    ''' </summary>
    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    ''' <summary>
    ''' Raises for any index because all four arrays are integer or single.
    ''' </summary>
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
    ''' <summary>
    ''' Always raises; when the filter swallows it, Nothing is returned.
    ''' </summary>
    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sSource As String
        sSource = String.Empty
        Try
            Err.Raise(&H80004001)
            ArrayDateData = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Function

    ''' <summary>
    ''' String parameters are not supported in either direction; the setter raises without logging.
    ''' </summary>
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
                StringValue = Nothing
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Boolean parameters are not supported; a swallowed getter error returns False.
    ''' </summary>
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Date parameters are not supported; the setter raises directly.
    ''' </summary>
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property

    ''' <summary>
    ''' Double parameters are not supported; a swallowed getter error returns 0.
    ''' </summary>
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sSource As String
            sSource = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property
    ''' <summary>
    ''' Merges the bar dates from nStartRec to nEndRec with the symbol's database records, both
    ''' walked forward by index, and copies flags and levels onto bars whose calendar date equals a
    ''' record's date. It uses only its arguments and the shared reader, so it can be Shared. If the
    ''' reader or the symbol's data is missing, the arrays and nRecs are returned exactly as passed.
    ''' </summary>
    Private Shared Sub Calc(sSymbol As String, nStartRec As Integer, nEndRec As Integer, adDates() As Date, ByRef anUseUpperLvl() As Integer, ByRef afUpperLvl() As Single, ByRef anUseLowerLvl() As Integer, ByRef afLowerLvl() As Single, ByRef nRecs As Integer)
        Dim oDB As CSWLevelData
        Dim nDBRec As Integer
        Dim nRec As Integer
        Dim nDBRecs As Integer

        ' nEndRec is -1 when the provider has no records. The arrays are released and the count
        ' set to zero, so ArrayNumRec then reports 0.
        If nEndRec < 0 Then
            nRecs = 0
            anUseUpperLvl = Nothing
            afUpperLvl = Nothing
            anUseLowerLvl = Nothing
            afLowerLvl = Nothing
            Exit Sub
        End If

        ' The reader is created only once, when it is still Nothing and the file exists. If the
        ' file is absent nothing happens here, and the next call tries again.
        If moSWLevels Is Nothing AndAlso IO.File.Exists(OSUtility.modAppUtils.UserAppPath & "\" & SWLEVELSDATABASE) Then
            moSWLevels = New CSWLevels(OSUtility.modAppUtils.UserAppPath & "\" & SWLEVELSDATABASE)
        End If
        If moSWLevels IsNot Nothing Then
            ' When this lookup returns Nothing, nothing below runs, and any values from an earlier
            ' call stay in the arrays.
            oDB = moSWLevels(sSymbol, True)

            nRec = nStartRec
            nDBRec = 0
            If oDB IsNot Nothing Then
                ' Resizes only when the bar count changed. Preserve keeps results for bars before
                ' nStartRec, which this call does not revisit. New slots start at 0, so a new bar
                ' with no matching record shows both flags as 0 and a lower level of 0 rather than
                ' Single.MaxValue.
                If nRecs <> nEndRec + 1 Then
                    ReDim Preserve anUseUpperLvl(nEndRec)
                    ReDim Preserve afUpperLvl(nEndRec)
                    ReDim Preserve anUseLowerLvl(nEndRec)
                    ReDim Preserve afLowerLvl(nEndRec)
                    nRecs = nEndRec + 1
                End If
                ' Record count read once for both loops.
                nDBRecs = oDB.NumRecs
                ' Skips database records dated before the first bar being processed. Comparing
                ' .Date ignores time of day on both sides.
                Do While nDBRec < nDBRecs AndAlso adDates(nRec).Date > oDB(nDBRec).Date
                    nDBRec = nDBRec + 1
                Loop
                ' Worked example: bars D1,D2,D3,D4 and records D0,D2,D4. The skip leaves record
                ' D2; bar D1 does not match; bar D2 matches; the record then advances to D4; bar
                ' D3 does not match; bar D4 matches; the loop ends when the bars run out.
                Do While nRec <= nEndRec And nDBRec < nDBRecs
                    If adDates(nRec).Date = oDB(nDBRec).Date Then
                        ' IIf returns Object, and Option Strict Off lets it convert to Integer
                        ' here, so each flag is stored as 1 or 0.
                        anUseUpperLvl(nRec) = IIf(oDB.UsesUpperLvl(nDBRec), 1, 0)
                        anUseLowerLvl(nRec) = IIf(oDB.UsesLowerLvl(nDBRec), 1, 0)
                        ' The stored flag, not the database call, decides whether the level is
                        ' copied, so the flag and level arrays stay consistent.
                        If anUseUpperLvl(nRec) = 1 Then
                            afUpperLvl(nRec) = oDB.UpperLvl(nDBRec)
                        Else
                            afUpperLvl(nRec) = 0
                        End If
                        If anUseLowerLvl(nRec) = 1 Then
                            afLowerLvl(nRec) = oDB.LowerLvl(nDBRec)
                        Else
                            ' A lower level that is not in use gets the largest Single rather than
                            ' 0, unlike the upper level.
                            afLowerLvl(nRec) = Single.MaxValue 'LOWLEVELDEFAULT
                        End If
                    End If
                    ' The bar index advances after every comparison, matched or not, while the
                    ' record index only moves in the inner loop. When two bars share a date, both
                    ' take the same record.
                    nRec = nRec + 1
                    ' Skips records dated before the next bar and stops at a record on or after
                    ' it. When two records share a date, the first one matches and the second is
                    ' skipped along with it once a later bar is reached, so only the first is ever
                    ' used.
                    Do While nDBRec < nDBRecs And nRec <= nEndRec
                        If adDates(nRec).Date > oDB(nDBRec).Date Then
                            nDBRec = nDBRec + 1
                        Else
                            Exit Do
                        End If
                    Loop
                Loop
            End If
        End If
    End Sub
#Region "CLASS MANAGEMENT ROUTINES"
    ''' <summary>
    ''' Releases only this instance's arrays. mnRecs keeps its last value, and the shared reader
    ''' stays open for other instances.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dim sSource As String
        sSource = String.Empty
        Try
            ' SET ALL OBJECTS AND ARRAYS TO NOTHING
            manUseUpperLvl = Nothing
            mafUpperLvl = Nothing
            manUseLowerLvl = Nothing
            mafLowerLvl = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sSource)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sSource, False)
        End Try
    End Sub
#End Region
End Class
