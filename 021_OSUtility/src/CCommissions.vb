' Holds the commission and slippage settings for each instrument class and turns the commission
' settings into an amount for one fill. Settings arrive in one of three ways: through the
' interface properties, through SetCommissions copying another ICommissions, or through FromBinary
' reading the record that ToBinary writes. CalculateCommissions then reads the commission fields,
' choosing a branch by symbol type and then by each branch's calculation method and reference.
' Each getter and the two public methods wrap their work in a Try whose Catch runs only when
' FilterNativeException accepts the exception. The details then go to LogError. The slippage
' settings are stored and copied but take no part in the calculation or the binary record.
Imports VB = Microsoft.VisualBasic
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Every setting is a plain field behind a property, and the setters do no validation. Negative
''' amounts, out-of-range limits or enum values outside the known cases are kept exactly as given
''' and only show their effect when CalculateCommissions meets them.
''' </summary>
Public Class CCommissions
    Implements ICommissions
#Region "Members"
    Private Const SECTION As String = "Profit Calculation"

    ''' <summary>
    ''' Base commission for stocks, indices and forex-base symbols. It is a flat amount when
    ''' mnCommissionTypeStocks is Net and a percentage of the price when it is Percent.
    ''' mnCommissionReferenceStocks then decides whether that figure is charged per share or once
    ''' per trade.
    ''' </summary>
    Private mdCommissionStocks As Double
    Private mnCommissionTypeStocks As enuCalculationMethod
    Private mnCommissionReferenceStocks As enuCommissionReference
    ''' <summary>
    ''' Optional cap on the stock commission, applied after the per-share or per-trade amount is
    ''' built. With a Net type it is a flat ceiling; with Percent it is a percentage of price times
    ''' absolute quantity.
    ''' </summary>
    Private mbMaxCommissionEnabled As Boolean
    Private mdMaxCommission As Double
    Private mnMaxCommissionType As enuCalculationMethod
    ''' <summary>
    ''' Optional floor on the stock commission, always compared as a flat amount because it has no
    ''' type field of its own. It is applied after the cap, so a floor larger than the cap wins.
    ''' </summary>
    Private mbMinCommissionEnabled As Boolean
    Private mdMinCommission As Double
    ''' <summary>
    ''' Tiered per-share pricing for stocks, used only when the reference is per share. Shares up to
    ''' mnIncrementalCommissionLimit pay the base rate, and shares beyond it pay
    ''' mdIncrementalCommission, read as Net or Percent by mnIncrementalCommissionType.
    ''' </summary>
    Private mbIncrementalCommissionEnabled As Boolean
    Private mdIncrementalCommission As Double
    Private mnIncrementalCommissionType As enuCalculationMethod
    Private mnIncrementalCommissionLimit As Integer
    ''' <summary>
    ''' Fund commission, flat or a percentage of price. The calculation never scales it by quantity
    ''' and never caps or floors it.
    ''' </summary>
    Private mdCommissionFunds As Double
    Private mnCommissionTypeFunds As enuCalculationMethod
    ''' <summary>
    ''' Option commission, split into an amount charged per contract and a fixed amount added once
    ''' per trade. Both are flat, with no Net/Percent switch.
    ''' </summary>
    Private mdCommissionOptionsPerContract As Double
    Private mdCommissionOptionsPerTrade As Double
    ''' <summary>
    ''' Futures and commodity commission, flat or a percentage of price, charged per contract or
    ''' once per trade according to mnCommissionReferenceFutures.
    ''' </summary>
    Private mdCommissionFutures As Double
    Private mnCommissionTypeFutures As enuCalculationMethod
    Private mnCommissionReferenceFutures As enuCommissionReference

    ''' <summary>
    ''' Slippage amounts and methods per instrument class. Within this class they are only read and
    ''' written through their properties and copied by SetCommissions.
    ''' </summary>
    Private mdSlippageStocks As Double
    Private mnSlippageTypeStocks As enuCalculationMethod
    Private mdSlippageFunds As Double
    Private mnSlippageTypeFunds As enuCalculationMethod
    Private mdSlippageoptions As Double
    Private mnSlippageTypeOptions As enuCalculationMethod
    Private mdSlippageFutures As Double
    Private mnSlippageTypeFutures As enuCalculationMethod
#End Region

    ''' <summary>
    ''' Every getter follows the same pattern: copy the field into the return value inside a Try. If
    ''' an exception occurs and FilterNativeException returns True, LogError receives the managed
    ''' stack plus the native details the filter wrote into sNativeInfo, and the getter returns the
    ''' type's default value. If the filter returns False, the exception propagates to the caller.
    ''' </summary>
    Public Property CommissionStocks() As Double Implements EldeLin.ICommissions.CommissionStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionStocks = mdCommissionStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' Err is filled from the caught exception when the Catch is entered, so Err.Number
                ' and Err.Description here describe ex. The trailing False is passed unchanged to
                ' LogError.
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dCommissionStocks As Double)
            ' Stored without range or sign checks. CalculateCommissions divides this by 100 only
            ' when the stock method is Percent.
            mdCommissionStocks = dCommissionStocks
        End Set
    End Property
    Public Property CommissionTypeStocks() As enuCalculationMethod Implements EldeLin.ICommissions.CommissionTypeStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeStocks = mnCommissionTypeStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCommissionTypeStocks As enuCalculationMethod)
            mnCommissionTypeStocks = nCommissionTypeStocks
        End Set
    End Property
    Public Property CommissionReferenceStocks() As enuCommissionReference Implements EldeLin.ICommissions.CommissionReferenceStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionReferenceStocks = mnCommissionReferenceStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCommissionReferenceStocks As enuCommissionReference)
            mnCommissionReferenceStocks = nCommissionReferenceStocks
        End Set
    End Property
    Public Property MaxCommissionEnabled() As Boolean Implements EldeLin.ICommissions.MaxCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommissionEnabled = mbMaxCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bMaxCommissionEnabled As Boolean)
            mbMaxCommissionEnabled = bMaxCommissionEnabled
        End Set
    End Property
    Public Property MaxCommission() As Double Implements EldeLin.ICommissions.MaxCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommission = mdMaxCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dMaxCommission As Double)
            mdMaxCommission = dMaxCommission
        End Set
    End Property
    Public Property MaxCommissionType() As enuCalculationMethod Implements EldeLin.ICommissions.MaxCommissionType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommissionType = mnMaxCommissionType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nMaxCommissionType As enuCalculationMethod)
            mnMaxCommissionType = nMaxCommissionType
        End Set
    End Property
    Public Property MinCommissionEnabled() As Boolean Implements EldeLin.ICommissions.MinCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MinCommissionEnabled = mbMinCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bMinCommissionEnabled As Boolean)
            mbMinCommissionEnabled = bMinCommissionEnabled
        End Set
    End Property
    Public Property MinCommission() As Double Implements EldeLin.ICommissions.MinCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MinCommission = mdMinCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dMinCommission As Double)
            mdMinCommission = dMinCommission
        End Set
    End Property
    Public Property IncrementalCommissionEnabled() As Boolean Implements EldeLin.ICommissions.IncrementalCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionEnabled = mbIncrementalCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal bIncrementalCommissionEnabled As Boolean)
            mbIncrementalCommissionEnabled = bIncrementalCommissionEnabled
        End Set
    End Property
    Public Property IncrementalCommission() As Double Implements EldeLin.ICommissions.IncrementalCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommission = mdIncrementalCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dIncrementalCommission As Double)
            mdIncrementalCommission = dIncrementalCommission
        End Set
    End Property
    Public Property IncrementalCommissionType() As enuCalculationMethod Implements EldeLin.ICommissions.IncrementalCommissionType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionType = mnIncrementalCommissionType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nIncrementalCommissionType As enuCalculationMethod)
            mnIncrementalCommissionType = nIncrementalCommissionType
        End Set
    End Property
    ''' <summary>
    ''' The limit is an Integer share count, while quantities in CalculateCommissions are Doubles.
    ''' The comparison there uses the absolute quantity against this value.
    ''' </summary>
    Public Property IncrementalCommissionLimit() As Integer Implements EldeLin.ICommissions.IncrementalCommissionLimit
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionLimit = mnIncrementalCommissionLimit
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nIncrementalCommissionLimit As Integer)
            mnIncrementalCommissionLimit = nIncrementalCommissionLimit
        End Set
    End Property
    Public Property CommissionFunds() As Double Implements EldeLin.ICommissions.CommissionFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionFunds = mdCommissionFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dCommissionFunds As Double)
            mdCommissionFunds = dCommissionFunds
        End Set
    End Property
    Public Property CommissionTypeFunds() As enuCalculationMethod Implements EldeLin.ICommissions.CommissionTypeFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeFunds = mnCommissionTypeFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCommissionTypeFunds As enuCalculationMethod)
            mnCommissionTypeFunds = nCommissionTypeFunds
        End Set
    End Property
    Public Property CommissionOptionsPerContract() As Double Implements EldeLin.ICommissions.CommissionOptionsPerContract
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionOptionsPerContract = mdCommissionOptionsPerContract
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionOptionsPerContract = Value
        End Set
    End Property
    Public Property CommissionOptionsPerTrade() As Double Implements EldeLin.ICommissions.CommissionOptionsPerTrade
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionOptionsPerTrade = mdCommissionOptionsPerTrade
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionOptionsPerTrade = Value
        End Set
    End Property
    Public Property CommissionFutures() As Double Implements EldeLin.ICommissions.CommissionFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionFutures = mdCommissionFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dCommissionFutures As Double)
            mdCommissionFutures = dCommissionFutures
        End Set
    End Property
    Public Property CommissionTypeFutures() As enuCalculationMethod Implements EldeLin.ICommissions.CommissionTypeFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeFutures = mnCommissionTypeFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCommissionTypeFutures As enuCalculationMethod)
            mnCommissionTypeFutures = nCommissionTypeFutures
        End Set
    End Property
    Public Property CommissionReferenceFutures() As enuCommissionReference Implements EldeLin.ICommissions.CommissionReferenceFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionReferenceFutures = mnCommissionReferenceFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nCommissionReferenceFutures As enuCommissionReference)
            mnCommissionReferenceFutures = nCommissionReferenceFutures
        End Set
    End Property
    Public Property SlippageStocks() As Double Implements EldeLin.ICommissions.SlippageStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageStocks = mdSlippageStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dSlippageStocks As Double)
            mdSlippageStocks = dSlippageStocks
        End Set
    End Property
    Public Property SlippageTypeStocks() As enuCalculationMethod Implements EldeLin.ICommissions.SlippageTypeStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeStocks = mnSlippageTypeStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSlippageTypeStocks As enuCalculationMethod)
            mnSlippageTypeStocks = nSlippageTypeStocks
        End Set
    End Property
    Public Property SlippageFunds() As Double Implements EldeLin.ICommissions.SlippageFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageFunds = mdSlippageFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dSlippageFunds As Double)
            mdSlippageFunds = dSlippageFunds
        End Set
    End Property
    Public Property SlippageTypeFunds() As enuCalculationMethod Implements EldeLin.ICommissions.SlippageTypeFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeFunds = mnSlippageTypeFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSlippageTypeFunds As enuCalculationMethod)
            mnSlippageTypeFunds = nSlippageTypeFunds
        End Set
    End Property
    Public Property SlippageOptions() As Double Implements EldeLin.ICommissions.SlippageOptions
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageOptions = mdSlippageoptions
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dSlippageOptions As Double)
            mdSlippageoptions = dSlippageOptions
        End Set
    End Property
    Public Property SlippageTypeOptions() As enuCalculationMethod Implements EldeLin.ICommissions.SlippageTypeOptions
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeOptions = mnSlippageTypeOptions
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSlippageTypeOptions As enuCalculationMethod)
            mnSlippageTypeOptions = nSlippageTypeOptions
        End Set
    End Property
    Public Property SlippageFutures() As Double Implements EldeLin.ICommissions.SlippageFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageFutures = mdSlippageFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dSlippageFutures As Double)
            mdSlippageFutures = dSlippageFutures
        End Set
    End Property
    Public Property SlippageTypeFutures() As enuCalculationMethod Implements EldeLin.ICommissions.SlippageTypeFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeFutures = mnSlippageTypeFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal nSlippageTypeFutures As enuCalculationMethod)
            mnSlippageTypeFutures = nSlippageTypeFutures
        End Set
    End Property

    ''' <summary>
    ''' Writes the record FromBinary reads, field for field in the same order and width.
    ''' </summary>
    Private Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements EldeLin.ICommissions.ToBinary
        ' Layout is 8 Doubles (64 bytes), 7 enums narrowed to Int16 (14 bytes), 3 Booleans written
        ' as one byte each, and one Int32 limit (4 bytes), for 85 bytes in all. Incremental
        ' settings are written before the max and min settings, which is not the field declaration
        ' order. Any new field must be appended at the same position here and in FromBinary, or
        ' every later field is misread.
        oWriter.Write(mdCommissionStocks)
        ' CShort narrows each enum to 16 bits. An enum value outside the Int16 range would raise
        ' an overflow here rather than be written.
        oWriter.Write(CShort(mnCommissionTypeStocks))
        oWriter.Write(CShort(mnCommissionReferenceStocks))
        oWriter.Write(mbIncrementalCommissionEnabled)
        oWriter.Write(mdIncrementalCommission)
        oWriter.Write(CShort(mnIncrementalCommissionType))
        ' The only 32-bit integer in the record; FromBinary must read it with ReadInt32, not
        ' ReadInt16.
        oWriter.Write(mnIncrementalCommissionLimit)
        oWriter.Write(mbMaxCommissionEnabled)
        oWriter.Write(mdMaxCommission)
        oWriter.Write(CShort(mnMaxCommissionType))
        oWriter.Write(mbMinCommissionEnabled)
        oWriter.Write(mdMinCommission)
        oWriter.Write(mdCommissionFunds)
        oWriter.Write(CShort(mnCommissionTypeFunds))
        oWriter.Write(mdCommissionFutures)
        oWriter.Write(CShort(mnCommissionTypeFutures))
        oWriter.Write(CShort(mnCommissionReferenceFutures))
        ' The option commissions come last, after the futures block. FromBinary reads them in that
        ' same final position.
        oWriter.Write(mdCommissionOptionsPerContract)
        oWriter.Write(mdCommissionOptionsPerTrade)
    End Sub

    Private Sub FromBinary(ByVal oReader As System.IO.BinaryReader) Implements EldeLin.ICommissions.FromBinary
        ' Overwrites each commission field in the exact order ToBinary wrote it. The slippage
        ' fields are not part of the record and keep whatever values they already held. Being
        ' Private, both FromBinary and ToBinary are reachable only through an ICommissions
        ' reference.
        mdCommissionStocks = oReader.ReadDouble
        ' Each Int16 is stored into the enum field without checking that it names a defined
        ' member. An unknown method or reference value later matches no Case in
        ' CalculateCommissions, which leaves that part of the commission at zero.
        mnCommissionTypeStocks = oReader.ReadInt16
        mnCommissionReferenceStocks = oReader.ReadInt16
        mbIncrementalCommissionEnabled = oReader.ReadBoolean
        mdIncrementalCommission = oReader.ReadDouble
        mnIncrementalCommissionType = oReader.ReadInt16
        ' A stream that ends early makes the BinaryReader throw. There is no Try here, so that
        ' exception goes straight to the caller, and the fields read so far stay overwritten.
        mnIncrementalCommissionLimit = oReader.ReadInt32
        mbMaxCommissionEnabled = oReader.ReadBoolean
        mdMaxCommission = oReader.ReadDouble
        mnMaxCommissionType = oReader.ReadInt16
        mbMinCommissionEnabled = oReader.ReadBoolean
        mdMinCommission = oReader.ReadDouble
        mdCommissionFunds = oReader.ReadDouble
        mnCommissionTypeFunds = oReader.ReadInt16
        mdCommissionFutures = oReader.ReadDouble
        mnCommissionTypeFutures = oReader.ReadInt16
        mnCommissionReferenceFutures = oReader.ReadInt16
        mdCommissionOptionsPerContract = oReader.ReadDouble
        mdCommissionOptionsPerTrade = oReader.ReadDouble
    End Sub
    ''' <summary>
    ''' Copies every setting from another ICommissions, slippage included, making this object an
    ''' independent snapshot of the source at the time of the call. Passing Me simply copies each
    ''' field onto itself.
    ''' </summary>
    Public Sub SetCommissions(ByVal oCommissions As ICommissions) Implements ICommissions.SetCommissions
        Dim sNativeInfo As String = String.Empty
        Try

            ' A Nothing argument fails on the first member access. Whether that is logged or
            ' rethrown depends on FilterNativeException, and any fields copied before a failure
            ' keep their new values.
            With oCommissions

                mdCommissionStocks = .CommissionStocks
                mnCommissionTypeStocks = .CommissionTypeStocks
                mnCommissionReferenceStocks = .CommissionReferenceStocks

                mbMaxCommissionEnabled = .MaxCommissionEnabled
                mdMaxCommission = .MaxCommission
                mnMaxCommissionType = .MaxCommissionType
                mbMinCommissionEnabled = .MinCommissionEnabled
                mdMinCommission = .MinCommission
                mbIncrementalCommissionEnabled = .IncrementalCommissionEnabled
                mdIncrementalCommission = .IncrementalCommission
                mnIncrementalCommissionType = .IncrementalCommissionType
                mnIncrementalCommissionLimit = .IncrementalCommissionLimit

                mdCommissionFunds = .CommissionFunds
                mnCommissionTypeFunds = .CommissionTypeFunds

                mdCommissionOptionsPerContract = .CommissionOptionsPerContract
                mdCommissionOptionsPerTrade = .CommissionOptionsPerTrade

                mdCommissionFutures = .CommissionFutures
                mnCommissionTypeFutures = .CommissionTypeFutures
                mnCommissionReferenceFutures = .CommissionReferenceFutures

                ' Unlike the binary record, this copy carries the slippage settings across.
                mdSlippageStocks = .SlippageStocks
                mnSlippageTypeStocks = .SlippageTypeStocks

                mdSlippageFunds = .SlippageFunds
                mnSlippageTypeFunds = .SlippageTypeFunds

                mdSlippageoptions = .SlippageOptions
                mnSlippageTypeOptions = .SlippageTypeOptions

                mdSlippageFutures = .SlippageFutures
                mnSlippageTypeFutures = .SlippageTypeFutures

            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the commission for one fill of dQuantity units at dPrice. Only the sign-free size of
    ''' dQuantity is used. oProfitData is consulted only for forex symbols, and bEntry only matters
    ''' for forex. Symbol types not handled below return 0.
    ''' </summary>
    Public Function CalculateCommissions(ByVal oProfitData As EldeLin.IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double Implements ICommissions.CalculateCommissions
        Dim dCommissions As Double
        Dim dMiscCommission As Double
        Dim sNativeInfo As String = String.Empty

        Try
            ' Unset symbol types short-circuit to zero before any settings are read.
            If nSymbolType = enuSymbolType.enuSymbolTypeNotSet Then
                CalculateCommissions = 0#
                Exit Function
            End If

            Select Case nSymbolType
                ' Stocks, indices and forex-base symbols share the stock settings, including the
                ' tiers, cap and floor. Plain forex symbols take the separate branch at the end
                ' instead.
                Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeForexBase, enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeIndex
                    ' Builds the per-unit or per-trade base figure. A method other than Net or
                    ' Percent leaves dCommissions at 0, and every later step then works on zero.
                    Select Case mnCommissionTypeStocks
                        Case enuCalculationMethod.enuCalculationMethodNet

                            dCommissions = mdCommissionStocks

                        Case enuCalculationMethod.enuCalculationMethodPercent

                            ' Example: a 0.1 percent rate at price 50 gives (0.1 / 100) × 50 =
                            ' 0.05 per share, before any quantity scaling.
                            dCommissions = (mdCommissionStocks / 100#) * dPrice

                    End Select
                    ' Per share multiplies the base figure by quantity, with optional tiers. Per
                    ' trade leaves the base figure as the whole charge.
                    Select Case mnCommissionReferenceStocks
                        Case enuCommissionReference.enuShareContract

                            ' The tier applies only when the absolute quantity is strictly above
                            ' the limit. A quantity equal to the limit takes the Else branch and
                            ' is charged fully at the base rate. VB's And evaluates both sides,
                            ' which is harmless here.
                            If mbIncrementalCommissionEnabled And System.Math.Abs(dQuantity) > mnIncrementalCommissionLimit Then

                                ' Charges the first mnIncrementalCommissionLimit shares at the
                                ' base figure. Example: base 0.01 and limit 500 give 5.
                                dCommissions *= mnIncrementalCommissionLimit

                                Select Case mnIncrementalCommissionType
                                    Case enuCalculationMethod.enuCalculationMethodNet
                                        ' Net tier: each share above the limit pays the flat
                                        ' incremental rate. Example: 800 shares, limit 500, rate
                                        ' 0.005 gives 0.005 × 300 = 1.5, so the total is 5 + 1.5 =
                                        ' 6.5.
                                        dMiscCommission = mdIncrementalCommission * (System.Math.Abs(dQuantity) - mnIncrementalCommissionLimit)
                                    Case enuCalculationMethod.enuCalculationMethodPercent
                                        ' Percent tier: the excess share count times the rate,
                                        ' taken as a percentage of price. Example: 300 excess
                                        ' shares, rate 0.1, price 50 gives (0.1 × 300) / 100 × 50
                                        ' = 15.
                                        dMiscCommission = (mdIncrementalCommission * (System.Math.Abs(dQuantity) - mnIncrementalCommissionLimit)) / 100 * dPrice
                                End Select
                                dCommissions = dCommissions + dMiscCommission
                            Else
                                ' At or below the limit, or with tiers off, every share pays the
                                ' base figure. Example: 0.05 × 100 shares = 5.
                                dCommissions *= System.Math.Abs(dQuantity)
                            End If

                        ' A per-trade reference needs no adjustment, because the base figure is
                        ' already the full charge.
                        Case enuCommissionReference.enuTrade

                    End Select

                    ' The cap is applied to the finished amount, after tiers. An unknown cap type
                    ' leaves the amount uncapped.
                    If mbMaxCommissionEnabled Then
                        Select Case mnMaxCommissionType
                            Case enuCalculationMethod.enuCalculationMethodNet
                                dCommissions = System.Math.Min(dCommissions, mdMaxCommission)
                            Case enuCalculationMethod.enuCalculationMethodPercent
                                ' Percent cap is measured against trade value. Example: cap 0.5,
                                ' price 50, 100 shares gives 0.5 × 50 × 100 / 100 = 25, so a
                                ' computed 30 becomes 25.
                                dCommissions = System.Math.Min(dCommissions, (mdMaxCommission * dPrice * System.Math.Abs(dQuantity)) / 100)
                        End Select
                    End If
                    ' The floor is applied last and is flat. With a cap of 5 and a floor of 8, the
                    ' result is 8.
                    If mbMinCommissionEnabled Then dCommissions = System.Math.Max(dCommissions, mdMinCommission)

                ' Funds pay the base figure once per fill whatever the quantity. With Percent it
                ' is a percentage of the unit price, not of the trade value.
                Case enuSymbolType.enuSymbolTypeFund

                    Select Case mnCommissionTypeFunds
                        Case enuCalculationMethod.enuCalculationMethodNet

                            dCommissions = mdCommissionFunds

                        Case enuCalculationMethod.enuCalculationMethodPercent

                            dCommissions = (mdCommissionFunds / 100#) * dPrice

                    End Select

                Case enuSymbolType.enuSymbolTypeOption

                    ' Example: 0.75 per contract, 10 contracts, plus 1 per trade gives 0.75 × 10 +
                    ' 1 = 8.5. No cap or floor is applied.
                    dCommissions = (mdCommissionOptionsPerContract * Math.Abs(dQuantity)) + mdCommissionOptionsPerTrade

                ' Commodities and futures share the futures settings and have no tiers, cap or
                ' floor.
                Case enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFuture

                    Select Case mnCommissionTypeFutures
                        Case enuCalculationMethod.enuCalculationMethodNet

                            dCommissions = mdCommissionFutures

                        Case enuCalculationMethod.enuCalculationMethodPercent

                            dCommissions = (mdCommissionFutures / 100#) * dPrice

                    End Select

                    ' Per contract scales the base figure by absolute quantity; per trade keeps it
                    ' once. An unknown reference leaves the base figure unscaled.
                    Select Case mnCommissionReferenceFutures
                        Case enuCommissionReference.enuTrade

                        Case enuCommissionReference.enuShareContract
                            dCommissions *= Math.Abs(dQuantity)
                    End Select
                ' Forex is charged only on entry, so exits return 0. The rate comes from
                ' CalculateForexCommissions for this price and is multiplied by the absolute
                ' quantity divided by oProfitData.PriceFactor.
                Case enuSymbolType.enuSymbolTypeForex
                    If bEntry Then
                        dCommissions = CalculateForexCommissions(oProfitData, dPrice) * System.Math.Abs(dQuantity / oProfitData.PriceFactor)
                    End If
            End Select

            ' Assigned only once every branch has finished. If an exception is caught above, the
            ' function returns 0, its default value.
            CalculateCommissions = dCommissions

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' Logged the same way as the getters. A caller cannot tell a logged failure from a
            ' genuine zero commission.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
