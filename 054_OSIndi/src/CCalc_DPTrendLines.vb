Imports System.Runtime.InteropServices

''' <summary>
''' Calculates the upper and lower trendlines of a datapoint series
''' </summary>
<ComClass("883ADE0F-7C65-4904-8DD4-4A4AAFAF69C5", "C39EA8F3-E7FA-4D74-9E9B-2ECBF27F86F0")>
Public NotInheritable Class CCalc_DPTrendLines
    Inherits EldeLin.CCalculationsBase
    Implements System.IDisposable
    'A datapoint count
    Private mlNumRec As Integer
    'Holds the term length for the calculation
    Private mnTerm As EldeLin.enuTerm
    'Trendline indexes for the datapoint given a backward look
    Private manIndexPeak() As Integer
    ''' <summary>
    ''' Both per-bar arrays hold, for each bar, a slot number in matTrendLineUpper or
    ''' matTrendLineLower.
    ''' </summary>
    Private manIndexValley() As Integer
    ''' <summary>
    ''' One count is shared by the upper and lower arrays. SetTrendLineData grows each array to
    ''' at least this length.
    ''' </summary>
    Private mnNumTrendlines As Integer
    'Trendlines data
    Private matTrendLineUpper() As EldeLin.tTrendLine
    Private matTrendLineLower() As EldeLin.tTrendLine
    'Temp trendline array paramter chunk size
    Private Const TLACHUNKSIZE As Integer = 32
    'Hull stack allocation increment
    Private Const HULL_INCREMENT As Integer = 32
    '<------------------------------------------------------------------->
    '< Property Id  : 1
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: Name
    '< Return Type  : String
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function returns the technical analysis name for the calculation class
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            ' strNativeInfo is handed to the exception filter and then logged. An exception
            ' the filter does not accept is not caught here and reaches the caller.
            Dim strNativeInfo As String = String.Empty
            Try
                Name = "TrendLines"
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 2
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: UniqueID
    '< Return Type  : String
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Returns the name displayed to the user in in e.g. the Dialog Editor list of currently employed calculations.
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                ' che_None and any term not listed get the plain Name with no suffix.
                Select Case mnTerm
                    Case EldeLin.enuTerm.enuTermShort
                        UniqueID = Name & " Short Term"
                    Case EldeLin.enuTerm.enuTermMedium
                        UniqueID = Name & " Medium Term"
                    Case EldeLin.enuTerm.enuTermLong
                        UniqueID = Name & " Long Term"
                    Case Else
                        UniqueID = Name
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 3
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: Term()
    '< Return Type  : enuTerm
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function gets or sets the data processing term length
    ''' </summary>
    Public Overrides Property Term() As EldeLin.enuTerm
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Term = mnTerm
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuTerm)
            ' Any enuTerm value is accepted. It takes effect at the next Calculate through the
            ' afParms(0) choice.
            mnTerm = Value
        End Set
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 4
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: NumParameters
    '< Return Type  : Short
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Retruns the number of parameters
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                ' The class takes no parameters, so every parameter accessor below raises
                ' &H80004001, the COM E_NOTIMPL code.
                NumParameters = 0
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 5
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: ParameterName()
    '< Return Type  : String
    '<------------------------------------------------------------------->
    'Return paramter names
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
                ParameterName = ""
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 6
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: ParameterValue()
    '< Return Type  : Single
    '<------------------------------------------------------------------->
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            ' Setting 0 is accepted without effect, so a host can reset all parameters. Any
            ' other value raises E_NOTIMPL.
            If Value <> 0 Then Err.Raise(&H80004001)
        End Set
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 7
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: ParameterValueDefault()
    '< Return Type  : Single
    '<------------------------------------------------------------------->
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
    End Property




    '<------------------------------------------------------------------->
    '< Property Id  : 8
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: NumArrays
    '< Return Type  : Short
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Returns the number of arrays created with the calculation
    ''' </summary>
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                ' Arrays 0 and 1 hold per-bar integers and arrays 2 and 3 hold trendlines.
                ' ArrayName, ArrayType and ArrayIntegerData must keep this index order.
                NumArrays = 4
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 9
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: ArrayName()
    '< Return Type  : String
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function returns a short name for the array that is index by the function argument
    ''' </summary>
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Upper trendline index"
                    Case 1
                        ArrayName = "Lower trendline index"
                    Case 2
                        ArrayName = "Upper trendline data"
                    Case 3
                        ArrayName = "Lower trendline data"
                    Case Else
                        Err.Raise(&H80004001)
                        ArrayName = ""
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 10
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: ArrayType()
    '< Return Type  : enumCalculationArrayType
    '<------------------------------------------------------------------->
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Dim strNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ArrayType = enumCalculationArrayType.cat_Integer
                Case 1
                    ArrayType = enumCalculationArrayType.cat_Integer
                Case 2
                    ArrayType = enumCalculationArrayType.cat_TrendLineType
                Case 3
                    ArrayType = enumCalculationArrayType.cat_TrendLineType
                Case Else
                    ' An out-of-range index throws ArgumentOutOfRangeException here rather
                    ' than E_NOTIMPL. It goes to the same filter.
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Function

    '<------------------------------------------------------------------->
    '< Property Id  : 11
    '< Array Id     : All
    '< Field Id     : None
    '< Property Name: ArrayNumRec()
    '< Return Type  : Integer
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function returns the number of elements in the array
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                ' The same count is returned for all four array indexes.
                ArrayNumRec = mlNumRec
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 12
    '< Array Id     : None
    '< Field Id     : None
    '< Method Name  : ArrayIntegerData()
    '< Return Type  : Array of Integers
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function returns an array of integers corresponding to the index
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim strNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ArrayIntegerData = modMain.CopyArray(manIndexPeak)
                Case 1
                    ArrayIntegerData = modMain.CopyArray(manIndexValley)
                Case Else
                    Err.Raise(&H80004001)
                    ArrayIntegerData = Nothing
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Function

    '<----------------------------------------------------------------->
    '< Property Id  : 13
    '< Array Id     : None
    '< Field Id     : None
    '< Method Name  : SetArrayIntegerData()
    '< Element Type : Integers
    '<----------------------------------------------------------------->
    ''' <summary>
    ''' Procedure sets the data array corresponding to the array index  with the passed array of integers.
    ''' </summary>
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim strNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    manIndexPeak = modMain.CopyArray(anData)
                Case 1
                    manIndexValley = modMain.CopyArray(anData)
                Case Else
                    Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub


    '<------------------------------------------------------------------->
    '< Property Id  : 14
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: IntegerData()
    '< Return Type  : Integer
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Property sets or returns the array value at a given index
    ''' </summary>
    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0
                        ' An lRec outside the array throws IndexOutOfRangeException, which
                        ' goes to the filter.
                        IntegerData = manIndexPeak(lRec)
                    Case 1
                        IntegerData = manIndexValley(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setter has no Try block, so an index error or E_NOTIMPL goes straight to the
            ' caller.
            Select Case nArrayIndex
                Case 0
                    manIndexPeak(lRec) = Value
                Case 1
                    manIndexValley(lRec) = Value
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 15
    '< Array Id     : None
    '< Field Id     : None
    '< Method Name  : TrendLineDataByRecord()
    '< Return Type  : tTrendLine
    '<------------------------------------------------------------------->
    ''' <summary>
    ''' Function return the trendline data for the datapoint record. 
    ''' </summary>
    ''' <remarks>the data in the argument record is the TL index and the TLIN at that index is returned</remarks>
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal nRec As Integer) As EldeLin.tTrendLine
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Dim nIndex As Integer
                If bUpper Then
                    ' This is a two-step lookup from bar to slot to line. Worked example:
                    ' manIndexPeak(50) = 3 returns matTrendLineUpper(3).
                    nIndex = manIndexPeak(nRec)
                    TrendLineDataByRecord = matTrendLineUpper(nIndex)
                Else
                    nIndex = manIndexValley(nRec)
                    TrendLineDataByRecord = matTrendLineLower(nIndex)
                End If
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Function returns a trendline having the argument index
    ''' </summary>
    ''' <param name="bUpper">Argument indicates Trendline type</param>
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine
        Dim strNativeInfo As String = String.Empty
        Try
            If bUpper Then
                ' An index outside the array throws inside the Try. If the filter accepts it,
                ' the function returns a default tTrendLine.
                TrendLineData = matTrendLineUpper(lTrendLineRec)
            Else
                TrendLineData = matTrendLineLower(lTrendLineRec)
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Procedure sets the Array corresponding to the argument type with the passed trendline data argument
    ''' </summary>
    ''' <param name="bUpper">Bool Determines the Trendline type</param>
    ''' <param name="nTrendLineRec">argument is an index in the Trendline array</param>
    ''' <param name="nData">Data arugument is set at the corresponding array index</param>
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal nTrendLineRec As Integer, ByRef nData As EldeLin.tTrendLine)
        Dim strNativeInfo As String = String.Empty
        Try
            ' A record past the end grows any line array shorter than the new count with
            ' ReDim Preserve. This also works when they are still
            ' Nothing. CShort throws OverflowException when nTrendLineRec + 1 exceeds 32767. A
            ' negative record skips the growth and fails on the store below.
            If nTrendLineRec >= mnNumTrendlines Then
                mnNumTrendlines = CShort(nTrendLineRec + 1)
                If matTrendLineUpper Is Nothing OrElse matTrendLineUpper.Length < mnNumTrendlines Then ReDim Preserve matTrendLineUpper(0 To mnNumTrendlines - 1)
                If matTrendLineLower Is Nothing OrElse matTrendLineLower.Length < mnNumTrendlines Then ReDim Preserve matTrendLineLower(0 To mnNumTrendlines - 1)
            End If
            If bUpper Then
                matTrendLineUpper(nTrendLineRec) = nData
            Else
                matTrendLineLower(nTrendLineRec) = nData
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub

    '<------------------------------------------------------------------->
    '< Property Id  : 18
    '< Array Id     :
    '< Field Id     : None
    '< Method Name  : ArraySingleData()
    '< Return Type  : Array of single
    '<------------------------------------------------------------------->
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
            ArraySingleData = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            Exit Function
        End Try
    End Function

    '<----------------------------------------------------------------->
    '< Property Id  : 19
    '< Array Id     : None
    '< Field Id     : None
    '< Method Name  : SetArraySingleData()
    '< Element Type : Single
    '<----------------------------------------------------------------->
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub

    '<------------------------------------------------------------------->
    '< Property Id  : 20
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: SingleData()
    '< Return Type  : Single
    '<------------------------------------------------------------------->
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Err.Raise(&H80004001)
        End Set
    End Property

    '<--------------------------------------------------------------------->
    'Purpose: Does the calculation
    '<--------------------------------------------------------------------->
    ''' <summary>
    ''' Calculates the trendlines value between datapoints
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As EldeLin.COTDPBase, ByVal lStartRec As Integer)
        Dim strNativeInfo As String = String.Empty
        Try
            Dim colvalHigh() As Integer
            Dim colvalLow() As Integer
            Dim oCalc As EldeLin.CCalculationsBase
            Dim afParms(0) As Single
            ' afParms(0) passes the term's setting to the peak/valley calculation. A term not
            ' listed here leaves it at 0, the default for a new Single array.
            Select Case mnTerm
                'afParms(0) is the second best peak/valley
                Case EldeLin.enuTerm.enuTermLong
                    afParms(0) = 16
                Case EldeLin.enuTerm.enuTermMedium
                    afParms(0) = 7
                Case EldeLin.enuTerm.enuTermShort
                    afParms(0) = 3
                Case EldeLin.enuTerm.enuTermNone
                    afParms(0) = 0
            End Select

            oCalc = oDP.GetDPCalculation(EldeLin.enuDPCalculationType.enuDPCalculationTypePivotPoints, mnTerm, afParms)
            'Calculate if the peak valley index array is not enough
            If oCalc.ArrayNumRec(0) < DirectCast(oDP, EldeLin.CNSDPBase).NumRec Then oCalc.Calculate(oDP, 0) 'Calculate For whole oDP
            ' Index 0 of the peak/valley calculation is taken as the peak array and index 1 as
            ' the valley array.
            colvalHigh = oCalc.ArrayIntegerData(0) 'peak
            colvalLow = oCalc.ArrayIntegerData(1) 'valley

            ' If either array is missing, Calculate returns before any trendline work, and the
            ' results from the previous Calculate stay in place.
            If colvalHigh Is Nothing OrElse colvalLow Is Nothing Then Exit Sub

            If colvalHigh.Length < DirectCast(oDP, EldeLin.CNSDPBase).NumRec Then
            End If

            ' The upper line must run before the lower one. Both runs overwrite
            ' mnNumTrendlines, so after Calculate it holds the count from the lower run.
            CDCalcTrendLine(oDP, colvalHigh, colvalLow, 1)
            CDCalcTrendLine(oDP, colvalHigh, colvalLow, -1)

            oCalc = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Function calculates the upper or lower trendline using Andrew's monotone method
    ''' </summary>
    ''' <param name="anPP">Peak indexes</param>
    ''' <param name="anpV">Valley indexes</param>
    ''' <param name="nType">1 for the upper trendline, -1 for the lower trendline</param>
    Private Function CDCalcTrendLine(ByVal oDP As EldeLin.COTDPBase, _
                                 ByRef anPP() As Integer, _
                                 ByRef anpV() As Integer, _
                                 ByVal nType As Integer _
                                 ) As Boolean
        'Initialize variables
        Dim tTLA As EldeLin.tTEMPLINEARRAY = New EldeLin.tTEMPLINEARRAY(TLACHUNKSIZE)
        ' tAsstLine is the working copy of the newest line. Any later change to nBroken, nStop
        ' or nStopValid must also be written to the top entry of tTLA.atStack, as the branches
        ' below do, or the stored line falls out of step.
        Dim tAsstLine As EldeLin.tTrendLine
        Dim tHullComposite As EldeLin.tHULL = New EldeLin.tHULL(20)
        Dim nCurrentTL As Integer = 0
        Dim alDates() As Long
        Dim anIndTL() As Integer
        Dim anPrevBar() As Integer
        Dim anPrevVal() As Integer
        Dim lPrevPPVBar As Integer
        ' lPrevPPVBar = 0 means no extreme has been seen yet. A peak or valley at bar 0
        ' therefore can't start the tracking, because a zero entry in anPrevBar is read as
        ' "none".
        lPrevPPVBar = 0
        Dim lMaxTLbar As Integer
        lMaxTLbar = -1
        Dim lPreviousPPVNotMax As Integer = 0
        Dim lPrevValBar As Integer = 0
        Dim lPrevTLbar As Integer = 0
        Dim lNextTLBar As Integer = 0
        Dim fPrevValIntercept As Single = 0
        Dim fPrevValY As Single = 0
        Dim bIsPPVMaxBar As Boolean
        Dim validator As Boolean
        Dim bPreviousPPV As Boolean
        Dim lPrevPPV As Integer
        Dim fExtremeHigh As Single
        Dim n As Integer
        Dim lPrevPV As Integer
        Dim lPrevValVal As Integer
        Dim nHullIdx As Integer
        Dim m As Integer
        Dim lTLBar1 As Integer
        Dim lTLBar2 As Integer
        Dim afHighs() As Single
        Dim afLows() As Single
        Dim fCCLY As Single
        Dim bOK As Boolean
        Dim nMaxBar As Integer

        ' Builds one trendline series. For nType = 1 it works on the peaks and the highs. For
        ' nType = -1 it swaps highs with lows and peaks with valleys, so the same code
        ' produces the lower line with every comparison's sign flipped by nType. Every source
        ' array must hold at least NumRec elements or Array.Copy throws. With NumRec = 0 the
        ' arrays are empty and the bar loop does not run.
        nMaxBar = DirectCast(oDP, EldeLin.CNSDPBase).NumRec
        mlNumRec = nMaxBar
        ReDim afHighs(0 To nMaxBar - 1)
        ReDim afLows(0 To nMaxBar - 1)
        ReDim alDates(0 To nMaxBar - 1)
        ReDim anIndTL(0 To nMaxBar - 1)
        If (nType > 0) Then
            ' anPrevBar and anPrevVal point to the caller's arrays. They are only read here,
            ' never written.
            anPrevBar = anPP
            anPrevVal = anpV
            System.Array.Copy(DirectCast(oDP, EldeLin.CNSDPBase).ArrHigh(), afHighs, nMaxBar)
            System.Array.Copy(DirectCast(oDP, EldeLin.CNSDPBase).ArrLow(), afLows, nMaxBar)
        Else
            anPrevBar = anpV
            anPrevVal = anPP
            System.Array.Copy(DirectCast(oDP, EldeLin.CNSDPBase).ArrLow(), afHighs, nMaxBar)
            System.Array.Copy(DirectCast(oDP, EldeLin.CNSDPBase).ArrHigh(), afLows, nMaxBar)
        End If
        ' The ArrTBO values act as the x coordinates for every slope and intercept below, so
        ' slopes are price change per unit of those values.
        System.Array.Copy(oDP.ArrTBO, alDates, nMaxBar)

        'Initialize trendline properties
        With tAsstLine
            .fSlope = 0
            .fIntercept = 0
            .nStart = 0
            .nBroken = 0
            .nStop = 0
            .nStopValid = 0
            .nValid = -1
        End With
        ' The placeholder line (nValid = -1, zero slope) is pushed first, so the stack is
        ' never empty when the loop reads atStack(nIdx - 1).
        addLineTLA(tTLA, tAsstLine)

        For n = 0 To nMaxBar - 1

            validator = False

            'See if new and if bar is an extreme
            If anPrevBar(n) > 0 AndAlso anPrevBar(n) <> lPrevPPVBar Then
                ' The first extreme seeds the last, the maximum and the last non-maximum
                ' trackers with the same bar.
                If lPrevPPVBar = 0 Then
                    lPrevPPVBar = anPrevBar(n)
                    lMaxTLbar = anPrevBar(n)
                    lPreviousPPVNotMax = anPrevBar(n)
                    bPreviousPPV = True
                Else
                    'If datapoint is now higher than local max peak then
                    If (afHighs(anPrevBar(n)) - afHighs(lMaxTLbar)) * nType <= 0 Then
                        lPrevPPVBar = anPrevBar(n)
                        lMaxTLbar = anPrevBar(n)
                        validator = True       'lMaxTLbar is not a Trendline valid start point
                    Else
                        If lPreviousPPVNotMax = lMaxTLbar Then
                            lPrevPPVBar = anPrevBar(n)
                            lMaxTLbar = anPrevBar(n)
                            lPreviousPPVNotMax = anPrevBar(n)
                            bPreviousPPV = True
                        Else
                            'lPreviousPPVNotMax > lMaxTLbar '.
                            lPrevPPVBar = anPrevBar(n)
                            lMaxTLbar = anPrevBar(n)
                            lPreviousPPVNotMax = anPrevBar(n)
                            bPreviousPPV = True
                        End If
                    End If
                End If

                ' Without the bIsPPVMaxBar term, this passes only when the new extreme became
                ' lPrevPPVBar and lMaxTLbar and differs from lPreviousPPVNotMax.
                If Not (lPrevPPVBar <> anPrevBar(n) OrElse lPrevPPVBar <> lMaxTLbar OrElse lPreviousPPVNotMax = lPrevPPVBar) OrElse bIsPPVMaxBar Then
                    bIsPPVMaxBar = False
                    lPrevPPV = Math.Max(0, anPrevBar(n))
                    lPrevPV = 0
                    If Not bPreviousPPV Then
                        'Find an index where previous valley is lower than previous PP's valley
                        lPrevPV = anPrevVal(n)
                        While lPrevPV <= n AndAlso (afLows(lPrevPV) - afLows(anPrevVal(n))) * nType >= 0
                            lPrevPV += 1
                        End While
                    End If

                    ' lPrevPV stays 0 when bPreviousPPV is set, which passes the first test
                    ' for any n.
                    If lPrevPV <= n AndAlso lPreviousPPVNotMax < Math.Max(0, anPrevBar(n)) Then
                        lPrevValBar = lPrevPPV
                        ' The scan from lPrevPPV to n keeps the bar where afHighs * nType is
                        ' smallest. For the upper line that is the lowest high; for the lower
                        ' line it is the highest low. Ties move to the later bar.
                        fExtremeHigh = afHighs(lPrevValBar)
                        lPrevValVal = lPrevPPV + 1

                        While Not (lPrevValVal > n)
                            If (afHighs(lPrevValVal) - fExtremeHigh) * nType <= 0 Then
                                lPrevValBar = lPrevValVal
                                fExtremeHigh = afHighs(lPrevValVal)
                            End If
                            lPrevValVal = lPrevValVal + 1
                        End While
                        ' A hull needs its goal after its start. If that fails, the bar loop
                        ' ends here; the lines found so far are still stored, and later bars
                        ' keep the zero from the ReDim of anIndTL.
                        If lPrevValBar <= lPreviousPPVNotMax Then Exit For

                        tHullComposite.Destroy()
                        ' The hull runs from the last non-maximum extreme to the bar just
                        ' found. nType is negated because QuickHull keeps the points lying on
                        ' the negative side of its chord times nType.
                        tHullComposite = QuickHull(lPreviousPPVNotMax, lPrevValBar, -nType, alDates, afHighs, bOK)
                        If tHullComposite.nSize <= 0 OrElse (Not bOK) Then
                            'quickhull failed
                            tHullComposite.Destroy()
                            ' On a hull failure anIndTL is replaced by an empty array and
                            ' nothing is stored. The member arrays keep their earlier
                            ' contents, and Calculate ignores the False.
                            ReDim anIndTL(-1)
                            Return False
                        End If

                        ' Starting two below nSP keeps nHullIdx + 1 inside the filled part of
                        ' the stack. The walk goes back to the last hull point lying before
                        ' the current extreme bar.
                        nHullIdx = tHullComposite.nSP - 2
                        While nHullIdx >= 0 AndAlso tHullComposite.anStack(nHullIdx) >= anPrevBar(n)
                            nHullIdx -= 1
                        End While
                        ' If no hull point lies before the extreme, the slope, intercept and
                        ' anchor bars from the previous line are kept.
                        If nHullIdx >= 0 Then
                            'A line exists
                            lPrevTLbar = tHullComposite.anStack(nHullIdx)
                            lTLBar1 = tHullComposite.anStack(nHullIdx)
                            lNextTLBar = tHullComposite.anStack(nHullIdx + 1)
                            lTLBar2 = tHullComposite.anStack(nHullIdx + 1)
                            ' The line runs through the two hull points. Worked example: highs
                            ' 12 at x = 100 and 10 at x = 110 give slope (12 - 10) / (100 -
                            ' 110) = -0.2 and intercept 12 - (-0.2 * 100) = 32.
                            fPrevValY = (afHighs(lTLBar1) - afHighs(lTLBar2)) / (alDates(lTLBar1) - alDates(lTLBar2))
                            fPrevValIntercept = afHighs(lTLBar1) - fPrevValY * alDates(lTLBar1)

                            If bPreviousPPV Then
                                ' Once a sloped line exists, later extremes take the valley
                                ' search above instead of starting at bar 0.
                                If fPrevValY <> 0 Then bPreviousPPV = False
                            End If
                        End If
                    End If
                End If
            End If

            ' fPrevValY = 0 marks "no line yet", so a perfectly flat line is never recorded. A
            ' line counts as new only if its slope differs by more than 0.0001, its intercept
            ' by more than 0.001, or its start bar differs. Recomputing the same line within
            ' these tolerances does not push a duplicate.
            If fPrevValY <> 0 AndAlso _
                    (floatAbs(fPrevValY - tAsstLine.fSlope) > 0.0001 OrElse _
                     floatAbs(fPrevValIntercept - tAsstLine.fIntercept) > 0.001 OrElse _
                     lPrevTLbar <> tAsstLine.nStart) Then
                ' The break test starts after the second anchor bar and runs up to the current
                ' bar. If m > n when the loop ends, no bar broke the line.
                m = lNextTLBar + 1
                While Not (m > n)
                    fCCLY = fPrevValY * alDates(m) + fPrevValIntercept
                    ' For the upper line a high above the line by more than 0.00001 breaks it;
                    ' nType flips this for lows. Bars that only touch the line, such as the
                    ' anchors, do not break it.
                    If (fCCLY - afHighs(m)) * nType < -0.00001 Then
                        'Line broken at this bar
                        Exit While
                    End If
                    m += 1
                End While

                ' mlNumRec in nBroken and nStop serves as the "not broken" and "no stop"
                ' marker.
                If Not (Not validator AndAlso tAsstLine.nBroken = mlNumRec) OrElse m > n Then
                    tAsstLine.nValid = n
                    tAsstLine.nBroken = OSUtility.modUtility.TIIf(m <= n, m, mlNumRec)
                    tAsstLine.nStop = OSUtility.modUtility.TIIf(anPrevVal(n) > tAsstLine.nBroken, anPrevVal(n), mlNumRec)
                    tAsstLine.nStopValid = OSUtility.modUtility.TIIf(tAsstLine.nStop = mlNumRec, -1, n)
                    tAsstLine.fSlope = fPrevValY
                    tAsstLine.fIntercept = fPrevValIntercept
                    tAsstLine.nStart = lPrevTLbar
                    ' The line is pushed as a new entry. Earlier entries keep the values they
                    ' had when they were superseded.
                    If Not addLineTLA(tTLA, tAsstLine) Then MsgBox(EldeLin.modLocalize.TL("AddLineTLA failed"), vbCritical, EldeLin.modLocalize.TL("Error in DataLoad"))
                    nCurrentTL = tTLA.nIdx - 1
                ElseIf tAsstLine.nStop = mlNumRec AndAlso anPrevVal(n) > tAsstLine.nBroken Then
                    tAsstLine.nStop = anPrevVal(n)
                    tAsstLine.nStopValid = n
                    tTLA.atStack(tTLA.nIdx - 1).nStop = tAsstLine.nStop
                    tTLA.atStack(tTLA.nIdx - 1).nStopValid = tAsstLine.nStopValid
                End If
                anIndTL(n) = nCurrentTL
            Else
                ' An unbroken line is tested against the current bar only. The first crossing
                ' sets nBroken on both the working copy and the stored entry.
                If tAsstLine.nBroken = mlNumRec Then
                    fCCLY = fPrevValY * alDates(n) + fPrevValIntercept
                    If (fCCLY - afHighs(n)) * nType < 0 Then
                        tTLA.atStack(tTLA.nIdx - 1).nBroken = n
                        tAsstLine.nBroken = n
                    ElseIf tAsstLine.nStop = mlNumRec AndAlso anPrevVal(n) > tAsstLine.nBroken Then
                        tAsstLine.nStop = anPrevVal(n)
                        tAsstLine.nStopValid = n
                        tTLA.atStack(tTLA.nIdx - 1).nStop = tAsstLine.nStop
                        tTLA.atStack(tTLA.nIdx - 1).nStopValid = tAsstLine.nStopValid
                    End If
                End If

                If nCurrentTL >= 0 Then
                    ' anIndTL maps a bar to a slot in the line stack. TrendLineDataByRecord
                    ' relies on this mapping for both the upper and lower lines.
                    anIndTL(n) = nCurrentTL
                ElseIf n > 0 AndAlso anIndTL(n - 1) > 0 Then
                    anIndTL(n) = anIndTL(n - 1)
                Else
                    anIndTL(n) = 0
                End If
            End If

        Next n

        If nType > 0 Then   ' Upper TL
            ' The stack array is handed over as the result, so its slot numbers are the values
            ' held in anIndTL.
            manIndexPeak = anIndTL
            matTrendLineUpper = tTLA.atStack
        Else                ' Lower TL
            manIndexValley = anIndTL
            matTrendLineLower = tTLA.atStack
        End If
        ' The count is taken from this run's stack. Because of the call order in Calculate,
        ' the lower run's count is the one that remains.
        mnNumTrendlines = tTLA.nIdx
        tHullComposite.Destroy()
        tTLA.Destroy()
        Return True
    End Function

    Private Function addLineTLA(ByRef tTLA As EldeLin.tTEMPLINEARRAY, ByRef tAsstLine As EldeLin.tTrendLine) As Boolean
        ' The stack grows by TLACHUNKSIZE when nIdx reaches nMax - 1. Worked example: with
        ' nMax = 32 and nIdx = 31, the array grows to 64 slots and the line goes into slot 31,
        ' so the newest line is atStack(nIdx - 1). This function returns True on every path.
        If tTLA.nIdx >= tTLA.nMax - 1 Then
            ReDim Preserve tTLA.atStack(0 To tTLA.nMax + TLACHUNKSIZE - 1)
            tTLA.nMax += TLACHUNKSIZE
        End If
        tTLA.atStack(tTLA.nIdx) = tAsstLine
        tTLA.nIdx += 1
        Return True
    End Function

    ''' <summary>
    ''' AddPoint pushes a bar index onto the hull stack. It refuses, returning False, when
    ''' nAllocation = 1. Otherwise the stack grows by HULL_INCREMENT once nSP reaches nSize - 1.
    ''' Worked example: nSize 32 and nSP 31 give 64 slots, then the push to slot 31. The stack
    ''' holds slots 0 to nSP - 1, as ShiftHull and CDCalcTrendLine read it.
    ''' </summary>
    Private Function AddPoint(ByVal nAddeddum As Integer, ByRef tHullLine As EldeLin.tHULL) As Boolean
        If tHullLine.nAllocation = 1 Then
            Return False
        Else
            If tHullLine.nSP >= tHullLine.nSize - 1 Then
                ReDim Preserve tHullLine.anStack(0 To tHullLine.nSize + HULL_INCREMENT - 1)
                tHullLine.nSize += HULL_INCREMENT
            End If
            tHullLine.anStack(tHullLine.nSP) = nAddeddum
            tHullLine.nSP += 1
            Return True
        End If
    End Function

    ''' <summary>
    ''' CCW1 returns the sign of the 2D cross product of (fX1, fY1) and (fX2, fY2): 1 for a left
    ''' turn, -1 for a right turn, 0 for collinear vectors. Worked example: (1, 2) and (3, 4)
    ''' give 1 * 4 - 2 * 3 = -2, so it returns -1.
    ''' </summary>
    Private Function CCW1(ByVal fX1 As Single, ByVal fY1 As Single, ByVal fX2 As Single, ByVal fY2 As Single) As Integer
        Dim fZ As Single = fX1 * fY2 - fY1 * fX2
        If fZ > 0 Then
            Return 1
        ElseIf fZ < 0 Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns False only for an unallocated hull, with nSize &lt;= 0. Any nonzero nType is
    ''' reduced to 1 or -1 before use.
    ''' </summary>
    Private Function ShiftHull(ByVal nType As Integer, ByRef tHullLine As EldeLin.tHULL, ByVal anX() As Long, ByVal afY() As Single) As Boolean
        Dim nPoint3 As Integer
        Dim nPoint2 As Integer
        Dim nPoint1 As Integer
        Dim nTSP As Integer
        Dim anSA() As Integer ' Temp stack array

        If tHullLine.nSize <= 0 Then
            Return False
        Else
            nTSP = tHullLine.nSP
            anSA = tHullLine.anStack
            If nType > 0 Then
                nType = 1
            ElseIf nType < 0 Then
                nType = -1
            End If
            ' With fewer than three entries there is no turn to test, so the hull is left
            ' unchanged.
            If nTSP < 3 Then
                Return True
            Else
                nPoint1 = anSA(nTSP - 3)
                nPoint2 = anSA(nTSP - 2)
                nPoint3 = anSA(nTSP - 1)

                ' Points are dropped while nType times the turn is zero or negative, so
                ' collinear points are removed as well as turns in the wrong direction.
                While nTSP >= 3 AndAlso nType * CCW1((anX(nPoint2) - anX(nPoint1)), (afY(nPoint2) - afY(nPoint1)), (anX(nPoint3) - anX(nPoint2)), (afY(nPoint3) - afY(nPoint2))) <= 0
                    anSA(nTSP - 2) = nPoint3
                    anSA(nTSP - 1) = -1
                    nTSP -= 1
                    If nTSP > 2 Then
                        nPoint2 = nPoint1
                        nPoint1 = anSA(nTSP - 3)
                    End If
                End While
                tHullLine.nSP = nTSP
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' QuickHull walks the bars from nStart to nGoal and keeps a chord aimed at nGoal. Each bar
    ''' lying on the negative side of the chord, times nType, is pushed, and the chord is
    ''' re-aimed from that bar. bOK is True only when the walk completes. Callers must check bOK
    ''' and nSize.
    ''' </summary>
    Private Function QuickHull(ByVal nStart As Integer, ByVal nGoal As Integer, ByVal nType As Integer, ByVal anx() As Long, ByVal afy() As Single, ByRef bOK As Boolean) As EldeLin.tHULL
        'Initialize variables
        Dim tHullLine As EldeLin.tHULL = Nothing
        Dim num_count As Integer
        num_count = 0
        Dim fSlope As Single
        fSlope = 0.0!
        Dim intercept As Single
        intercept = 0.0!
        Dim fValue As Single
        fValue = 0.0!

        'Code
        If (anx(nGoal) = anx(nStart)) Then
            ' REVIEW: think we need to use number of candle width (not just yValue)
            ' from candle line to the point in consideration to decide which to delete
            GoTo zExit_error
        End If
        ' Worked example: a start at (10, 5) and a goal at (20, 8) give slope 0.3 and
        ' intercept 2.
        fSlope = (afy(nGoal) - afy(nStart)) / (anx(nGoal) - anx(nStart))
        intercept = afy(nStart) - fSlope * anx(nStart)
        AddPoint(nStart, tHullLine)

        num_count = nStart + 1
        While (num_count < nGoal)
            ' vertical distance of the point from the current line
            fValue = (afy(num_count) - fSlope * anx(num_count)) - intercept
            ' Bars on the chord or on the kept side are passed over without being pushed.
            If (fValue * nType) >= 0.0 Then
                num_count = num_count + 1
            Else
                If (Not AddPoint(num_count, tHullLine)) Then GoTo zExit_error
                ' The re-aimed chord would be vertical if this bar shares the goal's x value.
                If (anx(nGoal) = anx(num_count)) Then
                    ' REVIEW: think we need to use number of candle width (not just yValue)
                    ' from candle line to the point in consideration to decide which to delete
                    GoTo zExit_error
                End If
                fSlope = (afy(nGoal) - afy(num_count)) / (anx(nGoal) - anx(num_count))
                intercept = afy(num_count) - fSlope * anx(num_count)
                ShiftHull(nType, tHullLine, anx, afy)
                num_count = num_count + 1
            End If
        End While
        ' nGoal is pushed last, so on success the stack ends with the goal bar.
        AddPoint(nGoal, tHullLine)

        ShiftHull(nType, tHullLine, anx, afy)
        bOK = True
        Return tHullLine

' On any failure bOK is set to False, and the partly built hull is destroyed before being
' returned.
zExit_error:
        tHullLine.Destroy()
        bOK = False
        Return tHullLine
    End Function

    Private Function floatAbs(ByVal x As Single) As Single
        Return OSUtility.modUtility.TIIf(x < 0, -x, x)
    End Function

    ''' <summary>
    ''' Only the term is carried over. The clone holds no lines until Calculate runs on it.
    ''' </summary>
    Public Overrides Function Clone() As EldeLin.CCalculationsBase
        Dim strNativeInfo As String = String.Empty
        Try
            Dim newObj As EldeLin.CCalculationsBase = New CCalc_DPTrendLines
            newObj.Term = Me.mnTerm
            Clone = newObj
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Function



    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub



    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Function


    '<------------------------------------------------------------------->
    '< Property Id  : 25
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: UpdateOrder
    '< Return Type  : Integer
    '<------------------------------------------------------------------->

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                UpdateOrder = 3
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get

    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 26
    '< Array Id     : All
    '< Field Id     : None
    '< Property Name: DateData
    '< Return Type  : Date
    '<------------------------------------------------------------------->

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get

        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set

    End Property

    '<------------------------------------------------------------------->
    '< Property Id  : 27
    '< Array Id     : All
    '< Field Id     : None
    '< Method Name  : SetArrayDateData()
    '< Element Type : Date
    '<------------------------------------------------------------------->
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub


    '<------------------------------------------------------------------->
    '< Property Id  : 28
    '< Array Id     : All
    '< Field Id     : None
    '< Method Name  : ArrayDateData()
    '< Return Type  : array of Dates
    '<------------------------------------------------------------------->
    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim strNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
            ArrayDateData = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            Exit Function
        End Try
    End Function

    '<------------------------------------------------------------------->
    '< Property Id  : 29
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: StringValue()
    '< Return Type  : String
    '<------------------------------------------------------------------->

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
                StringValue = ""
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
                Exit Property
            End Try
        End Get

        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set

    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 30
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: BooleanValue
    '< Return Type  : Boolean
    '<------------------------------------------------------------------->

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean

        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set

    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 31
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: DateValue
    '< Return Type  : Date
    '<------------------------------------------------------------------->

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date

        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set

    End Property


    '<------------------------------------------------------------------->
    '< Property Id  : 32
    '< Array Id     : None
    '< Field Id     : None
    '< Property Name: DoubleValue
    '< Return Type  : Double
    '<------------------------------------------------------------------->

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double

        Get
            Dim strNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set

    End Property


    ''' <summary>
    ''' Dispose only drops the result arrays, so calling it twice does no harm. Any later read
    ''' of the lines fails until Calculate runs again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim strNativeInfo As String = String.Empty
        Try
            ' The references are dropped; no other cleanup is done.
            manIndexPeak = Nothing
            manIndexValley = Nothing
            matTrendLineUpper = Nothing
            matTrendLineLower = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), strNativeInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub


End Class
