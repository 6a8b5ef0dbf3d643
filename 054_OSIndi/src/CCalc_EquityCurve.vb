' Holds an equity curve and its companion series for a host that reads calculations through the
' CCalculationsBase array interface, and exposes it to COM. Callers load data with
' SetArrayDateData (array 0, dates) and SetArraySingleData (arrays 1 to 3: equity, percent
' invested, option hedge). They read it back either as whole arrays through ArrayDateData and
' ArraySingleData, or one record at a time through DateData and SingleData. One record count,
' mnNumRec, serves all four arrays, and the date load or the equity load overwrites it, whichever
' runs last. The single simulation parameter, the method number, feeds UniqueID and is carried
' over by Clone together with Term. Every getter, function and sub wraps its body in a filtered
' Try that logs through LogError, while property setters have no handler and let errors reach the
' caller.
Imports EldeLin
Imports EldeLin.CCalculationsBase
Imports System.Runtime.InteropServices


''' <summary>
''' Registers the class for COM with these fixed class and interface identifiers; COM clients
''' registered against them depend on the values staying the same.
''' </summary>
<ComClass("70A8E3CC-34C5-4BFF-961A-1B2069B729FC", "C24F3CF5-614C-4E80-9960-175CAB91943B")> _
Public NotInheritable Class CCalc_EquityCurve
    Inherits EldeLin.CCalculationsBase
    Implements IDisposable

    '=====================================================================================
    '=== Properties
    '=====================================================================================
    Public Overrides ReadOnly Property Name() As String
        Get
            ' Each Try below uses the same pattern. The When filter passes FilterNativeException
            ' the native exception pointers and this string, and only if the filter returns True
            ' does the catch run and log the error with sNativeInfo appended to the stack trace.
            ' Otherwise the exception keeps propagating. After a logged error, a getter or
            ' function ends without an assigned result, so it returns its type's default (Nothing,
            ' 0 or False).
            Dim sNativeInfo As String = String.Empty
            Try
                Name = "EquityCurveData"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Combines the fixed name with the method parameter, so instances differ in
                ' UniqueID only by method. Method 3, for example, gives "EquityCurveData (3)".
                UniqueID = Name & " (" & CStr(mnMethod) & ")"
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property Term() As EldeLin.enuTerm
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Term = mnTerm
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nTerm As EldeLin.enuTerm)
            ' Stored without validation; Clone copies this value to the new instance.
            mnTerm = nTerm
        End Set
    End Property

    Public Property MethodName() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Reads the same field as StringValue(0), so each accessor sees the other's
                ' writes.
                MethodName = msMethodName
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msMethodName = Value
        End Set
    End Property

    '=====================================================================================
    '=== Simulation Parameter access routines
    '=====================================================================================
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only index 0 exists, so loops that run from 0 to NumParameters - 1, such as the
                ' one in Clone, touch just the method number.
                NumParameters = 1
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ParameterName = "Simulation Method"
                    Case Else
                        ' Any other index throws inside the Try, so the filter decides whether the
                        ' caller sees the exception or gets Nothing.
                        Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ' Returns the Integer method widened to Single, which holds integers
                        ' exactly up to 16,777,216 in magnitude.
                        ParameterValue = mnMethod
                    Case Else
                        Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' This setter has no Try, so an invalid index throws straight to the caller.
            Select Case nIndex
                Case 0
                    ' CInt rounds to the nearest integer with ties going to the even value: 2.5
                    ' stores 2, 3.5 stores 4 and 2.6 stores 3. A value outside the Integer range
                    ' throws an OverflowException to the caller.
                    mnMethod = CInt(fValue)
                Case Else
                    Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ' Default method is 0, the same value mnMethod holds on a new instance
                        ' before anything is set.
                        ParameterValueDefault = 0
                    Case Else
                        Throw New ArgumentException("Parameter " & nIndex & " does not exist!")
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '=====================================================================================
    '=== Array Access Routines
    '=====================================================================================
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Four arrays, indexed 0 to 3, matching the cases in ArrayName, ArrayType and the
                ' data accessors.
                NumArrays = 4
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Index 0 is the date array and indexes 1 to 3 are Single arrays; ArrayType,
                ' SingleData, DateData and the Set/Array data methods use the same numbering.
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Date Range"
                    Case 1
                        ArrayName = "Equity Curve"
                    Case 2
                        ArrayName = "Percent Invested"
                    Case 3
                        ArrayName = "Option Hedge"
                    Case Else
                        ' Out-of-range indexes raise an error through Err.Raise, which the
                        ' filtered handler may log instead of passing on.
                        Err.Raise(&H80004001)
                        ArrayName = vbNullString
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Ignores nArrayIndex and returns one shared count, taken from the last
                ' SetArrayDateData(0) or SetArraySingleData(1) call. For example, loading 250
                ' dates and then 249 equity values reports 249 for every array, including the
                ' dates. Loading arrays 2 or 3 does not change the count.
                Return mnNumRec
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As EldeLin.CCalculationsBase.enumCalculationArrayType
        Dim sNativeInfo As String = String.Empty
        Try
            ' Tells the host to use the date accessors for index 0 and the Single accessors for
            ' indexes 1 to 3. Other indexes throw ArgumentOutOfRangeException carrying the bad
            ' value.
            Select Case nArrayIndex
                Case 0
                    Return enumCalculationArrayType.cat_Date
                Case 1
                    Return enumCalculationArrayType.cat_Single
                Case 2
                    Return enumCalculationArrayType.cat_Single
                Case 3
                    Return enumCalculationArrayType.cat_Single
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 1
                    ' Returns a clone of the stored array, so the caller can modify the result
                    ' without changing this instance. Before the array has been set it is Nothing,
                    ' and the Clone call throws a NullReferenceException into the filtered
                    ' handler.
                    Return DirectCast(mafEquity.Clone, Single())

                Case 2
                    Return DirectCast(mafPercentInvested.Clone, Single())

                Case 3
                    Return DirectCast(mafOptionHedge.Clone, Single())

                Case Else
                    ' Index 0 (the dates) and anything above 3 raise an error here; dates are read
                    ' through ArrayDateData.
                    Err.Raise(&H80004001)
                    Return Nothing

            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' afData is ByRef but never reassigned, so the caller's variable is left as passed.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData As Single())
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 1
                    ' Nothing is stored as a zero-length array, not as Nothing, so later Clone and
                    ' Length calls keep working and the record count becomes 0.
                    If (afData Is Nothing) Then
                        ReDim mafEquity(-1)
                    Else
                        ' Stores what modMain.CopyArray returns for afData instead of assigning
                        ' afData itself.
                        mafEquity = modMain.CopyArray(afData)
                    End If
                    ' Only the equity array updates the shared record count. Percent invested and
                    ' option hedge can be loaded with a different length without affecting
                    ' ArrayNumRec.
                    mnNumRec = mafEquity.Length

                Case 2
                    If (afData Is Nothing) Then
                        ReDim mafPercentInvested(-1)
                    Else
                        mafPercentInvested = modMain.CopyArray(afData)
                    End If

                Case 3
                    If (afData Is Nothing) Then
                        ReDim mafOptionHedge(-1)
                    Else
                        mafOptionHedge = modMain.CopyArray(afData)
                    End If

                Case Else
                    Err.Raise(&H80004001)

            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Reads one element. nRec must be within 0 to the array's Length - 1; otherwise an
                ' IndexOutOfRangeException goes to the filtered handler.
                Select Case nArrayIndex
                    Case 1
                        SingleData = mafEquity(nRec)
                    Case 2
                        SingleData = mafPercentInvested(nRec)
                    Case 3
                        SingleData = mafOptionHedge(nRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' Writes in place with no resizing and no Try. An index past the end, or an array
            ' still Nothing, throws directly to the caller, and ArrayNumRec is not changed.
            Select Case nArrayIndex
                Case 1
                    mafEquity(nRec) = fValue
                Case 2
                    mafPercentInvested(nRec) = fValue
                Case 3
                    mafOptionHedge(nRec) = fValue
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim sNativeInfo As String = String.Empty
        Try
            ' No integer arrays exist here, so each integer accessor raises an error as soon as it
            ' is called.
            Err.Raise(&H80004001)
            Return Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData As Integer())
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setter raises with no handler, so the error reaches the caller.
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine
        Dim sNativeInfo As String = String.Empty
        Try
            ' No trend-line data is kept. The raise lets the filtered handler decide whether the
            ' caller sees the error or receives a default tTrendLine.
            Err.Raise(&H80004001)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As EldeLin.tTrendLine
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '=====================================================================================
    '=== Does the calculation
    '=====================================================================================
    Public Overrides Function Clone() As CCalculationsBase
        Dim oNew As CCalculationsBase
        Dim n As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            ' Builds a new instance and carries over only Term and the method number, through the
            ' public properties. The arrays, the method name and the three flags start empty or
            ' False on the copy, so data has to be loaded into it separately.
            oNew = New CCalc_EquityCurve
            oNew.Term = mnTerm
            ' NumParameters is 1, so only ParameterValue(0) is copied. Going through the Single
            ' property passes the method through CInt again, which leaves an integer value
            ' unchanged.
            For n = 0 To NumParameters() - 1
                oNew.ParameterValue(n) = ParameterValue(n)
            Next n

            Return oNew
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' The body raises before touching any ByRef argument, so the caller's arrays and counts are
    ''' left exactly as passed.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim sNativeInfo As String = String.Empty

        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' Raises before assigning any ByRef output, so the Boolean result is False if the
            ' handler logs instead of propagating.
            Err.Raise(&H80004001)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                UpdateOrder = 8
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal nRec As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ' Only array 0 holds dates. nRec uses the same 0-based range as the other
                        ' arrays and is not checked against mnNumRec.
                        DateData = madDateRange(nRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal dDate As Date)
            Select Case nArrayIndex
                Case 0
                    ' In-place write with no handler: an out-of-range nRec, or an array still
                    ' Nothing, throws to the caller.
                    madDateRange(nRec) = dDate
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim sNativeInfo As String = String.Empty

        Try
            Select Case nArrayIndex
                Case 0
                    If (adData Is Nothing) Then
                        ' As with the Single arrays, Nothing is stored as an empty array, so the
                        ' record count becomes 0.
                        ReDim madDateRange(-1)
                    Else
                        madDateRange = modMain.CopyArray(adData)
                    End If
                    ' Loading dates also resets the shared record count, so whichever of this call
                    ' and SetArraySingleData(1) runs last decides ArrayNumRec.
                    mnNumRec = madDateRange.Length
                Case Else
                    Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ' Returns a clone, so callers cannot alter the stored dates through the
                    ' result. Before any load the field is Nothing, and this throws into the
                    ' filtered handler.
                    Return DirectCast(madDateRange.Clone, Date())
                Case Else
                    Err.Raise(&H80004001)
                    Return Nothing
            End Select
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    '=====================================================================================
    '=== Data value access routines
    '=====================================================================================
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Parameter 0 is the method name, the same field that MethodName reads and writes.
                Select Case nParam
                    Case 0
                        StringValue = msMethodName

                    Case Else
                        Err.Raise(&H80004001)
                        StringValue = vbNullString
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal sValue As String)
            Select Case nParam
                Case 0
                    msMethodName = sValue
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Three flags, indexes 0 to 2, each backed by its own field; any other index
                ' raises.
                Select Case nParam
                    Case 0
                        BooleanValue = mbEnabled
                    Case 1
                        BooleanValue = mbConstraintsMet
                    Case 2
                        BooleanValue = mbDisplayHedgeLevel
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            ' No Try here, so an invalid index raises directly to the caller.
            Select Case nParam
                Case 0
                    mbEnabled = bValue
                Case 1
                    mbConstraintsMet = bValue
                Case 2
                    mbDisplayHedgeLevel = bValue
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' No date or double values exist. The getters raise through the filtered handler,
                ' while the setters raise straight to the caller.
                Err.Raise(&H80004001)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty

        Try
            ' Drops the references to the four arrays, after which the whole-array and per-record
            ' readers fail on Nothing until data is loaded again. mnNumRec, the method and the
            ' flags keep their values, so ArrayNumRec still reports the old count.
            madDateRange = Nothing
            mafEquity = Nothing
            mafPercentInvested = Nothing
            mafOptionHedge = Nothing
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    '=====================================================================================
    '=== Private data
    '=====================================================================================
    Private madDateRange() As Date
    ''' <summary>
    ''' Equity values, array index 1; loading this array also sets mnNumRec to its length.
    ''' </summary>
    Private mafEquity() As Single
    ''' <summary>
    ''' Array index 2, loaded independently of the record count.
    ''' </summary>
    Private mafPercentInvested() As Single
    ''' <summary>
    ''' Array index 3, loaded independently of the record count.
    ''' </summary>
    Private mafOptionHedge() As Single
    ''' <summary>
    ''' Simulation method, parameter 0, held as the CInt-rounded form of the Single passed to
    ''' ParameterValue.
    ''' </summary>
    Private mnMethod As Integer
    ''' <summary>
    ''' Shared by MethodName and StringValue(0).
    ''' </summary>
    Private msMethodName As String
    ''' <summary>
    ''' BooleanValue index 0.
    ''' </summary>
    Private mbEnabled As Boolean
    ''' <summary>
    ''' BooleanValue index 1.
    ''' </summary>
    Private mbConstraintsMet As Boolean
    ''' <summary>
    ''' BooleanValue index 2.
    ''' </summary>
    Private mbDisplayHedgeLevel As Boolean
    ''' <summary>
    ''' Record count reported by ArrayNumRec for every array index, taken from the length of the
    ''' date or equity array, whichever was loaded last.
    ''' </summary>
    Private mnNumRec As Integer
    ''' <summary>
    ''' Backing field for Term; Clone copies it to the new instance.
    ''' </summary>
    Private mnTerm As EldeLin.enuTerm

End Class
