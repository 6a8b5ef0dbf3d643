' Builds point-and-figure columns and boxes from a data provider's price records and exposes them
' through COM as a calculation that the host drives via the base-class members. Calculate hands
' off to CalculatePNF, which chooses a high/low, close or typical price series. It then either
' resumes from the box that covers the start record or seeds a first column, and walks the
' records: it extends the current column with ScanForNextBox, or opens a reversed column once the
' opposite move reaches the reversal count. Box prices come from GetBoxByNumber and GetBoxByPrice,
' which place box n at A times n squared times the resized multiplier, so box height grows with
' price. Results stay in the class's growable arrays between calls and leave through
' PointAndFigureData; parameters must be set through ParameterValue before Calculate, and most of
' the generic data members only raise a fixed error number.
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' The two GUIDs register the class for COM. The class is sealed, and its overrides of the
''' calculation base form the whole surface the host calls.
''' </summary>
<ComClass("CC9A28D5-69B9-4BB3-9028-8BAA16D0BDD7", "D3D9849B-94A9-4A0D-BD83-A98F59CBC973")> _
Public NotInheritable Class CCalc_PointAndFigure
    Inherits EldeLin.CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Slot indexes into the two-element arrays mafData and CPNFColumn.anBox. CalculatePNF also
    ''' indexes those same arrays by direction value, so the slot it reads follows the current trend
    ''' direction.
    ''' </summary>
    Private Const mnHIGH As Integer = 1
    Private Const mnLOW As Integer = 0
    Private Const mnPRECISION As Integer = 2

    ''' <summary>
    ''' Positional parameter indexes used by ParameterName, ParameterValue and
    ''' ParameterValueDefault. The last member is not a parameter: its value, 4, is the count
    ''' returned by NumParameters.
    ''' </summary>
    Public Enum enuPNFParam
        enuPriceType
        enuBoxMultiplier
        enuReversal
        enuNumBarsToRun
        enuNumParameters
    End Enum

    ''' <summary>
    ''' enuMin and enuMax alias the lowest and highest real choices, so enuMin shares value 1 with
    ''' enuHighLow. CalculatePNF's Case enuMin is therefore the high-low branch.
    ''' </summary>
    Public Enum enuPriceType
        enuMin = 1
        enuHighLow = 1
        enuClose = 2
        enuTypical = 3
        enuMax = 3
    End Enum

    ''' <summary>
    ''' Scale constant in the box-price curve: box n costs A * n * n * multiplier. With multiplier
    ''' 1, box 38 sits at 0.007 * 1444 = 10.108.
    ''' </summary>
    Private Const A As Single = 7 / 1000

    ''' <summary>
    ''' Parameter state, written through ParameterValue or NumBarsToRun and read at every Calculate.
    ''' Clone copies these four values and nothing else.
    ''' </summary>
    Private mnPriceType As enuPriceType
    Private mfBoxMultiplier As Single
    Private mnReversal As Integer
    Private mnNumBarsToRun As Integer

    ''' <summary>
    ''' matColumns and matBoxes are capacity buffers grown by AllocColumns and AllocBoxes.
    ''' mnNumColumns and mnNumBoxes count the valid entries, and the end of CalculatePNF trims each
    ''' array so that its length equals its count.
    ''' </summary>
    Private matColumns() As CPNFColumn = {}
    Private mnNumColumns As Integer
    Private matBoxes() As CPNFBox = {}
    Private mnNumBoxes As Integer
    ''' <summary>
    ''' Jagged pair of price series, one per slot (mnHIGH and mnLOW). Both slots point at the same
    ''' array for the close and typical price types.
    ''' </summary>
    Private mafData(1)() As Single

    ''' <summary>
    ''' Upper bound on the magnitude of a box number in ScanForNextBox, and on the running box index
    ''' in CalculatePNF's loop.
    ''' </summary>
    Const MAX_BOXES As Integer = 100000

    ''' <summary>
    ''' Each member wraps its body in Try with a When filter. The exception is caught only if
    ''' FilterNativeException accepts it, and sNativeStack, passed to the filter, is then appended
    ''' to the logged text. If the filter accepts and a getter logs, the getter ends without Return
    ''' and yields its type's default value.
    ''' </summary>
    Overrides ReadOnly Property Name() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                'human readable name
                Return "Point & Figure"

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property


    ''' <summary>
    ''' The ID combines the name, the price type as an integer, the box multiplier and the reversal.
    ''' NumBarsToRun is not part of it, so two instances that differ only in bars to run produce the
    ''' same ID.
    ''' </summary>
    Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sNativeStack As String = String.Empty

            Try
                'combination of name and parameters that specifically identifies this
                ' indicator. This ID will be used to identify line and macro charts
                ' that use this calc. Thus each set of params should map to a respective
                ' macro chart.
                Return String.Format("{0} ({1},{2},{3}", Name, CInt(mnPriceType), mfBoxMultiplier, mnReversal)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Returns enuNumParameters, which is 4 because the enum counts up from 0. Clone uses this
    ''' count to copy every parameter.
    ''' </summary>
    Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Return enuPNFParam.enuNumParameters

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property


    '
    'Parameters
    '
    Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                'returns an array of parameter
                ' names for sharcs client use
                'index parameter allows to select a
                ' particular param (as opposed to the
                ' full array)
                Select Case nIndex
                    ' Indexes follow enuPNFParam; the strings are display labels for the host.
                    Case enuPNFParam.enuPriceType
                        Return "Price Type: High-Low, Close, Typical"
                    Case enuPNFParam.enuBoxMultiplier
                        Return "Box Size Multiplier"
                    Case enuPNFParam.enuReversal
                        Return "Reversal amount (boxes)"
                    Case enuPNFParam.enuNumBarsToRun
                        Return "Number of Bars to Run"
                    ' Any index outside 0 to 3 raises the same fixed error number used throughout
                    ' this class.
                    Case Else
                        Err.Raise(-2147467263)
                        Return Nothing
                End Select

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Values cross this property as Single, so integer parameters are widened on Get and converted
    ''' back with CInt on Set. The Set part has no Try, so its errors reach the caller unlogged.
    ''' </summary>
    Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty

            Try

                'Get the parameter value for the
                ' given index.
                'Note: This param is an Variant, but is used
                ' exactly as an Integer would be used...it is only
                ' because sharc doesn't support enum lists that
                ' it is used this way
                Select Case nIndex
                    Case enuPNFParam.enuPriceType
                        Return mnPriceType
                    Case enuPNFParam.enuBoxMultiplier
                        Return mfBoxMultiplier
                    Case enuPNFParam.enuReversal
                        Return mnReversal
                    Case enuPNFParam.enuNumBarsToRun
                        Return mnNumBarsToRun
                    Case Else
                        Err.Raise(-2147467263)
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

        Set(ByVal fValue As Single)
            'Note: This param is an Variant, but is used
            ' exactly as an Integer would be used...it is only
            ' because sharc doesn't support enum lists that
            ' it is used this way
            Select Case nIndex
                Case enuPNFParam.enuPriceType
                    ' CInt rounds to the nearest integer, with ties going to even, so 2.5 becomes
                    ' 2 and 3.5 becomes 4. A value outside enuMin to enuMax is stored as given;
                    ' CalculatePNF's Select then matches no case and leaves mafData as it was.
                    mnPriceType = CInt(fValue)
                Case enuPNFParam.enuBoxMultiplier
                    mfBoxMultiplier = fValue
                Case enuPNFParam.enuReversal
                    mnReversal = CInt(fValue)
                Case enuPNFParam.enuNumBarsToRun
                    mnNumBarsToRun = CInt(fValue)
                Case Else
                    Err.Raise(-2147467263)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Defaults: close price type (2), multiplier 1, reversal of 3 boxes, and -1 bars to run.
    ''' </summary>
    Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty

            Try

                'returns a specified element of default values
                ' (allows sharc to gather defaults so formula
                ' is in one place (here))
                Select Case nIndex
                    Case enuPNFParam.enuPriceType
                        Return 2
                    Case enuPNFParam.enuBoxMultiplier
                        Return 1
                    Case enuPNFParam.enuReversal
                        Return 3
                    Case enuPNFParam.enuNumBarsToRun
                        ' CalculatePNF trims the start only when mnNumBarsToRun is greater than
                        ' zero, so -1 means every record from the start record on.
                        Return -1
                    Case Else
                        Err.Raise(-2147467263)
                End Select

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Hands the caller the member arrays themselves rather than copies. Arrays are references in
    ''' VB, so the caller sees the buffers that the next Calculate rewrites. The counts, not the
    ''' array lengths, give the number of valid entries, although the two agree after a successful
    ''' CalculatePNF.
    ''' </summary>
    Overloads Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, _
                                               ByRef nNumColumns As Integer, _
                                               ByRef atBoxes() As CPNFBox, _
                                               ByRef nNumBoxes As Integer, _
                                               ByRef afData()() As Single)

        Dim sNativeStack As String = String.Empty

        Try

            atColumns = matColumns
            nNumColumns = mnNumColumns
            atBoxes = matBoxes
            nNumBoxes = mnNumBoxes
            afData = mafData

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Always raises the fixed error number. If the filter accepts it, the function ends without
    ''' Return and yields False.
    ''' </summary>
    Overrides Function WildersPivotData(ByVal nRec As Integer, _
                               ByRef nPivotType As Integer, _
                               ByRef fNewPivot As Single, _
                               ByRef nNewPivotBar As Integer, _
                               ByRef anLowBar() As Integer, _
                               ByRef afLowPivot() As Single, _
                               ByRef anHighBar() As Integer, _
                               ByRef afHighPivot() As Single, _
                               ByRef bSignalOK As Boolean) As Boolean

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Only array 0 exists (see NumArrays), and it holds Single values; any other index throws
    ''' ArgumentOutOfRangeException into the filtered catch.
    ''' </summary>
    Overrides Function ArrayType(ByVal nArrayIndex As Integer) As EldeLin.CCalculationsBase.enumCalculationArrayType

        Dim sNativeStack As String = String.Empty

        Try

            Select Case nArrayIndex
                Case 0
                    Return enumCalculationArrayType.cat_Single
                Case Else
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Runs from nStartRec to the provider's record count, with a new CIndicatorLib on each call.
    ''' CalculatePNF's Boolean result is discarded here, so a failed run leaves the arrays in
    ''' whatever state CalculatePNF left them.
    ''' </summary>
    Overrides Sub Calculate(ByVal oDP As EldeLin.COTDPBase, ByVal nStartRec As Integer)

        Dim sNativeStack As String = String.Empty

        Try

            CalculatePNF(nStartRec, oDP.NumRec, oDP, New CIndicatorLib)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Produces a new instance carrying the same parameters but none of the computed columns, boxes
    ''' or price series. The copy must run Calculate itself before PointAndFigureData returns
    ''' anything.
    ''' </summary>
    Overrides Function Clone() As EldeLin.CCalculationsBase

        Dim sNativeStack As String = String.Empty

        Try

            Dim oNewCalc As EldeLin.CCalculationsBase
            Dim i As Integer

            oNewCalc = New CCalc_PointAndFigure

            ' Copies through ParameterValue, so every value passes through the Single round trip
            ' and the CInt conversions in the setter.
            For i = 0 To oNewCalc.NumParameters - 1
                oNewCalc.ParameterValue(i) = Me.ParameterValue(i)
            Next

            Return oNewCalc
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Return 6

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    '
    'DateData
    '
    Overrides Property DateData(ByVal nArrayIndex As Short, _
                                ByVal lRec As Integer) As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try

                ' The date, single, integer, trend-line and value members below all raise this
                ' same error number and hold no data of their own.
                Err.Raise(-2147467263)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(-2147467263)
        End Set
    End Property

    Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, _
                                           ByRef adData() As Date)
        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)
            Return Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    '
    'Term
    '
    Overrides Property Term() As EldeLin.enuTerm
        Get
            ' Get has an empty Try and so returns the enum's default value; Set discards its
            ' argument.
            Dim sNativeStack As String = String.Empty

            Try

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As EldeLin.enuTerm)

        End Set

    End Property

    ''' <summary>
    ''' One output array, so ArrayType and ArrayName accept only index 0.
    ''' </summary>
    Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Return 1

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The index-0 name pairs with the single array reported by NumArrays.
    ''' </summary>
    Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Select Case nArrayIndex
                    Case 0
                        Return "P&F Data"

                    Case Else
                        Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayName()")
                End Select

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Raises the fixed error number, so record counts have to come from PointAndFigureData's
    ''' nNumBoxes and nNumColumns instead.
    ''' </summary>
    Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    '
    'SingleData
    '
    Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)
            Return Nothing

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, _
                                           ByRef afData() As Single)

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Overrides Property SingleData(ByVal nArrayIndex As Short, _
                                  ByVal lRec As Integer) As Single
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Err.Raise(-2147467263)
        End Set

    End Property

    '
    'IntegerData
    '
    Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)
            Return Nothing

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, _
                                      ByRef anData() As Integer)

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    Overrides Property IntegerData(ByVal nArrayIndex As Short, _
                                   ByVal lRec As Integer) As Integer
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal fData As Integer)
            Err.Raise(-2147467263)
        End Set

    End Property

    '
    'TrendLineData
    '
    Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As EldeLin.tTrendLine

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, _
                                   ByVal lTrendLineRec As Integer, _
                                   ByRef nData As EldeLin.tTrendLine)

        Dim sNativeStack As String = String.Empty

        Try

            Err.Raise(-2147467263)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, _
                                                      ByVal lRec As Integer) As EldeLin.tTrendLine
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    '
    'StringValue - This is a value but it is not a param
    '   like the other properties, it is simply a return
    '   value for code viewing purposes
    '
    Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)
                Return Nothing
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal Value As String)
            Err.Raise(-2147467263)

        End Set

    End Property

    '
    'BooleanValue - This is a boolean value but it is not a param
    '   like the other properties, it is simply a return
    '   value for code viewing purposes
    '
    Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(-2147467263)

        End Set
    End Property

    '
    'Date Value - This is a date value but it is not a param
    '   like the other properties, it is simply a return
    '   value for code viewing purposes
    '
    Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

        Set(ByVal dDate As Date)
            Err.Raise(-2147467263)
        End Set

    End Property

    '
    'Double Value - This is a double value but it is not a param
    '   like the other properties, it is simply a return
    '   value for code viewing purposes
    '
    Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Err.Raise(-2147467263)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(-2147467263)
        End Set

    End Property

    ''' <summary>
    ''' With fA greater than 0 and fC less than 0, this returns the positive root sqrt(-fC / fA).
    ''' For fA = 0.007 and fC = -10 it gives sqrt(0.07) / 0.007, about 37.796.
    ''' </summary>
    Private Shared Function QuadraticFormula(ByVal fA As Single, ByVal fC As Single) As Single
        'i.e. solve the equation Ax^2+C = 0 for x.

        Return (Math.Sqrt(-fA * fC) / fA)

    End Function


    'Returns false if error
    Private Function CalculatePNF(ByVal nStartRec As Integer, ByVal nNumRec As Integer, ByVal oDP As EldeLin.CNSDPBase, ByVal oIndicatorLib As EldeLin.CIndicatorLibBase) As Boolean

        ' Builds or extends the chart. nCol is the current column, nCurBox the extreme box number
        ' of that column in its direction, nBoxIndex the next free slot in matBoxes, and
        ' nCurBoxCol the 1-based position of the next box within its column. It returns False when
        ' there are too few records, when typical price fails, when no box covers a resume start,
        ' or when the box cap is hit.
        Dim nCol As Integer
        Dim nPrevCol As Integer

        Dim nCurPrice As Integer

        Dim fDir As Single
        Dim enuNewDir As EldeLin.enuDirection
        Dim enuCurDir As EldeLin.enuDirection
        Dim nBox As Integer
        Dim nCurBoxCol As Integer
        Dim nLastBoxPrice As Integer
        Dim fResizedBoxMult As Single
        Dim fBoxPrice As Single
        Dim i As Integer
        Dim nCurBox As Integer
        Dim nBoxIndex As Integer
        Dim fData() As Single

        ' Resized once per run; every box price below uses this value and never the raw
        ' mfBoxMultiplier.
        fResizedBoxMult = ResizeMultiplier(mfBoxMultiplier, oDP)

        'Sanity check
        If oDP.NumRec - nStartRec < 2 Then Return False

        ' Example: with 500 records, start 0 and 100 bars to run, the run starts at record 400.
        ' That start is greater than 0, so if boxes already exist the run resumes from them rather
        ' than starting fresh.
        If mnNumBarsToRun > 0 Then
            If nNumRec - nStartRec > mnNumBarsToRun Then
                nStartRec = nNumRec - mnNumBarsToRun
            End If
        End If

        'Array values to use (this will become a param, i.e. HL/Close, Close/Close, HL/HL)
        Select Case mnPriceType
            ' Close and typical feed one series into both slots, so continuation and reversal
            ' compare against the same price. High-low lets up moves read one series and down
            ' moves read the other.
            Case enuPriceType.enuClose
                '
                'Close / Close
                '
                mafData(mnHIGH) = oDP.ArrClose
                mafData(mnLOW) = oDP.ArrClose
            Case enuPriceType.enuTypical
                '
                'Typical Price / Typical Price
                '
                If Not oIndicatorLib.indTypicalPrice(nStartRec, nNumRec, _
                                                     oDP.ArrHigh, oDP.ArrLow, oDP.ArrClose, _
                                                     fData) _
                Then Return False
                ' indTypicalPrice fills fData over the run's range; both slots then reference that
                ' single array.
                mafData(mnHIGH) = fData
                mafData(mnLOW) = mafData(mnHIGH)
            Case enuPriceType.enuMin
                '
                'HighLow / High-Lows
                '
                mafData(mnHIGH) = oDP.ArrHigh
                mafData(mnLOW) = oDP.ArrLow
        End Select

        ' Resuming requires existing boxes and a start after record 0. A start of 0 always
        ' rebuilds from scratch, even when boxes exist.
        If nStartRec > 0 And mnNumBoxes > 0 Then
            '
            'Preserve any existing PNF to provide
            'continuity when updating charts that are updated in real time
            '
            nBoxIndex = DataIndexToBoxIndex(nStartRec, -1, mnNumBoxes - 1)
            If nBoxIndex < 0 Then Return False
            With matBoxes(nBoxIndex)
                enuCurDir = .nDirection
                nCol = .nColumn
                nCurBox = .nBox
                ' Plus one because the found box already occupies its position in the column, so
                ' the next added box takes the following position.
                nCurBoxCol = .nBoxColIndex + 1
                fBoxPrice = .fBoxPrice
            End With
            ' New boxes go right after the resumed box. Stale boxes past it are overwritten, or
            ' dropped by the final trim.
            nBoxIndex += 1
        Else
            '
            'Start off a new PNF
            '
            fBoxPrice = GetBoxByPrice(fResizedBoxMult, mafData(mnHIGH)(nStartRec), nBox)
            ' The first direction is up only when the next close is strictly higher; an equal
            ' close starts the chart downward. This reads record nStartRec + 1, which the
            ' record-count check above relies on existing.
            enuCurDir = DirectCast(IIf(oDP.Close(nStartRec) < oDP.Close(nStartRec + 1), enuDirection.enuDirectionUp, enuDirection.enuDirectionDown), enuDirection)
            ' Column 0 opens with both ends on the seed box. anBox is indexed by direction from
            ' here on, so anBox(enuCurDir) always holds the column's advancing end.
            AllocColumns(1)
            matColumns(0).nDirection = enuCurDir
            matColumns(0).anBox(mnLOW) = nBox
            matColumns(0).anBox(mnHIGH) = nBox
            matColumns(0).anBox(enuCurDir) = nBox
            matColumns(0).nPriceIndex = nStartRec
            nCurBox = nBox
            ' nBoxIndex is still 0 on a fresh start, so the column's first box is slot 0 and the
            ' counter moves to 1.
            matColumns(0).nFirstBoxIndex = nBoxIndex
            nBoxIndex += 1
            nCol = 0
            AllocBoxes(1)
            matBoxes(0).nBox = nBox
            matBoxes(0).nColumn = 0
            matBoxes(0).nDirection = enuCurDir
            matBoxes(0).nPriceIndex = nStartRec
            matBoxes(0).nBoxColIndex = 1
            matBoxes(0).fBoxPrice = fBoxPrice
            ' The seed box is position 1 in its column, so the next box added to column 0 is
            ' position 2.
            nCurBoxCol = 2
        End If

        ' Each record either extends the current column, reverses it, or adds nothing. When the
        ' loop runs, nCurPrice ends at nNumRec, one past the last record, and the closing steps
        ' below use that value.
        For nCurPrice = nStartRec + 1 To nNumRec - 1
            ' Direction is reread from the column each pass, because a reversal on the previous
            ' record changed which column is current.
            enuCurDir = matColumns(nCol).nDirection
            enuNewDir = ReverseDirection(enuCurDir)
            fDir = DirectCast(IIf(enuCurDir = enuDirection.enuDirectionUp, 1.0F, -1.0F), Single)
            ' When the box index exceeds MAX_BOXES, all columns and boxes are discarded and the
            ' counts are zeroed, so PointAndFigureData then returns empty results.
            If Math.Abs(nBoxIndex) > MAX_BOXES Then
                '
                'Prevent a crash due to a potentially zillion loops between boxes
                '
                ReDim matColumns(-1)
                ReDim matBoxes(-1)
                mnNumColumns = 0
                mnNumBoxes = 0
                Return False
            End If

            'scan for next box in current direction
            nBox = ScanForNextBox(enuCurDir, nCurBox, fResizedBoxMult, mafData(enuCurDir)(nCurPrice))
            If nBox <> nCurBox Then
                'Ok add a bunch of boxes
                nCurBox = nBox
                matColumns(nCol).anBox(enuCurDir) = nBox
                ' Adds one box per step from the last stored box to the new extreme. Moving up
                ' from box 38 to 40 adds boxes 39 and 40, both stamped with this record.
                For i = matBoxes(nBoxIndex - 1).nBox + CInt(fDir) To nBox Step CInt(fDir)
                    AllocBoxes(nBoxIndex + 1)
                    ' GetNextBox gets i minus one step, so it returns the price of box i itself.
                    ' nLastBoxPrice only receives the box number GetNextBox computes and is not
                    ' read again.
                    fBoxPrice = GetNextBox(enuCurDir, fResizedBoxMult, _
                                           i - CInt(fDir), nLastBoxPrice)
                    matBoxes(nBoxIndex).fBoxPrice = fBoxPrice
                    matBoxes(nBoxIndex).nBox = i
                    matBoxes(nBoxIndex).nColumn = nCol
                    matBoxes(nBoxIndex).nDirection = enuCurDir
                    matBoxes(nBoxIndex).nPriceIndex = nCurPrice
                    matBoxes(nBoxIndex).nBoxColIndex = nCurBoxCol
                    ' The previous box's record range now ends at this record. If that box was
                    ' also created on this record, its range is empty and bIsEmpty marks it;
                    ' DataIndexToBoxIndex can never land on such a box.
                    matBoxes(nBoxIndex - 1).nPriceIndexNextBox = nCurPrice
                    matBoxes(nBoxIndex - 1).bIsEmpty = (matBoxes(nBoxIndex - 1).nPriceIndex = nCurPrice)
                    nCurBoxCol += 1
                    nBoxIndex += 1
                Next i
            Else
                'scan for next box in reversing direction
                nBox = ScanForNextBox(enuNewDir, nCurBox, fResizedBoxMult, mafData(enuNewDir)(nCurPrice))
                ' Example with multiplier 1 and reversal 3: in an up column topped at box 40, a
                ' low that reaches box 36 is 4 boxes away, so a down column opens; reaching only
                ' box 38 (2 boxes) changes nothing.
                If Math.Abs(nBox - nCurBox) >= mnReversal Then
                    'Ok flip to new direction
                    nPrevCol = nCol
                    nCol += 1
                    AllocColumns(nCol + 1)
                    enuCurDir = enuNewDir
                    enuNewDir = ReverseDirection(enuCurDir)
                    fDir = DirectCast(IIf(enuCurDir = enuDirection.enuDirectionUp, 1.0F, -1.0F), Single)
                    matColumns(nCol).nFirstBoxIndex = nBoxIndex
                    ' The closing column's box count spans both its ends inclusively: up end 40
                    ' and down end 38 give 3.
                    matColumns(nPrevCol).nNumBoxes = matColumns(nPrevCol).anBox(enuDirection.enuDirectionUp) - matColumns(nPrevCol).anBox(enuDirection.enuDirectionDown) + 1
                    matColumns(nCol).nDirection = enuCurDir
                    nCurBox = nBox
                    matColumns(nCol).anBox(enuCurDir) = nBox
                    ' The new column's far end starts one box back from the previous column's
                    ' extreme, toward the new direction. After an up column topped at 40, a down
                    ' column gets an up end of 39.
                    matColumns(nCol).anBox(enuNewDir) = matColumns(nPrevCol).anBox(enuNewDir) + CInt(fDir)
                    matColumns(nCol).nPriceIndex = nCurPrice
                    matColumns(nPrevCol).nLastBoxIndex = nBoxIndex - 1
                    matColumns(nPrevCol).nPriceIndexNextCol = nCurPrice
                    ' Box positions restart at 1 because a new column begins.
                    nCurBoxCol = 1
                    ' The last stored box is the previous column's extreme, so the first box added
                    ' here is one step from it and matches the new column's far end; reversing
                    ' from 40 down to 36 adds 39, 38, 37 and 36.
                    For i = matBoxes(nBoxIndex - 1).nBox + CInt(fDir) To nBox Step CInt(fDir)
                        AllocBoxes(nBoxIndex + 1)
                        fBoxPrice = GetNextBox(enuCurDir, fResizedBoxMult, _
                                               i - CInt(fDir), nLastBoxPrice)
                        matBoxes(nBoxIndex).fBoxPrice = fBoxPrice
                        matBoxes(nBoxIndex).nBox = i
                        matBoxes(nBoxIndex).nColumn = nCol
                        matBoxes(nBoxIndex).nDirection = enuCurDir
                        matBoxes(nBoxIndex).nPriceIndex = nCurPrice
                        matBoxes(nBoxIndex).nBoxColIndex = nCurBoxCol
                        matBoxes(nBoxIndex - 1).nPriceIndexNextBox = nCurPrice
                        matBoxes(nBoxIndex - 1).bIsEmpty = (matBoxes(nBoxIndex - 1).nPriceIndex = nCurPrice)
                        nCurBoxCol += 1
                        nBoxIndex += 1
                    Next i
                End If
            End If
        Next nCurPrice
        ' Closes the last column, which is still open, the same way a reversal closes one, with
        ' nCurPrice standing one past the final record.
        matColumns(nCol).nNumBoxes = matColumns(nCol).anBox(enuDirection.enuDirectionUp) - matColumns(nCol).anBox(enuDirection.enuDirectionDown) + 1
        matColumns(nCol).nLastBoxIndex = nBoxIndex - 1
        matColumns(nCol).nPriceIndexNextCol = nCurPrice
        mnNumColumns = nCol + 1
        ' Trims the capacity slack that AllocColumns left, so the array length equals mnNumColumns
        ' for PointAndFigureData.
        If matColumns.Length <> mnNumColumns Then ReDim Preserve matColumns(mnNumColumns - 1)
        mnNumBoxes = nBoxIndex
        ' The final box's record range also runs to one past the last record, so
        ' DataIndexToBoxIndex can find it for any later record during a resume.
        matBoxes(nBoxIndex - 1).nPriceIndexNextBox = nCurPrice
        matBoxes(nBoxIndex - 1).bIsEmpty = (matBoxes(nBoxIndex - 1).nPriceIndex = nCurPrice)
        If matBoxes.Length <> mnNumBoxes Then
            ReDim Preserve matBoxes(mnNumBoxes - 1)
        End If

        Return True

    End Function

    'NOTE: assumes the current trend is continuing
    Private Shared Function ScanForNextBox(ByVal nDir As enuDirection, ByVal nCurBox As Integer, ByVal fBoxMultiplier As Single, ByVal fData As Single) As Integer
        Dim nNext As Integer
        Dim nNextBox As Integer
        Dim fSignedDir As Single

        fSignedDir = IIf(nDir = enuDirection.enuDirectionUp, 1.0F, -1.0F)
        nNext = nCurBox
        ' Steps one box at a time while the next box's price is still reached by fData: for up
        ' that means at or below the price, for down at or above it. The result is the farthest
        ' box reached, or nCurBox if none. Example, multiplier 1, from box 38 down with a price of
        ' 9.0: box 37 (9.583) and box 36 (9.072) qualify, box 35 (8.575) does not, so it returns
        ' 36.
        Do While (GetNextBox(nDir, fBoxMultiplier, nNext, nNextBox) - fData) * fSignedDir <= 0 AndAlso Math.Abs(nNext) < MAX_BOXES
            nNext = nNextBox
        Loop
        Return nNext
    End Function

    'given data index, return box index, if any
    Private Function DataIndexToBoxIndex(ByVal nDataRec As Integer, _
                                         ByVal nStepDir As Integer, _
                                         ByVal nStartLookingAtBox As Integer) As Integer
        ' Finds the box whose range, from nPriceIndex up to but not including nPriceIndexNextBox,
        ' contains nDataRec. It walks from a start hint in steps of nStepDir. Walking down off the
        ' front yields -1, while walking up past the end yields mnNumBoxes, so callers must check
        ' both bounds.
        Dim i As Integer

        i = nStartLookingAtBox
        ' A hint outside the valid entries returns -1 at once, which also covers an empty chart.
        If i >= mnNumBoxes Or i < 0 Then Return -1
        If nStepDir < 0 Then
            'We are traversing the index downward. This is looking for the last
            ' instance that is BEFORE the passed index.
            If matBoxes(i).nPriceIndexNextBox < nDataRec Then
                'then the cached point is definitely before the given index. Shift to end
                ' of array to start search so that the walking downward will find the last
                ' valid entry
                i = mnNumBoxes - 1
            End If
        Else
            'We are traversing the index upward. This is looking for the first index
            ' that is >= passed index. If the cached entry is AFTER the target, then
            ' reset to beginning of array so that walk upward will find the first one
            ' >= the target.
            If matBoxes(i).nPriceIndex > nDataRec Then i = 0
        End If

        'Ok just walk up or down based on the search
        Do While (0 <= i And i < mnNumBoxes) AndAlso Not _
                 (matBoxes(i).nPriceIndex <= nDataRec And nDataRec < matBoxes(i).nPriceIndexNextBox)
            ' Boxes marked bIsEmpty have equal bounds, so the range test skips them and the walk
            ' passes over them.
            i = i + nStepDir
        Loop

        Return i

    End Function

    'resize the aatColumns and aatBoxes arrays
    ' as needed
    Private Sub AllocColumns(ByVal nNumColumns As Integer)
        ' Ensures matColumns has at least nNumColumns entries. Existing entries are kept, and new
        ' ones are created with a two-element anBox ready for direction indexing.
        Dim i As Integer
        Dim nNewSize As Integer
        Dim nOldSize As Integer

        If matColumns.Length >= nNumColumns Then Return

        nOldSize = matColumns.Length

        'Increase size exponentially
        nNewSize = matColumns.Length * 2 + 5
        ' Growth: the current length doubled plus 5, or the request doubled plus 5 if that is
        ' larger. From an empty array a request for 1 gives upper bound 5.
        If nNumColumns > nNewSize Then nNewSize = nNumColumns * 2 + 5

        ' ReDim takes an upper bound, so the array ends with nNewSize + 1 entries; the 5 above
        ' becomes 6 columns.
        ReDim Preserve matColumns(nNewSize)
        For i = nOldSize To matColumns.Length - 1
            matColumns(i) = New CPNFColumn
            ' anBox gets upper bound 1, the two slots that mnLOW/mnHIGH and the direction values
            ' index.
            ReDim matColumns(i).anBox(1)
        Next i

    End Sub

    '
    'alloc boxes if necessary
    '
    Private Sub AllocBoxes(ByVal nNumBoxes As Integer)
        ' Same growth rule as AllocColumns: from 6 boxes, a request for 7 gives upper bound 17, or
        ' 18 boxes, each a new CPNFBox.
        Dim i As Integer
        Dim nNewSize As Integer
        Dim nOldSize As Integer

        If matBoxes.Length >= nNumBoxes Then Return

        nOldSize = matBoxes.Length

        'increase capacity exponentially
        nNewSize = matBoxes.Length * 2 + 5
        If nNumBoxes > nNewSize Then nNewSize = nNumBoxes * 2 + 5

        ReDim Preserve matBoxes(nNewSize)
        For i = nOldSize To matBoxes.Length - 1
            matBoxes(i) = New CPNFBox
        Next i

    End Sub

    '
    'reverse direction
    '
    Private Shared Function ReverseDirection(ByVal enuDir As enuDirection) As enuDirection
        ' Anything other than up maps to up, so only two directions are ever produced.
        If enuDir = enuDirection.enuDirectionUp Then
            Return enuDirection.enuDirectionDown
        Else
            Return enuDirection.enuDirectionUp
        End If

    End Function

    ''' <summary>
    ''' Typed access to the same field as parameter index 3. The setter skips the CInt rounding that
    ''' ParameterValue applies.
    ''' </summary>
    Public Property NumBarsToRun() As Integer
        Get
            Dim sNativeStack As String = String.Empty

            Try

                Return mnNumBarsToRun

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try

        End Get
        Set(ByVal value As Integer)
            mnNumBarsToRun = value
        End Set
    End Property

    ''' <summary>
    ''' Moves the box number one step in nDir, writes it to nBox, and returns that box's price. Down
    ''' from box 38 gives box 37 at 9.583 with multiplier 1.
    ''' </summary>
    Public Shared Function GetNextBox(ByVal nDir As enuDirection, _
                                      ByVal fBoxMultiplier As Single, _
                                      ByVal nOldBox As Integer, _
                                      ByRef nBox As Integer) As Single

        Dim sNativeStack As String = String.Empty


        'PROCEDURE Parameters:
        'nDir - current direction of trend
        'nOldBox - box number
        'nBox - box number
        'Return value = next fBoxPrice in list
        '

        Try

            'Get next box number in current direction
            If nDir = enuDirection.enuDirectionUp Then
                nBox = nOldBox + 1
            Else
                nBox = nOldBox - 1
            End If

            Return GetBoxByNumber(fBoxMultiplier, nBox)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try


    End Function

    '
    'return the next box after the specified price,
    ' and the number of that box
    Public Shared Function GetBoxByPrice(ByVal fBoxMultiplier As Single, ByVal fTargetPrice As Single, ByRef nBox As Integer) As Single

        ' Maps a price to the box number just at or above it on the quadratic ladder and returns
        ' that box's price. Example with multiplier 1 and price 10: QuadraticFormula gives about
        ' 37.796, the ceiling is 38, and the returned price is 10.108.
        Dim sNativeStack As String = String.Empty

        Try

            ' Single precision for the root; the ceiling then moves any fraction up to the next
            ' whole box before the value is assigned to the Integer nBox.
            Dim nTargetBox As Single

            'ceiling function of price
            'calculate box number given price
            nTargetBox = QuadraticFormula(fBoxMultiplier * A, -Math.Abs(fTargetPrice))
            'calculate the next nBox in list of possible fBoxPrices
            nBox = Math.Ceiling(nTargetBox * Math.Sign(fTargetPrice))

            'calculate the previous given
            'box price from the corresponding
            'nBox.
            'NOTE: possible rounding error.
            Return GetBoxByNumber(fBoxMultiplier, nBox)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function

    '
    'Get Box By Number
    '   Returning the price of the box
    '
    Public Shared Function GetBoxByNumber(ByVal fBoxMultiplier As Single, _
                                          ByVal nTargetBox As Integer) As Single
        Dim sNativeStack As String = String.Empty

        Try

            ' Squaring the box number gives the same price for n and -n. Box heights grow as well:
            ' box 38 sits 0.525 above box 37 when the multiplier is 1.
            Return A * nTargetBox * nTargetBox * fBoxMultiplier

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Function

    ''' <summary>
    ''' Only minute data is rescaled, in proportion to compression; every other periodicity keeps
    ''' the multiplier unchanged.
    ''' </summary>
    Public Shared Function ResizeMultiplier(ByVal fMultiplier As Single, ByVal oDP As EldeLin.CNSDPBase) As Single

        Dim sNativeStack As String = String.Empty

        Try

            Select Case oDP.Periodicity
                Case enuPeriodicity.enuPeriodMinutes
                    ' Example: multiplier 1 on 5-minute bars gives 1 * 5 / 420 * 2, about 0.0238,
                    ' so boxes are far finer than on other periodicities.
                    Return fMultiplier * oDP.Compression / 420 * 2
                Case Else
                    Return fMultiplier
            End Select

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Function


    ''' <summary>
    ''' Drops the column and box arrays. The Alloc helpers read the Length of these arrays, so
    ''' Calculate should not follow Dispose on the same instance. mafData is left alone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeStack As String = String.Empty

        Try
            'we must clear the memory here, otherwise VB won't free the objets
            ' in memory
            matColumns = Nothing
            matBoxes = Nothing
            'DO NOT destroy the datapoint object or set to a new datapoint object
            ' it is passed to the calculate method by the client

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

End Class
