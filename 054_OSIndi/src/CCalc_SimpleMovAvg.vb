' Exposes a simple moving average as a calculation object with two parameters (number of periods
' and price type) and one Single result array. Callers set the parameters through ParameterValue,
' then call Calculate with a data provider; Calculate picks a price series, recomputes from a few
' records before the requested start, and stores the result in mafMovAvg and its record count in
' mlNumRec. ArrayNumRec, ArraySingleData and SingleData read that shared state back, so they only
' return results after Calculate or SetArraySingleData has run. Integer, date, trendline, pivot,
' point-and-figure and typed-parameter members all raise a fixed error instead of returning data.
' Every getter wraps its body in the same filtered catch that logs the exception.
Imports System.Runtime.InteropServices
Imports EldeLin

<ComClass("6EC01EEA-042E-4036-97B4-C1C9349863B8", "2DEEDF5A-BDD1-4EC1-B9C3-3DE94135865F")> _
Public NotInheritable Class CCalc_SimpleMovAvg
    Inherits EldeLin.CCalculationsBase

    Implements IDisposable

    ''' <summary>
    ''' Averaging window length, set through ParameterValue(0) and read by Calculate and UniqueID;
    ''' it stays zero until a caller sets it, because ParameterValueDefault is never applied by this
    ''' class.
    ''' </summary>
    Private mnNumPeriods As Short
    ''' <summary>
    ''' Which price series Calculate averages, set through ParameterValue(1); values that match no
    ''' enuPrice case make Calculate use closing prices.
    ''' </summary>
    Private mnPriceType As enuPrice
    ''' <summary>
    ''' Record count of the data provider at the end of the last Calculate, reported by ArrayNumRec;
    ''' Dispose does not reset it.
    ''' </summary>
    Private mlNumRec As Integer
    ''' <summary>
    ''' Moving-average results, indexed by record; Nothing until Calculate or SetArraySingleData
    ''' fills it, and again after Dispose.
    ''' </summary>
    Private mafMovAvg() As Single       ' data
    ''' <summary>
    ''' Stored and returned as given; no member of this class interprets it.
    ''' </summary>
    Private mnTerm As enuTerm

    ' The name of the Calculation
    Public Overrides ReadOnly Property Name() As String
        Get
            Const sPROC As String = "Name"
            ' sNATIVE_ERRORS starts empty and is handed to the exception filter, then appended to
            ' the stack text passed to LogError.
            Dim sNATIVE_ERRORS As String = String.Empty

            ' The Catch uses a When filter, which runs before the stack unwinds, so
            ' Marshal.GetExceptionPointers can still describe the exception being thrown; the same
            ' pattern repeats in every member with a Try.
            Try

                ' Filter errors appropriately
                Name = "Simple Moving Average"

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                ' When the filter accepts and the exception is logged, the getter returns Nothing,
                ' because no value was assigned to the property name.
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The unique name of the Calculation
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Const sPROC As String = "UniqueID"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                UniqueID = Name & " (" & mnNumPeriods & ")"

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The Term
    Public Overrides Property Term() As enuTerm
        Get
            Const sPROC As String = "Term"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' Returns the value last stored by the setter, or the enum's zero value if the setter
            ' was never called.
            Try

                Term = mnTerm

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As enuTerm)
            ' The setter has no Try, so any exception here reaches the caller unlogged.
            mnTerm = Value
        End Set
    End Property

    ' The number of parameters
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Const sPROC As String = "NumParameters"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' The count 2 matches the indexes 0 and 1 accepted by ParameterName, ParameterValue
            ' and ParameterValueDefault.
            Try

                ' Filter errors appropriately
                NumParameters = 2

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The name of a parameter
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Const sPROC As String = "ParameterName"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try


                ' Filter errors appropriately
                Select Case nIndex

                    ' Number of Periods
                    Case 0
                        ' Index 0 is the window length held in mnNumPeriods.
                        ParameterName = "Number of Periods"

                    ' Price Type
                    Case 1
                        ' Index 1 is the price series held in mnPriceType.
                        ParameterName = "Price Type"

                    Case Else
                        ' This throw is inside the Try, so it passes through the exception filter;
                        ' if it is logged there, the caller gets Nothing instead of the exception.
                        Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterName()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The value of a parameter
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Const sPROC As String = "ParameterValue"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                Select Case nIndex

                    ' The Short period count widens to Single without loss.
                    Case 0
                        ' Number of Periods
                        ParameterValue = mnNumPeriods

                    ' The enum value is returned as its numeric Single form, which the setter
                    ' converts back with CInt.
                    Case 1
                        ' Price Type
                        ParameterValue = mnPriceType

                    Case Else
                        ' As in the other getters, an out-of-range index is logged through the
                        ' filter rather than necessarily reaching the caller, and the result is
                        ' then 0.
                        Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValue()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal fValue As Single)

            ' Unlike the getter, the setter has no Try, so conversion errors and bad indexes go
            ' straight to the caller.
            Select Case nIndex

                ' CShort rounds to the nearest whole number with ties to even, so 14.5 stores 14
                ' and 15.5 stores 16; a value outside -32768 to 32767 throws OverflowException.
                Case 0
                    ' Number of Periods
                    mnNumPeriods = CShort(fValue)

                ' No range check is made on the converted value; a number that matches no enuPrice
                ' case is stored anyway and makes Calculate fall back to closing prices.
                Case 1
                    ' Price Type
                    mnPriceType = CType(CInt(fValue), enuPrice)

                Case Else
                    ' Any index other than 0 or 1 is rejected here before any field changes.
                    Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValue()")

            End Select

        End Set
    End Property


    ' The default value of a parameter
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Const sPROC As String = "ParameterValueDefault"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                Select Case nIndex

                    ' A default of 14 periods; callers must copy these defaults through
                    ' ParameterValue themselves, since nothing in this class does.
                    Case 0
                        ' Number of Periods
                        ParameterValueDefault = 14

                    ' The default price series is the close, the same one Calculate uses for
                    ' unmatched price types.
                    Case 1
                        ' Price Type
                        ParameterValueDefault = enuPrice.enuClose

                    Case Else
                        Throw New ArgumentOutOfRangeException("nIndex", nIndex, "Invalid argument value to ParameterValueDefault()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The number of arrays
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Const sPROC As String = "NumArrays"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' One result array, so index 0 is the only value accepted by ArrayName, ArrayType,
            ' ArrayNumRec and the Single data members.
            Try

                ' Filter errors appropriately
                NumArrays = 1

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The name of an array
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Const sPROC As String = "ArrayName"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try


                ' Filter errors appropriately
                Select Case nArrayIndex

                    ' The array name equals the calculation Name, so both read the same in any
                    ' list built from them.
                    Case 0
                        ' Moving Average
                        ArrayName = "Simple Moving Average"

                    Case Else
                        Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' The type of an array
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Const sPROC As String = "ArrayType"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try


            ' Filter errors appropriately
            Select Case nArrayIndex
                ' The single result array holds Single values, which tells callers to use
                ' ArraySingleData and SingleData rather than the integer or date members.
                Case 0
                    ' Moving Average
                    Return enumCalculationArrayType.cat_Single
                Case Else
                    ' If this exception is logged by the filter, the function returns the enum's
                    ' zero value.
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' The number of records in an array
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Const sPROC As String = "ArrayNumRec"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                Select Case nArrayIndex

                    ' Reports the provider's record count from the last Calculate, not the length
                    ' of mafMovAvg, so after SetArraySingleData the two can differ; it is zero
                    ' before the first Calculate.
                    Case 0
                        ' Moving Average
                        ArrayNumRec = mlNumRec

                    Case Else
                        Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' An entire array of floating point data
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Const sPROC As String = "ArraySingleData"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try

            ' Filter errors appropriately
            Select Case nArrayIndex

                Case 0
                    ' Moving Average
                    If mafMovAvg Is Nothing Then
                        ' Nothing is returned before the first Calculate or SetArraySingleData and
                        ' after Dispose.
                        Return Nothing
                    Else
                        ' A copy is returned so a caller editing the result cannot change the
                        ' stored averages; each call therefore allocates a new array of the full
                        ' length.
                        Return CType(mafMovAvg.Clone(), Single())
                    End If

                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

            End Select

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' An entire array of floating point data
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Const sPROC As String = "SetArraySingleData"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try


            ' Filter errors appropriately
            Select Case nArrayIndex

                ' The incoming array is copied, so later changes by the caller do not reach
                ' mafMovAvg; a Nothing argument makes Clone throw inside the Try, leaving the
                ' stored array unchanged. Although afData is ByRef, it is only read.
                Case 0
                    ' Moving Average
                    mafMovAvg = CType(afData.Clone(), Single())

                Case Else
                    ' An invalid index leaves mafMovAvg untouched.
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

            End Select

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' An individual floating point data value in an array
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Const sPROC As String = "SingleData"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                Select Case nArrayIndex

                    ' Indexes the stored array directly with no bounds check; a record outside the
                    ' array, or a call before any data exists, throws inside the Try and is
                    ' handled by the filter.
                    Case 0
                        ' Moving Average
                        SingleData = mafMovAvg(lRec)

                    Case Else
                        Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

                End Select

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As Single)

            Select Case nArrayIndex

                ' Writes straight into the stored array, so the change is visible to later
                ' SingleData reads and ArraySingleData copies; with no Try, an out-of-range record
                ' or a Nothing array throws to the caller.
                Case 0
                    ' Moving Average
                    mafMovAvg(lRec) = Value

                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")

            End Select

        End Set
    End Property

    ' An entire array of integer data
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Const sPROC As String = "ArrayIntegerData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' Err.Raise always throws, so the Catch runs; when the filter accepts, the error is logged
        ' and the function returns Nothing.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)
            ' Never reached, since Err.Raise on the line before always throws.
            Return Nothing

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' An entire array of integer data
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Const sPROC As String = "SetArrayIntegerData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' The ByRef argument is left as passed, because the raise happens before any use of it.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' An individual integer data value in an array
    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Const sPROC As String = "IntegerData"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' If the raised error is logged, the getter returns 0.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As Integer)
            ' The setter has no Try, so this raised error always reaches the caller.
            Err.Raise(-2147467263)
        End Set
    End Property

    ' An individual trendline in the chart
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Const sPROC As String = "TrendLineData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' If the raised error is logged, the function returns the default value of tTrendLine.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' An individual Trendline value
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Const sPROC As String = "SetTrendLineData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' nData is ByRef but is neither read nor changed, since the raise comes first.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' An individual trendline element in the chart
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Const sPROC As String = "TrendLineDataByRecord"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' Same fixed raise as the other trendline members; the default tTrendLine is returned
            ' if it is logged.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' Recalculate the Moving Average
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        Const sPROC As String = "Calculate"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try

            ' A new library object is created on every Calculate; no state from one call is
            ' carried in it to the next.
            Dim o As New CIndicatorLib
            Dim afPrice() As Single

            ' Get earlier First record
            nStartRec = nStartRec - mnNumPeriods + 1
            ' Steps back by one window less one record so the first recomputed average has a full
            ' window of inputs; e.g. start 100 with 14 periods gives 100 - 14 + 1 = 87, while
            ' start 5 gives -8, clamped to 0.
            If nStartRec < 0 Then nStartRec = 0
            ' With no stored results yet, the whole series is computed from record 0, since there
            ' are no earlier averages to keep.
            If mafMovAvg Is Nothing Then nStartRec = 0

            ' Each case casts oDP to CNSDPBase; a provider of any other type throws
            ' InvalidCastException inside the Try, leaving mafMovAvg and mlNumRec unchanged.
            Select Case mnPriceType

                Case enuPrice.enuOpen
                    afPrice = CType(oDP, CNSDPBase).ArrOpen()

                Case enuPrice.enuHigh
                    afPrice = CType(oDP, CNSDPBase).ArrHigh()

                Case enuPrice.enuLow
                    afPrice = CType(oDP, CNSDPBase).ArrLow()

                Case enuPrice.enuClose
                    afPrice = CType(oDP, CNSDPBase).ArrClose()

                Case enuPrice.enuVolume
                    afPrice = CType(oDP, CNSDPBase).ArrVolume()

                Case enuPrice.enuOpenInterest
                    ' The open-interest series is used when mnPriceType asks for it.
                    afPrice = CType(oDP, CNSDPBase).ArrOpenInt

                Case Else
                    ' Any price type not listed above, including values stored unchecked by the
                    ' ParameterValue setter, averages closing prices.
                    afPrice = CType(oDP, CNSDPBase).ArrClose()

            End Select

            ' The count is every record from the adjusted start to the end; e.g. 200 records with
            ' start 87 recomputes 200 - 87 = 113 records. mafMovAvg is passed as the result array
            ' that ArraySingleData and SingleData later read.
            o.indSimpleMovAvg(nStartRec, CType(oDP, CNSDPBase).NumRec - nStartRec, _
                 afPrice, mnNumPeriods, mafMovAvg)
            ' Set only after the library call returns, so if that call throws, ArrayNumRec keeps
            ' reporting the count from the previous run.
            mlNumRec = CType(oDP, CNSDPBase).NumRec

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' Create an exact copy of this Calculation Clone
    Public Overrides Function Clone() As CCalculationsBase
        Const sPROC As String = "Clone"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try

            ' The copy starts with its own empty result state, so it needs its own Calculate
            ' before its arrays hold data.
            Dim oMov As CCalculationsBase = New CCalc_SimpleMovAvg

            ' Term and both parameters are the only state copied; mafMovAvg and mlNumRec are not.
            oMov.Term = mnTerm
            ' Going through ParameterValue sends the period count through Single and back through
            ' CShort, which keeps whole numbers unchanged.
            oMov.ParameterValue(0) = ParameterValue(0)
            oMov.ParameterValue(1) = ParameterValue(1)

            ' If any step above throws and the filter logs it, Clone returns Nothing instead of a
            ' partial copy.
            Return oMov

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' Get the Point & Figure style data for this indicator
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As EldeLin.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As EldeLin.CPNFBox, _
         ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Const sPROC As String = "PointAndFigureData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' All ByRef arguments are left as passed, because the raise comes before any of them is
        ' touched.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' Get the Wilder's Pivots for the specified price record
    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, _
            ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, _
            ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Const sPROC As String = "WildersPivotData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' If the raised error is logged, the function returns False and every ByRef argument is
        ' left as passed.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)
        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' The order in which this Calculation should be updated relative to other Calculations
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Const sPROC As String = "UpdateOrder"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' A fixed rank returned to callers that order calculations for updating; this
                ' class does not use the value itself.
                UpdateOrder = 7

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
    End Property

    ' An individual datetime data value in an array
    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Const sPROC As String = "DateData"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' If the raised error is logged, the getter returns the default Date value.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal dDate As Date)
            ' With no Try, this setter's raise always reaches the caller.
            Err.Raise(-2147467263)
        End Set
    End Property

    ' An entire array of datetime data
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Const sPROC As String = "SetArrayDateData"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' adData is left as passed; nothing is stored.
        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

    ' An entire array of datetime data
    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Const sPROC As String = "ArrayDateData"
        Dim sNATIVE_ERRORS As String = String.Empty

        Try

            ' Filter errors appropriately
            Err.Raise(-2147467263)
            ' Never reached, since Err.Raise always throws; a logged error still ends with Nothing
            ' as the result.
            Return Nothing

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Function

    ' The value of a String parameter
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Const sPROC As String = "StringValue"
            Dim sNATIVE_ERRORS As String = String.Empty

            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)
                ' Never reached for the same reason; if the error is logged, the getter returns
                ' Nothing rather than this empty string.
                Return ""

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As String)
            ' As with the other typed-parameter setters, the raise is not wrapped and reaches the
            ' caller.
            Err.Raise(-2147467263)
        End Set
    End Property

    ' The value of a Boolean parameter
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Const sPROC As String = "BooleanValue"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' If the raised error is logged, the getter returns False.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(-2147467263)
        End Set
    End Property

    ' The value of a Datetime parameter
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Const sPROC As String = "DateValue"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' If the raised error is logged, the getter returns the default Date value.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As Date)
            Err.Raise(-2147467263)
        End Set
    End Property

    ' The value of a Double parameter
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Const sPROC As String = "DoubleValue"
            Dim sNATIVE_ERRORS As String = String.Empty

            ' If the raised error is logged, the getter returns 0.
            Try

                ' Filter errors appropriately
                Err.Raise(-2147467263)

            Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
                modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
            End Try

        End Get
        Set(ByVal Value As Double)
            ' The raise reaches the caller directly, since the setter has no Try.
            Err.Raise(-2147467263)
        End Set
    End Property

    ' Called in place of the Class_Terminate event to simulate it.
    Public Shadows Sub Dispose() Implements IDisposable.Dispose
        Const sPROC As String = "Dispose"
        Dim sNATIVE_ERRORS As String = String.Empty

        ' Shadows hides any base-class Dispose, so only calls made through this class or
        ' IDisposable reach this method.
        Try

            ' Only the result array is released; mlNumRec and the parameters keep their values, so
            ' ArrayNumRec can report records while ArraySingleData returns Nothing until the next
            ' Calculate.
            mafMovAvg = Nothing

        Catch eX As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNATIVE_ERRORS)
            modOTError.LogError(eX, Err.Number, Err.Description, eX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNATIVE_ERRORS, False)
        End Try

    End Sub

End Class
