' Computes one volatility series from a price source's high, low and close arrays and exposes it
' through the generic calculation interface inherited from CCalculationsBase. A caller sets the
' period count through ParameterValue(0), whose default is 14. It then calls Calculate with a
' COTDPBase and a start record, and reads the result through ArraySingleData, SingleData and
' ArrayNumRec at array index 0. Calculate hands the work to CIndicatorLib.indWildersVolatility and
' records the source's record count in mlNumRec, which the readers share with mafVolatility. The
' Integer, Date, trend-line, point-and-figure, pivot and scalar-value members all raise the same
' error code, since the class holds only one Single array. Most getters and functions wrap their
' body in a Try whose catch filter passes exceptions to modOTError for logging, while property
' setters run unguarded and let errors reach the caller.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Exposed to COM through ComClass with fixed class and interface GUIDs.
''' </summary>
<Microsoft.VisualBasic.ComClass("6EC4FF82-748D-43D4-B338-A8F59FA6069D", "C61880F9-C9AC-49C1-90AE-302F637663FA")> Public NotInheritable Class CCalc_DPVolatility
    Inherits EldeLin.CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Look-back length taken from parameter 0; zero or negative makes Calculate return without
    ''' touching any state.
    ''' </summary>
    Private mnNumPeriods As Short
    ''' <summary>
    ''' Record count of the last data source that Calculate accepted; reported by ArrayNumRec and
    ''' not reset by Dispose.
    ''' </summary>
    Private mlNumRec As Integer
    ''' <summary>
    ''' Output series for array index 0; while it is Nothing, Calculate starts from record 0
    ''' whatever start record it is given.
    ''' </summary>
    Private mafVolatility() As Single
    ''' <summary>
    ''' Stored for the framework and copied by Clone; Calculate does not read it.
    ''' </summary>
    Private mnTerm As EldeLin.enuTerm

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeInfo As String = String.Empty
            ' The catch runs only when FilterNativeException, given the raw exception pointers and
            ' sNativeInfo, returns True. The error is then logged with sNativeInfo appended and
            ' the getter returns its type's default. If the filter returns False the exception
            ' keeps propagating. Every guarded member below uses this pattern.
            Try
                ' Same text as ArrayName(0) and the prefix of UniqueID.
                Name = "Volatility"
                Exit Property
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Adds the period count so instances with different lengths get different IDs,
                ' e.g. 14 periods gives "Volatility (14)".
                UniqueID = Me.Name & " (" & CStr(mnNumPeriods) & ")"
                Exit Property
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Only the getter is guarded; the setter just stores the value.
    ''' </summary>
    Public Overrides Property Term() As EldeLin.enuTerm
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Term = mnTerm
                Exit Property
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Must match the indices that ParameterName, ParameterValue and
                ' ParameterValueDefault accept, which is only index 0.
                NumParameters = 1
                Exit Property
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ParameterName = "Number of Periods"
                    Case Else
                        ' Any index other than 0 raises this code, which goes to the catch filter;
                        ' if it is logged, the name comes back as Nothing.
                        Err.Raise(-2147467263)
                        ParameterName = ""
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ' Widens the Short period count to Single, so the value is always a whole
                        ' number.
                        ParameterValue = mnNumPeriods
                    Case Else
                        Err.Raise(-2147467263)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            Select Case nIndex
                Case 0
                    ' With Option Strict Off the Single is implicitly converted to Short with
                    ' banker's rounding, so 14.5 becomes 14 and 15.5 becomes 16. Values outside
                    ' -32768 to 32767 throw OverflowException, which reaches the caller directly
                    ' because this setter has no Try.
                    mnNumPeriods = fValue

                Case Else
                    Err.Raise(-2147467263)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ' Default period count reported for parameter 0.
                        ParameterValueDefault = 14

                    Case Else
                        Err.Raise(-2147467263)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' One output array at index 0, matching ArrayName, ArrayNumRec, ArrayType and the
                ' Single data accessors.
                NumArrays = 1
                Exit Property
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Volatility"

                    Case Else
                        Err.Raise(-2147467263)
                        ArrayName = ""
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ' Reports the count from the last accepted Calculate, not the length of
                        ' mafVolatility, so after SetArraySingleData or Dispose the two can
                        ' differ.
                        ArrayNumRec = mlNumRec
                    Case Else
                        Err.Raise(-2147467263)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As EldeLin.CCalculationsBase.enumCalculationArrayType
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ArrayType = enumCalculationArrayType.cat_Single
                Case Else
                    ' Unlike the other index checks, an invalid index here throws
                    ' ArgumentOutOfRangeException, which still goes to the same catch filter.
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ' A missing series is returned as Nothing, not as an empty array.
                    If (mafVolatility Is Nothing) Then
                        ArraySingleData = Nothing
                    Else
                        ' Returns a copy, so callers cannot change the stored series through the
                        ' result.
                        ArraySingleData = CType(mafVolatility.Clone(), Single())
                    End If

                ' Any index other than 0 raises; after logging, the caller gets Nothing.
                Case Else
                    Err.Raise(-2147467263)
                    ArraySingleData = Nothing
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ' Stores a copy, so later changes to the caller's array do not reach this
                    ' object; a Nothing afData makes Clone throw into the catch filter. mlNumRec
                    ' is not updated here.
                    mafVolatility = CType(afData.Clone(), Single())

                Case Else
                    Err.Raise(-2147467263)
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ' Reads the stored array directly with no copy; an lRec outside the array
                        ' or a Nothing array throws into the catch filter.
                        SingleData = mafVolatility(lRec)

                    Case Else
                        Err.Raise(-2147467263)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Single)
            Select Case nArrayIndex
                Case 0
                    ' Writes straight into the stored array; with no Try, an out-of-range lRec or
                    ' a Nothing array throws to the caller. Copies returned earlier by
                    ' ArraySingleData do not see the change.
                    mafVolatility(lRec) = Value

                Case Else
                    Err.Raise(-2147467263)

            End Select
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim sNativeInfo As String = String.Empty
        Try
            ' The class has no Integer arrays, so each Integer accessor raises the same code used
            ' for bad indices.
            Err.Raise(-2147467263)
            ArrayIntegerData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' Setters of unsupported properties raise outside any Try, so the error reaches the
            ' caller without passing through the logging filter.
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine
        Dim sNativeInfo As String = String.Empty
        Try
            ' No trend lines are produced, so trend-line reads and writes all raise.
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As EldeLin.tTrendLine
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function Clone() As EldeLin.CCalculationsBase
        Dim oClone As CCalc_DPVolatility
        Dim sNativeInfo As String = String.Empty

        Try
            ' Copies only configuration, Term and the period count. The computed series and
            ' mlNumRec are not copied, so the clone has no data until Calculate runs on it.
            oClone = New CCalc_DPVolatility
            oClone.Term = mnTerm
            ' Goes through the public properties; a Short survives the round trip through Single
            ' exactly.
            oClone.ParameterValue(0) = ParameterValue(0)
            Clone = oClone
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub Calculate(ByVal oDP As EldeLin.COTDPBase, ByVal nStartRec As Integer)
        Dim curObject As CIndicatorLib
        Dim sNativeInfo As String = String.Empty

        Try
            ' Created before the guards below, so each call allocates one even when it returns
            ' early.
            curObject = New CIndicatorLib
            ' An empty source returns without changing mlNumRec or mafVolatility, so earlier
            ' results stay readable.
            If (oDP.NumRec <= 0) Then
                Exit Sub
            End If

            ' Guards the period count; with 0 periods the shift below would give nStartRec + 1 and
            ' move the start forward instead of back.
            If (mnNumPeriods <= 0) Then
                Exit Sub
            End If

            ' Moves the start back by NumPeriods - 1 records: with 14 periods and nStartRec 100,
            ' work starts at 87 (100 - 14 + 1). nStartRec is ByVal, so the caller's value is
            ' unchanged.
            nStartRec = nStartRec - mnNumPeriods + 1
            ' Clamps near the beginning: nStartRec 5 with 14 periods gives -8, which becomes 0.
            If (nStartRec < 0) Then nStartRec = 0

            If (mafVolatility Is Nothing) Then
                ' With no earlier series there is nothing to continue from, so the whole source is
                ' processed from record 0.
                nStartRec = 0
            End If

            ' Set before the library call, so ArrayNumRec reports the new source length even if
            ' indWildersVolatility throws.
            mlNumRec = oDP.NumRec

            ' Passes the start and the count from there to the end: 200 records starting at 87
            ' gives 113. It also passes the source's high, low and close arrays, the period count
            ' and mafVolatility as the last argument, which ArraySingleData and SingleData later
            ' read.
            curObject.indWildersVolatility(nStartRec, mlNumRec - nStartRec, oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, mnNumPeriods, mafVolatility)

            Exit Sub
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' This calculation produces no point-and-figure data, so the call always raises.
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Pivot data is not produced here either, so the call always raises.
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Fixed value returned to the framework; nothing in this class reads it.
                UpdateOrder = 4
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Date arrays and the scalar String, Boolean, Date and Double parameters are
                ' unsupported and raise the same code.
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(-2147467263)
            ArrayDateData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
                StringValue = Nothing
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(-2147467263)
        End Set
    End Property

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            ' Releases only the series; mlNumRec and mnNumPeriods remain. ArrayNumRec can still
            ' report records while ArraySingleData returns Nothing, and a later Calculate rebuilds
            ' from record 0.
            mafVolatility = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


End Class
