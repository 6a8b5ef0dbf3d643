' Computes zigzag peaks and valleys from a data provider's high and low arrays, using a library
' routine, and exposes them as two integer arrays named "Peaks" and "Valleys". Setting Term picks
' a default period count, and ParameterValue can then override it. Calculate reads the record
' count and the price arrays from the provider and passes the period count to
' CIndicatorLib.indZigZag, which writes manZZP and manZZV. The array accessors read those two
' fields, so call Calculate, or supply data through SetArrayIntegerData, before reading them.
' Every other base-class member raises error &H80004001, and each try block sends exceptions
' through a filter in modOTError and logs them when the filter accepts.
Option Explicit On
Option Strict On

Imports EldeLin
Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the class to COM with fixed class and interface GUIDs, so changing either value breaks
''' clients registered against the current ones.
''' </summary>
<ComClass("328F2B60-BFFD-4258-B22B-5A02DEDE1685", "86D4C57B-2676-4F0F-8AB6-DC25CE76AC1C")> _
Public NotInheritable Class CCalc_DPZigZags
    Inherits EldeLin.CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Current term; the Term setter also uses it to reset mnPeriods.
    ''' </summary>
    Private mnTerm As enuTerm
    ''' <summary>
    ''' Zigzag period count, sent to indZigZag and shown in UniqueID; it is 0 until Term or
    ''' ParameterValue is set, and Calculate replaces any value below 1 with the term default.
    ''' </summary>
    Private mnPeriods As Integer
    ''' <summary>
    ''' When True, Calculate computes a per-record ATREx array before the zigzag.
    ''' </summary>
    Private mbTempZigZags As Boolean

    ''' <summary>
    ''' Record count from the last Calculate; ArrayNumRec reports it for both arrays.
    ''' </summary>
    Private mnNumRec As Integer
    ''' <summary>
    ''' Peak output for array index 0, filled by indZigZag or replaced through SetArrayIntegerData.
    ''' </summary>
    Private manZZP() As Integer
    ''' <summary>
    ''' Valley output for array index 1, handled the same way as the peak array.
    ''' </summary>
    Private manZZV() As Integer

#Region "Private Methods"
    ''' <summary>
    ''' Maps a term to its default period count: short gives 3, medium 7, long 16. Any other value
    ''' raises &amp;H80004001, with this method named as the source and the term in the message.
    ''' </summary>
    Private Shared Function GetTermDefaultPeriods(ByVal nTerm As enuTerm) As Integer
        Select Case nTerm
            Case enuTerm.enuTermShort
                Return 3
            Case enuTerm.enuTermMedium
                Return 7
            Case enuTerm.enuTermLong
                Return 16
            Case Else
                Err.Raise(&H80004001, "CCalc_DPZigZags.GetTermDefaultPeriods", "Invalid Term: " & nTerm)
        End Select
    End Function

#End Region

#Region "COMInterfaces Implementation"
    '===============================================================================================
    '
    '       COMInterfaces
    '
    '===============================================================================================
    Public Overrides ReadOnly Property Name() As String
        Get
            ' sNativeInfo is passed to the exception filter, and its contents are added to the
            ' logged stack trace under a native-exception heading; the same pattern repeats in
            ' every member below.
            Dim sNativeInfo As String = String.Empty
            Try
                Name = "ZigZags"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Includes the period count so that instances with different parameters get
                ' different IDs, for example "ZigZags(7)" when mnPeriods is 7.
                UniqueID = Name & "(" & mnPeriods & ")"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Reading Term only returns the field, but writing it also resets the period count.
    ''' </summary>
    Public Overrides Property Term() As enuTerm
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Term = mnTerm
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuTerm)
            ' Setting the term drops any earlier ParameterValue override, so set Term first and
            ' ParameterValue second; Clone follows that order.
            mnTerm = Value
            mnPeriods = GetTermDefaultPeriods(mnTerm)
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Only one parameter, the period count, is exposed.
                NumParameters = 1
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' nIndex is not checked, so every index returns the same name.
                ParameterName = "Number of periods"
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the period count for any nIndex, widened to Single.
                ParameterValue = mnPeriods
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' Treats values of 1 or less as unset and falls back to the current term's default,
            ' for example 0 or 1.0 with the medium term gives 7.
            If (fValue <= 1) Then
                mnPeriods = GetTermDefaultPeriods(mnTerm)
            Else
                ' CInt rounds to the nearest integer with ties to even, so 1.4 stores 1, 2.5
                ' stores 2 and 7.6 stores 8; the setter runs outside any try block, so errors from
                ' CInt go straight to the caller.
                mnPeriods = CInt(fValue)
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                    Case 0
                        ' The default is always the medium-term value (7), whatever the instance's
                        ' current term is.
                        ParameterValueDefault = GetTermDefaultPeriods(enuTerm.enuTermMedium)
                    Case Else
                        Err.Raise(&H80004001)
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
                ' Two output arrays; indices 0 and 1 match ArrayName, ArrayType, ArrayIntegerData
                ' and IntegerData.
                NumArrays = 2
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
                    Case 0 : ArrayName = "Peaks"
                    Case 1 : ArrayName = "Valleys"
                    Case Else
                        Err.Raise(&H80004001)
                        ArrayName = ""
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property


    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0 'Peaks
                    ' Both arrays are integer-typed, so callers read them through ArrayIntegerData
                    ' or IntegerData; the Single and Date accessors raise.
                    Return enumCalculationArrayType.cat_Integer
                Case 1 'Valleys
                    Return enumCalculationArrayType.cat_Integer
                Case Else
                    ' Out-of-range indexes throw an ArgumentOutOfRangeException instead of calling
                    ' Err.Raise as the other members do.
                    Throw New System.ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' nArrayIndex is ignored, and both arrays report the record count set by the last
                ' Calculate; before any Calculate this is 0.
                ArrayNumRec = mnNumRec
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0
                    ' Passes the peak array through modMain.CopyArray instead of returning the
                    ' field reference itself.
                    Return modMain.CopyArray(manZZP)
                Case 1
                    Return modMain.CopyArray(manZZV)
                Case Else
                    Err.Raise(&H80004001)
                    ArrayIntegerData = CType(Nothing, Integer())
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Replaces the stored array, passed through modMain.CopyArray, with caller data; a later
    ''' Calculate overwrites it again.
    ''' </summary>
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0 : manZZP = modMain.CopyArray(anData)
                Case 1 : manZZV = modMain.CopyArray(anData)
                Case Else : Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                    ' Reads straight from the stored arrays, so an lRec outside the array bounds,
                    ' or arrays not yet filled, makes the array access throw, and that exception
                    ' goes to the catch filter.
                    Case 0 : Return manZZP(lRec)
                    Case 1 : Return manZZV(lRec)
                    Case Else : Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            ' The setter writes in place with no try block, so index errors reach the caller
            ' directly.
            Select Case nArrayIndex
                Case 0 : manZZP(lRec) = Value
                Case 1 : manZZV(lRec) = Value
                Case Else : Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Dim sNativeInfo As String = String.Empty
        Try
            ' This calculation produces no trend lines, so the trend-line members raise
            ' &H80004001.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' Point-and-figure output is not produced by this calculation.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim sNativeInfo As String = String.Empty
        Try
            ' Wilder pivot output is not produced here either.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            ' There are no Single arrays; both outputs are integer-typed.
            Err.Raise(&H80004001)
            Return CType(Nothing, Single())
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Single-valued record access raises on get; the setter raises outside the try
                ' block.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal lStartRec As Integer)
        Dim sNativeInfo As String = String.Empty
        Try
            Dim cCalcLib As CIndicatorLib
            Dim afHigh(), afLow() As Single
            Dim i As Integer

            ' A new library instance is created on every Calculate.
            cCalcLib = New CIndicatorLib
            ' The high and low arrays and the record count all come from the same provider, so
            ' indZigZag gets mnNumRec records from matching arrays.
            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
            Me.mnNumRec = oDP.NumRec

            If (mbTempZigZags = True) Then
                Dim afATR() As Single

                ' Calculate ATR just as an example of what you can do with the new format
                ReDim afATR(mnNumRec - 1)
                For i = 0 To mnNumRec - 1
                    afATR(i) = oDP.ATREx(i, 14)
                Next i
            End If

            ' A new instance still has mnPeriods 0, so the term default is used; if mnTerm holds
            ' no listed term, GetTermDefaultPeriods raises and the zigzag is not computed.
            If (mnPeriods < 1) Then mnPeriods = GetTermDefaultPeriods(mnTerm)
            ' Always starts at record 0 and covers all mnNumRec records, without using lStartRec;
            ' the two field arrays are the output arguments that ArrayIntegerData and IntegerData
            ' read later.
            cCalcLib.indZigZag(0, Me.mnNumRec, afHigh, afLow, mnPeriods, manZZP, manZZV)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies only the configuration, not the computed arrays, so the clone needs its own Calculate
    ''' before its arrays are read.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Dim sNativeInfo As String = String.Empty
        Try
            Dim nNewCalculation As EldeLin.CCalculationsBase = New OSIndi.CCalc_DPZigZags
            ' Term must be set first because its setter resets the period count, and the next line
            ' then restores the source's value; a source with a period count of 1 still gives a
            ' clone with the term default, because the setter treats 1 as unset.
            nNewCalculation.Term = mnTerm
            nNewCalculation.ParameterValue(0) = Me.ParameterValue(0)
            Clone = nNewCalculation
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' Returns the constant 5 for every instance.
                UpdateOrder = 5
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The Date, String, Boolean and Double members all raise &H80004001; their setters
                ' raise outside the try block, so those errors go directly to the caller.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
            Return CType(Nothing, Date())
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
                StringValue = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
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
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeInfo As String = String.Empty
        Try
            ' Erase sets both arrays to Nothing, so IntegerData and ArrayIntegerData fail until
            ' Calculate or SetArrayIntegerData supplies data again.
            Erase manZZP
            Erase manZZV
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


#End Region
End Class
