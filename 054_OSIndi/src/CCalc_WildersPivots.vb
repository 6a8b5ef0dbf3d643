' Computes swing pivots over a price series: a swing reverses when the close moves against the
' current extreme by more than a sensitivity multiple of a Wilder volatility value, and each
' confirmed swing high or low is pushed onto the front of a short list that runs from most recent
' to oldest. A caller sets the three parameters through ParameterValue, runs Calculate against a
' data provider, and then reads per-record results through WildersPivotData. Before a successful
' Calculate, every result array is Nothing or all zero, so those reads return False. Calculate
' stores a copy of the pivot lists at every usable record, so a read at a given record sees the
' lists as they stood on that bar. NumArrays reports zero and the generic array, trend-line,
' point-and-figure, date and value members raise errors instead of returning data, while Clone
' copies only the term and the parameters.
Option Strict On

Imports EldeLin.modOTError

<Microsoft.VisualBasic.ComClass("FFC22C43-21F4-4a4c-9D28-865F6029F26D", "564AF577-AA85-47b6-858B-7E49DB0C1F7B")> _
Public NotInheritable Class CCalc_WildersPivots : Inherits EldeLin.CCalculationsBase
    Implements IDisposable

#Region "Indicator Standard Options"
    ' STANDARD FOR ALL INDICATORS!

    Public Sub Dispose() Implements IDisposable.Dispose

        ' Erase sets each result array field to Nothing, so after disposal WildersPivotData fails
        ' its Nothing checks and returns False until Calculate runs again; mnNumRec is not reset,
        ' so ArrayNumRec keeps reporting the last record count.
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' DESTROY OBJECT REFERENCES AND ERASE STORED ARRAYS!
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Erase manPivotType
            Erase mafNewPivot
            Erase manNewPivotBar
            Erase manLowBar
            Erase mafLowPivot
            Erase manHighBar
            Erase mafHighPivot
            Erase mabSignalOK

        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            ' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers is
            ' read while the exception is still being dispatched; this block runs only when
            ' FilterNativeException accepts the exception, and an exception it rejects goes on to
            ' the caller. The same pattern repeats in every member below.
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try

    End Sub

#End Region


#Region "Private Working Variables"
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' PRIVATE WORKING VARIABLES
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private mnNumRec As Integer
    ''' <summary>
    ''' Wilder volatility lookback; it also sets the first usable record as 2 * mnATRPeriods + 1, so
    ''' the default of 14 gives record 29.
    ''' </summary>
    Private mnATRPeriods As Integer
    ''' <summary>
    ''' Requested number of pivots; the working lists in Calculate hold mnPivotCount + 2 entries, so
    ''' the default of 10 gives indexes 0 to 11.
    ''' </summary>
    Private mnPivotCount As Integer
    ''' <summary>
    ''' Multiplier on the volatility value: a reversal needs the close to move more than
    ''' mfPivotSense * volatility away from the close at the current extreme bar.
    ''' </summary>
    Private mfPivotSense As Single
    ''' <summary>
    ''' Per record, +1 while a rising swing is tracked and -1 while a falling one is tracked;
    ''' records before the first usable one stay 0, which WildersPivotData reads as no data.
    ''' </summary>
    Private manPivotType() As Integer
    ''' <summary>
    ''' Per record, the running extreme of the current swing, which is the highest high or the
    ''' lowest low so far and is not yet confirmed as a pivot.
    ''' </summary>
    Private mafNewPivot() As Single
    ''' <summary>
    ''' Per record, the bar where that running extreme was set; on a reversal bar it is the reversal
    ''' bar itself.
    ''' </summary>
    Private manNewPivotBar() As Integer
    ''' <summary>
    ''' Jagged: each record holds its own copy of the low pivot bar list, most recent first, and the
    ''' other three jagged fields use the same layout and indexes.
    ''' </summary>
    Private manLowBar()() As Integer
    Private mafLowPivot()() As Single
    Private manHighBar()() As Integer
    Private mafHighPivot()() As Single
    ''' <summary>
    ''' Per record, True only on a bar where a reversal was confirmed and a new pivot was pushed.
    ''' </summary>
    Private mabSignalOK() As Boolean
    ''' <summary>
    ''' Only stored, returned and copied by Clone; the calculation does not read it.
    ''' </summary>
    Private mnTerm As EldeLin.enuTerm

#End Region


#Region "Indicator Primary Information"
    ' RETURNS NAME FOR INDICATOR; THIS NAME IS THE SHORT FORM!
    Public Overrides ReadOnly Property Name() As String
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.Name"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Fixed short name; UniqueID is built from it, so changing it changes every ID.
                Name = "WildersPivots"

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    ' RETURNS A UNIQUE NAME WITH EACH SET OF DIFFERENT INDICATOR PARAMETERS!
    Public Overrides ReadOnly Property UniqueID() As String
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.UniqueID"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' With the defaults this gives WildersPivots(14_10_1); two instances with equal
                ' parameters get the same ID even when their Term values differ.
                UniqueID = Name & "(" & CStr(mnATRPeriods) & "_" & CStr(mnPivotCount) & "_" & CStr(mfPivotSense) & ")"

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


'*****************************************************************************************

    Public Overrides Property Term() As EldeLin.enuTerm
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.Term"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                Term = mnTerm
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As EldeLin.enuTerm)
            mnTerm = Value
        End Set
    End Property


#End Region


#Region "Indicator Parameters"
    ' RETURNS NUMBER OF PARAMETERS EMPLOYED BY INDICATOR!
    Public Overrides ReadOnly Property NumParameters() As Short
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.NumParameters"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Must match the cases in ParameterName, ParameterValue and ParameterValueDefault,
                ' which accept indexes 0 to 2 only.
                NumParameters = 3

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    Public Overrides ReadOnly Property ParameterName(nIndex As Integer) As String
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.ParameterName"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Any other index throws ArgumentException inside the Try; if the filter accepts
                ' it and it is logged, the property falls through and returns Nothing.
                Select Case nIndex
                    Case 0
                        ParameterName = "ATR Periods"

                    Case 1
                        ParameterName = "Pivot Count"

                    Case 2
                        ParameterName = "Pivot Sensitivity"
                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    ' RETURNS/SETS VALUE OF INDICATOR PARAMETER AT GIVEN INDEX!
    Public Overrides Property ParameterValue(nIndex As Integer) As Single
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.ParameterValue"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' The two Integer parameters are widened to Single here, so indexes 0 and 1 always
                ' return whole numbers.
                Select Case nIndex
                    Case 0
                        ParameterValue = mnATRPeriods

                    Case 1
                        ParameterValue = mnPivotCount

                    Case 2
                        ParameterValue = mfPivotSense
                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (fValue As Single)
            ' The setter has no Try, so an invalid index throws straight to the caller. CInt
            ' rounds to the nearest integer and sends halves to the even neighbour: 14.5 stores 14
            ' and 15.5 stores 16. Values are not range-checked here; Calculate exits on a negative
            ' pivot count or on too little data.
            Select Case nIndex
                Case 0
                    mnATRPeriods = CInt(fValue)
                Case 1
                    mnPivotCount = CInt(fValue)
                Case 2
                    mfPivotSense = fValue
                Case Else
                    Throw New ArgumentException("Invalid Parameter Index!")
            End Select
        End Set
    End Property


    ' RETURNS DEFAULT VALUE FOR INDICATOR PARAMETER AT GIVEN INDEX!
    Public Overrides ReadOnly Property ParameterValueDefault(nIndex As Integer) As Single
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.ParameterValueDefault"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Defaults are 14 volatility periods, 10 pivots and a sensitivity of 1; this
                ' property only reports them, and nothing in this class assigns them to the
                ' parameter fields.
                Select Case nIndex
                    Case 0
                        ParameterValueDefault = 14

                    Case 1
                        ParameterValueDefault = 10

                    Case 2
                        ParameterValueDefault = 1

                    Case Else
                        Throw New ArgumentException("Invalid Parameter Index!")
                End Select

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property
#End Region

#Region "Indicator Data Arrays"
    ' RETURNS NUMBER OF EXTERNAL ARRAYS EMPLOYED BY THIS INDICATOR!
    Public Overrides ReadOnly Property NumArrays() As Short
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.NumArrays"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Zero because results are exposed only through WildersPivotData and not through
                ' the generic indexed arrays, whose accessors below all raise.
                NumArrays = 0

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    Public Overrides ReadOnly Property ArrayName(nArrayIndex As Short) As String
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.ArrayName"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' &H80004001 is the COM not-implemented HRESULT; raising it inside the Try sends
                ' it through the filtered catch, and the assignment after it never runs.
                Err.Raise(&H80004001)
                ArrayName = ""
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    Public Overrides Function ArrayType(nArrayIndex As Integer) As EldeLin.CCalculationsBase.enumCalculationArrayType

        Const THIS_PROC As String = "CCalc_WildersPivots.ArrayType"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Same raise; if the catch logs it, the function falls through and returns the enum's
            ' default value.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function


    ' RETURNS THE COMMON NUMBER OF REC EMPLOYED BY ALL OF THE ARRAYS OF THIS CALCULATIONS INSTANCE!
    Public Overrides ReadOnly Property ArrayNumRec(nArrayIndex As Short) As Integer
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.ArrayNumRec"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' Returns the record count from the last Calculate that got past its early exits,
                ' whatever nArrayIndex is, and 0 before any such run.
                ArrayNumRec = mnNumRec

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'RETURNS THE ENTIRE CONTENTS OF AN INTEGER ARRAY.
    Public Overrides Function ArrayIntegerData(nArrayIndex As Integer) As Integer()

        Const THIS_PROC As String = "CCalc_WildersPivots.ArrayIntegerData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Integer arrays are not offered: the raise comes first, so the Nothing assignment is
            ' never reached.
            Err.Raise(&H80004001)
            ArrayIntegerData = Nothing
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function


    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
    'SETS AN ENTIRE ARRAY WITH THE SUPPLIED INTEGER ARRAY.
    Public Overrides Sub SetArrayIntegerData(nArrayIndex As Short, ByRef anData() As Integer)

        Const THIS_PROC As String = "CCalc_WildersPivots.SetArrayIntegerData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' The supplied array is never read or stored; the call only raises.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Sub


    Public Overrides Property IntegerData(nArrayIndex As Short, lRec As Integer) As Integer
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.IntegerData"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' The getter raises inside a Try and, if the error is logged, returns 0.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As Integer)
            ' The setter raises with no handler around it, so every write reaches the caller as an
            ' exception.
            Err.Raise(&H80004001)
        End Set
    End Property
#End Region


#Region "Indicator Manual Trend Line Retrieval Functions"
    ' RETURNS INDICATOR OPERATOR TREND LINE DATA AT GIVEN REC!

    Public Overrides Function TrendLineData(bUpper As Boolean, lTrendLineRec As Integer) As EldeLin.tTrendLine

        Const THIS_PROC As String = "CCalc_WildersPivots.TrendLineData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Trend-line data is not produced; if the error is logged, the function returns a
            ' default tTrendLine.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function


    Public Overrides Sub SetTrendLineData(bUpper As Boolean, lTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)

        Const THIS_PROC As String = "CCalc_WildersPivots.SetTrendLineData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Nothing is stored from nData, because the raise comes before any use of the
            ' arguments.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Sub


    Public Overrides ReadOnly Property TrendLineDataByRecord(bUpper As Boolean, lRec As Integer) As EldeLin.tTrendLine
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.TrendLineDataByRecord"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' By-record trend-line lookup raises in the same way and has no setter.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


#End Region


#Region "Point and Figure Data"
    ' RETURNS INDICATOR OPERATOR POINT AND FIGURE DATA!

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

        Const THIS_PROC As String = "CCalc_WildersPivots.PointAndFigureData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' The ByRef arguments are left as the caller passed them, because the raise comes
            ' before any assignment.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try

    End Sub


#End Region

#Region "Wilders Pivots Typed Array Functions"

    Public Overrides Function WildersPivotData(nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean

        Const THIS_PROC As String = "CCalc_WildersPivots.WildersPivotData"
        Dim strNativeExceptionInfo As String = String.Empty
        ' Returns False and leaves every ByRef argument unchanged for record 0, for a record
        ' outside the stored range, or for a record whose type is 0, meaning one before the first
        ' usable record or one left unset because Calculate exited after resizing.
        Try
            ' MAXIMUM EFFICIENCY CODE:
            If manPivotType Is Nothing OrElse nRec <= 0 OrElse nRec > manPivotType.Length - 1 OrElse manPivotType(nRec) = 0 Then
                Return False
            End If
            ' manHighBar and manLowBar are resized together with manPivotType in Calculate, so
            ' these checks repeat the first one; the other result arrays are read below without
            ' their own checks and rely on that shared length.
            If manHighBar Is Nothing OrElse nRec <= 0 OrElse nRec > manHighBar.Length - 1 Then
                Return False
            End If
            If manLowBar Is Nothing OrElse nRec <= 0 OrElse nRec > manLowBar.Length - 1 Then
                Return False
            End If
            ' Calculate writes the type and the snapshots in the same loop pass, so a record with
            ' a nonzero type has its snapshots set.
            If manHighBar(nRec) Is Nothing OrElse manLowBar(nRec) Is Nothing Then
                Return False
            End If
            ' nPivotType is +1 or -1, fNewPivot is the running extreme, and nNewPivotBar is the
            ' bar where that extreme was set.
            nPivotType = manPivotType(nRec)
            fNewPivot = mafNewPivot(nRec)
            nNewPivotBar = manNewPivotBar(nRec)
            ' These hand back the stored snapshot arrays themselves, not copies, so a caller that
            ' writes into them changes what later calls return for this record.
            anLowBar = manLowBar(nRec)
            afLowPivot = mafLowPivot(nRec)
            anHighBar = manHighBar(nRec)
            afHighPivot = mafHighPivot(nRec)
            bSignalOK = mabSignalOK(nRec)

            ' True means every ByRef argument was filled; if an exception is caught and logged,
            ' the function falls through and returns False.
            Return True
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function
#End Region

#Region "Single Array Functions"
    ' RETURNS THE ENTIRE SINGLE ARRAY OF DATA!

    Public Overrides Function ArraySingleData(nArrayIndex As Integer) As Single()

        ' Single arrays are not offered; this raises before the Nothing assignment.
        Const THIS_PROC As String = "CCalc_WildersPivots.ArraySingleData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
            ArraySingleData = Nothing
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function
    Public Overrides Sub SetArraySingleData(nArrayIndex As Short, ByRef afData() As Single)

        Const THIS_PROC As String = "CCalc_WildersPivots.SetArraySingleData"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' The supplied data is ignored; the call only raises.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Sub


    Public Overrides Property SingleData(nArrayIndex As Short, lRec As Integer) As Single
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.SingleData"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As Single)
            ' The setter raises with no handler, so writes always reach the caller as exceptions.
            Err.Raise(&H80004001)
        End Set
    End Property
#End Region


#Region "Calculate Method"
    ' PERFORMS INDICATOR CALCULATIONS!

    Public Overrides Sub Calculate(oDP As EldeLin.COTDPBase, nStartRec As Integer)

        Const THIS_PROC As String = "CCalc_WildersPivots.Calculate"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            ' Frequently DP classes are passed in as base objects
            ' to reduce coupling. In some cases, the base object has less
            ' functionality than the extended DP class. You can use
            ' DirectCast to cast the base class to the extended class if
            ' we are confident it will never be a base class that does
            ' not support the extended class functionality.
            Dim oNDDP As EldeLin.CNSDPBase = CType(oDP, EldeLin.CNSDPBase)
            ' oIL supplies the volatility series. CType on Nothing yields Nothing, so the Nothing
            ' check below still works; a provider of any other type makes CType throw
            ' InvalidCastException into the filtered catch.
            Dim oIL As New CIndicatorLib
            ' STANDARD FOR ALL INDICATORS!
            If oDP Is Nothing Then Exit Sub
            ' This exit and the next two come before the resize, so they leave the previous run's
            ' results readable; only a failure after the resize leaves every record with type 0.
            If oNDDP.NumRec <= 0 Then Exit Sub

            ' DELCARE LOCAL VARIABLES
            Dim bSignalOK As Boolean
            Dim nRec As Integer
            Dim nDataStartRec As Integer
            ' nSenseBar is +1 while a rising swing is tracked and -1 while a falling one is
            ' tracked; no other values are assigned.
            Dim nSenseBar As Integer
            ' fWindow holds the running extreme of the current swing, and nPivotBar is the bar
            ' where that extreme was set.
            Dim fWindow As Single
            Dim nPivotBar As Integer
            Dim nPivot As Integer
            Dim anLowBar() As Integer
            Dim afLowPivot() As Single
            Dim anHighBar() As Integer
            Dim afHighPivot() As Single

            ' A negative count is rejected. A count of zero is allowed: it gives two-element lists
            ' that the primer loop below leaves untouched.
            If mnPivotCount < 0 Then
                Exit Sub
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'This is the first record that we can do valid calculations on, given
            '   the number of records in the source data array.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            nDataStartRec = 2 * mnATRPeriods + 1

            ' Runs only when the last record index reaches nDataStartRec: with 14 periods
            ' nDataStartRec is 29, so at least 30 records are needed. Because nDataStartRec is at
            ' least 1, the nDataStartRec - 1 read below always stays in range.
            If nDataStartRec > oNDDP.NumRec - 1 Then
                Exit Sub
            End If


            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Redimension all arrays into the object to fit the number of source
            '   data records.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            mnNumRec = oNDDP.NumRec
            ' One slot per source record; every slot before nDataStartRec keeps its zero, False or
            ' Nothing default, which WildersPivotData reads as no data.
            ReDim mabSignalOK(mnNumRec - 1)
            ReDim manHighBar(mnNumRec - 1)
            ReDim manLowBar(mnNumRec - 1)
            ReDim manNewPivotBar(mnNumRec - 1)
            ReDim manPivotType(mnNumRec - 1)
            ReDim mafHighPivot(mnNumRec - 1)
            ReDim mafLowPivot(mnNumRec - 1)
            ReDim mafNewPivot(mnNumRec - 1)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'And to do calculations, the pivot arrays hold two more elements than
            '   the number specified by the user.  New pivots are inserted at the
            '   first element of the arrays so that they are in order of
            '   most recent to least recent.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            ReDim anLowBar(mnPivotCount + 1)
            ' With the default count of 10, the indexes run from 0 to 11, and a reversal drops
            ' whatever sits at the last index.
            ReDim afLowPivot(mnPivotCount + 1)
            ReDim anHighBar(mnPivotCount + 1)
            ReDim afHighPivot(mnPivotCount + 1)


            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Run the calculations for the volatility and initialize the first set
            '   of pivots.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim afVolatility() As Single = Nothing
            ' The loop below indexes afVolatility by record up to mnNumRec - 1. A False return
            ' exits after the resize, so every record keeps type 0.
            If Not oIL.indWildersVolatility(0, mnNumRec, oNDDP.ArrHigh, oNDDP.ArrLow, oNDDP.ArrClose, mnATRPeriods, afVolatility) Then
                Exit Sub
            End If

            'This sets the pivot arrays with dummy high and low pivots;
            '   they will be shifted out as new pivots are found.
            '   This is the "primer" loader.
            For nPivot = 1 To mnPivotCount - 1
                ' Indexes 1 to mnPivotCount - 1 get the close at the first usable bar. Index 0 is
                ' set for one side just below, and the last two indexes keep 0 until real pivots
                ' shift into place.
                afHighPivot(nPivot) = oNDDP.Close(nDataStartRec)
                afLowPivot(nPivot) = oNDDP.Close(nDataStartRec)
                anLowBar(nPivot) = nDataStartRec
                anHighBar(nPivot) = nDataStartRec
            Next nPivot

            ' Starting direction: if the first usable bar's high beats the previous bar's high,
            ' the swing is treated as rising, that bar's low becomes the opposite pivot, and the
            ' window starts at its high; otherwise the mirror applies. For example, highs of 101
            ' then 102 give nSenseBar = 1 and fWindow = 102.
            If oNDDP.High(nDataStartRec) > oNDDP.High(nDataStartRec - 1) Then
                nSenseBar = 1
                anLowBar(0) = nDataStartRec
                afLowPivot(0) = oNDDP.Low(nDataStartRec)
                fWindow = oNDDP.High(nDataStartRec)
                ' Seek will be for higher highs!
                nPivotBar = nDataStartRec
            Else
                nSenseBar = -1
                anHighBar(0) = nDataStartRec
                afHighPivot(0) = oNDDP.High(nDataStartRec)
                fWindow = oNDDP.Low(nDataStartRec)
                ' Seek will be for lower lows!
                nPivotBar = nDataStartRec
            End If
            ' The first pass tests the starting bar again; its high or low equals fWindow, so the
            ' extend branch cannot fire on that bar.
            For nRec = nDataStartRec To mnNumRec - 1
                ' Reset on each bar so the flag marks only a bar where a reversal happened.
                bSignalOK = False
                If nSenseBar > 0 Then    ' Signal and reversal is from the high to the low!
                    ' A new high extends the rising swing, and the reversal test runs only on bars
                    ' that do not make one.
                    If oNDDP.High(nRec) > fWindow Then
                        ' Look for new highs..
                        fWindow = oNDDP.High(nRec)
                        nPivotBar = nRec
                    ElseIf oNDDP.Close(nRec) < oNDDP.Close(nPivotBar) - mfPivotSense * afVolatility(nRec) Then
                        ' The threshold is measured from the close at the extreme bar, not from
                        ' the extreme high. For example, a close of 105 at the pivot bar,
                        ' volatility 2 and sensitivity 1 give a threshold of 103, so a close of
                        ' 102.5 confirms the swing high. The shift runs from the end down to 1 so
                        ' that each entry moves before it is overwritten.
                        For nPivot = afHighPivot.Length - 1 To 1 Step -1
                            afHighPivot(nPivot) = afHighPivot(nPivot - 1)
                            anHighBar(nPivot) = anHighBar(nPivot - 1)
                        Next nPivot
                        ' The window high and its bar become pivot 0, and tracking then restarts
                        ' downward from this bar's low.
                        afHighPivot(0) = fWindow
                        anHighBar(0) = nPivotBar
                        nSenseBar = -1
                        fWindow = oNDDP.Low(nRec)
                        nPivotBar = nRec
                        bSignalOK = True
                    End If
                ElseIf nSenseBar < 0 Then    ' Signal and reversal is from the  low to the high!
                    ' Mirror of the rising branch: a lower low extends the falling swing.
                    If oNDDP.Low(nRec) < fWindow Then
                        ' Look for new lows..
                        fWindow = oNDDP.Low(nRec)
                        nPivotBar = nRec
                    ElseIf oNDDP.Close(nRec) > oNDDP.Close(nPivotBar) + mfPivotSense * afVolatility(nRec) Then
                        ' Confirms the swing low when the close rises more than mfPivotSense *
                        ' volatility above the close at the low bar. For example, a close of 50 at
                        ' the low bar, volatility 1.5 and sensitivity 2 give 53, so a close of
                        ' 53.2 reverses. The shift works as it does for highs.
                        For nPivot = afLowPivot.Length - 1 To 1 Step -1
                            afLowPivot(nPivot) = afLowPivot(nPivot - 1)
                            anLowBar(nPivot) = anLowBar(nPivot - 1)
                        Next nPivot
                        afLowPivot(0) = fWindow
                        anLowBar(0) = nPivotBar
                        nSenseBar = 1
                        fWindow = oNDDP.High(nRec)
                        nPivotBar = nRec
                        bSignalOK = True
                    End If
                End If
                ' Each working list is cloned because later reversals change the lists in place;
                ' storing them directly would make every record show the final lists. This costs
                ' four arrays of mnPivotCount + 2 entries for each usable record.
                mabSignalOK(nRec) = bSignalOK
                manHighBar(nRec) = CType(anHighBar.Clone, Integer())
                manLowBar(nRec) = CType(anLowBar.Clone, Integer())
                mafHighPivot(nRec) = CType(afHighPivot.Clone, Single())
                mafLowPivot(nRec) = CType(afLowPivot.Clone, Single())
                ' On a reversal bar these three describe the new swing that starts at this bar,
                ' not the pivot just confirmed, which sits at index 0 of the snapshot lists.
                manNewPivotBar(nRec) = nPivotBar
                manPivotType(nRec) = nSenseBar
                mafNewPivot(nRec) = fWindow
            Next nRec

        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)

        End Try

    End Sub

#End Region


#Region "Clone Methods"
    ' RETURNS AN IDENTICAL INSTANCE TO THIS CLASS INSTANCE!

    Public Overrides Function Clone() As EldeLin.CCalculationsBase
        Const THIS_PROC As String = "CCalc_WildersPivots.Clone"
        Dim strNativeExceptionInfo As String = String.Empty
        Try
            Dim oClonedInstance As EldeLin.CCalculationsBase

            ' The new instance starts with no results, and its WildersPivotData returns False
            ' until its own Calculate runs.
            oClonedInstance = New CCalc_WildersPivots

            ' COPY CONSTITUENT VARIABLES:
            oClonedInstance.Term = mnTerm

            ' Parameters are copied through ParameterValue; the integer ones come back as whole
            ' Singles, so CInt stores them unchanged.
            oClonedInstance.ParameterValue(0) = Me.ParameterValue(0)
            oClonedInstance.ParameterValue(1) = Me.ParameterValue(1)
            oClonedInstance.ParameterValue(2) = Me.ParameterValue(2)

            Return oClonedInstance

        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function
#End Region


#Region "Calculations Framework Control Properties"
    ' RETURNS NUMBER ORDER IN WHICH INDICATOR SHOULD BE UPDATED RELATIVE TO OTHER INDICATORS; IF NOT OVERRIDEN,
    '   BASE CLASS HANDLES THIS!

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.UpdateOrder"
            Dim strNativeExceptionInfo As String = String.Empty
            Try
                ' A constant 9 that does not depend on the parameters or on the data.
                UpdateOrder = 9

            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
    End Property


#End Region

#Region "Date Functions"

    Public Overrides Property DateData(nArrayIndex As Short, lRec As Integer) As Date
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.DateData"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' Date arrays are not offered; the getter raises inside the Try and, if the error
                ' is logged, returns the default Date.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (dDate As Date)
            ' The setter raises with no handler, so every write reaches the caller.
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Sub SetArrayDateData(nArrayIndex As Short, ByRef adData() As Date)

        Const THIS_PROC As String = "CCalc_WildersPivots.SetArrayDateData"
        Dim strNativeExceptionInfo As String = String.Empty

        Try
            ' The supplied date array is never read; the call only raises.
            Err.Raise(&H80004001)
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try

    End Sub


    Public Overrides Function ArrayDateData(nArrayIndex As Integer) As Date()

        Const THIS_PROC As String = "CCalc_WildersPivots.ArrayDateData"
        Dim strNativeExceptionInfo As String = String.Empty

        Try
            ' Raises before the Nothing assignment, so that line is never reached.
            Err.Raise(&H80004001)
            ArrayDateData = Nothing
        Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
            LogError(ExceptionError, Err.Number, Err.Description, _
                    ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
        End Try
    End Function


#End Region


#Region "String,Boolean, and Date Value Functions"

    Public Overrides Property StringValue(nParam As Integer) As String
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.StringValue"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' This and the other value properties below raise in both directions; the getters
                ' go through the filtered catch, while the setters throw straight to the caller.
                Err.Raise(&H80004001)
                StringValue = ""
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property


    Public Overrides Property BooleanValue(nParam As Integer) As Boolean
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.BooleanValue"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' If the error is logged, the getter returns False.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property


    Public Overrides Property DateValue(nParam As Integer) As Date
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.DateValue"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' If the error is logged, the getter returns the default Date.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property


    Public Overrides Property DoubleValue(nParam As Integer) As Double
        Get

            Const THIS_PROC As String = "CCalc_WildersPivots.DoubleValue"
            Dim strNativeExceptionInfo As String = String.Empty

            Try
                ' If the error is logged, the getter returns 0.
                Err.Raise(&H80004001)
            Catch ExceptionError As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeExceptionInfo)
                LogError(ExceptionError, Err.Number, Err.Description, _
                        ExceptionError.StackTrace & vbCrLf & vbCrLf & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeExceptionInfo, False)
            End Try
        End Get
        Set (Value As Double)

            Err.Raise(&H80004001)
        End Set
    End Property

#End Region


End Class
