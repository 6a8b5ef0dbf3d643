''' <summary>
''' Stores one result entry: a SystemBased flag and a Single value given at construction, an
''' optional condition flag, a bin array with a selected bin index, and BoolOperator, Symbol and
''' Group flags. The three-argument constructor first runs the two-argument one and then sets the
''' condition, so both paths initialise the same pair of fields. CAIResults builds these through its
''' Add overloads and keeps them by reference. Getters read fields inside the EldeLin filter-and-log
''' pattern and setters assign directly.
''' </summary>
Public Class CAIResult

    ''' <summary>
    ''' mbCondition is set only by the three-argument constructor or ConditionResult, so it is False
    ''' otherwise.
    ''' </summary>
    Private mbSystem, mbCondition As Boolean
    Private mfValue As Single
    ''' <summary>
    ''' Nothing links mafBins and mnBin: Bin may point outside Bins, and Bins stays Nothing until
    ''' assigned.
    ''' </summary>
    Private mafBins() As Single
    Private mnBin As Integer

    ' specify whether the value is a boolean or numeric and
    ' if yes indicate the operator
    Private mbBoolOperator As Boolean
    'added for smart optimizer 
    Private mbSymbol As Boolean
    ' specify whether the bool resides within a "group"  or not
    Private mbGroup As Boolean

    ''' <summary>
    ''' There is no parameterless constructor, so every instance must be given SystemBased and Value
    ''' up front.
    ''' </summary>
    Public Sub New(ByVal bSystem As Boolean, ByVal fValue As Single)
        mbSystem = bSystem
        mfValue = fValue
    End Sub

    Public Sub New(ByVal bSystem As Boolean, ByVal fValue As Single, ByVal bCondition As Boolean)
        ' Me.New must be the first statement; chaining keeps the shared field setup in one place.
        Me.New(bSystem, fValue)
        ' Set after the chained call so the condition is applied on top of the two-argument
        ' initialisation.
        mbCondition = bCondition
    End Sub


    Public Property SystemBased() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' A handled exception in this getter would return False, the same as an unset
                ' flag.
                SystemBased = mbSystem


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSystem = Value
        End Set
    End Property

    Public Property Value() As Single
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returned exactly as given at construction or by the setter; no rounding or range
                ' check.
                Value = mfValue


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            mfValue = Value
        End Set
    End Property

    Public Property ConditionResult() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Read as False for entries made with the two-argument constructor.
                ConditionResult = mbCondition


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbCondition = Value
        End Set
    End Property


    Public Property Bins() As Single()
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Returns the stored array reference, so callers share and can modify its
                ' elements.
                Bins = mafBins


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single())
            ' Keeps the caller's array rather than a copy, so changes to it later show through
            ' Bins.
            mafBins = Value
        End Set
    End Property


    Public Property Bin() As Integer
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Not validated against Bins; with Bins of length 3, a Bin of 5 is stored and
                ' returned without complaint.
                Bin = mnBin


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnBin = Value
        End Set
    End Property


    Public Property BoolOperator() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Defaults to False until the setter runs; no constructor sets it.
                BoolOperator = mbBoolOperator


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBoolOperator = Value
        End Set
    End Property

    Public Property Symbol() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Like the other flags, only changed through its setter.
                Symbol = mbSymbol


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbSymbol = Value
        End Set
    End Property


    Public Property Group() As Boolean
        Get
            Dim sProcName As String = String.Empty
            Try


                ' Independent of BoolOperator and Symbol; no combination of the three is enforced
                ' here.
                Group = mbGroup


            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbGroup = Value
        End Set
    End Property


End Class 'CAIResult
