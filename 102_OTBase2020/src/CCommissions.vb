' Stores commission and slippage settings for stocks, funds, options and futures, exposes each
' setting as an ICommissions property, and turns the commission settings into a commission amount
' for one order in CalculateCommissions. Every setting lives in a private field of the instance.
' SetCommissions fills these fields from another ICommissions. ToBinary and FromBinary save and
' reload the commission fields in one fixed order. Property getters, SetCommissions and
' CalculateCommissions wrap their work in a Catch with a When filter, so native exception details
' gathered by FilterNativeException are added to the logged stack trace.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' There is no constructor, so a new instance starts with every amount at 0, every flag False and
''' every enum field at the underlying value 0 of its enum type. In CalculateCommissions, a
''' calculation-method value that is neither Net nor Percent leaves the base commission at 0.
''' </summary>
Public Class CCommissions
    Implements ICommissions

    ''' <summary>
    ''' The base stock commission. A Net method makes it a flat amount. A Percent method makes it a
    ''' percent of the price. It is multiplied by the absolute quantity only when the stock
    ''' reference is ShareContract.
    ''' </summary>
    Private mdCommissionStocks As Double
    Private mnCommissionTypeStocks As enuCalculationMethod
    Private mnCommissionReferenceStocks As enuCommissionReference
    ''' <summary>
    ''' Cap on the stock commission. When enabled it is applied before the minimum. A Net type makes
    ''' it a flat amount. A Percent type makes it a percent of price times absolute quantity.
    ''' </summary>
    Private mbMaxCommissionEnabled As Boolean
    Private mdMaxCommission As Double
    Private mnMaxCommissionType As enuCalculationMethod
    ''' <summary>
    ''' Floor on the stock commission. It has no type field, so it is always a flat amount. It is
    ''' applied after the cap, so it wins when it lies above the cap. For example, a cap of 5 and a
    ''' minimum of 8 give 8.
    ''' </summary>
    Private mbMinCommissionEnabled As Boolean
    Private mdMinCommission As Double
    ''' <summary>
    ''' Tiered stock pricing. When enabled and the absolute quantity exceeds the limit, the first
    ''' limit units pay the base rate and only the units above the limit pay this rate. This applies
    ''' only with the ShareContract reference.
    ''' </summary>
    Private mbIncrementalCommissionEnabled As Boolean
    Private mdIncrementalCommission As Double
    Private mnIncrementalCommissionType As enuCalculationMethod
    ''' <summary>
    ''' Integer unit threshold for the tiered rate. The comparison is strictly greater than, so a
    ''' quantity equal to the limit is charged wholly at the base rate.
    ''' </summary>
    Private mnIncrementalCommissionLimit As Integer

    ''' <summary>
    ''' The fund commission is charged per order. CalculateCommissions never multiplies it by the
    ''' quantity.
    ''' </summary>
    Private mdCommissionFunds As Double
    Private mnCommissionTypeFunds As enuCalculationMethod

    ''' <summary>
    ''' The option commission is the per-contract amount times the absolute quantity, plus a fixed
    ''' per-trade amount. No calculation method or reference applies to options.
    ''' </summary>
    Private mdCommissionOptionsPerContract As Double
    Private mdCommissionOptionsPerTrade As Double

    ''' <summary>
    ''' Futures, commodities and future spreads use these settings. The method and reference work as
    ''' they do for stocks, but there is no tiered rate, cap or minimum.
    ''' </summary>
    Private mdCommissionFutures As Double
    Private mnCommissionTypeFutures As enuCalculationMethod
    Private mnCommissionReferenceFutures As enuCommissionReference

    ''' <summary>
    ''' The slippage amount and method for each asset class are exposed through properties and
    ''' copied by SetCommissions. Neither CalculateCommissions nor the binary stream reads or writes
    ''' them.
    ''' </summary>
    Private mdSlippageStocks As Double
    Private mnSlippageTypeStocks As enuCalculationMethod

    Private mdSlippageFunds As Double
    Private mnSlippageTypeFunds As enuCalculationMethod

    Private mdSlippageoptions As Double
    Private mnSlippageTypeOptions As enuCalculationMethod

    Private mdSlippageFutures As Double
    Private mnSlippageTypeFutures As enuCalculationMethod

    Private Const SECTION As String = "Profit Calculation"
    ''' <summary>
    ''' Every property follows this pattern: Set stores the value directly, and Get returns the
    ''' field inside a Try. The Catch runs only when FilterNativeException returns True for the
    ''' exception; otherwise the exception propagates to the caller.
    ''' </summary>
    Public Property CommissionStocks As Double Implements ICommissions.CommissionStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ' The value is returned by assigning to the property name. If the Catch runs
                ' before this assignment, the getter returns the type's default value: 0, False or
                ' enum value 0.
                CommissionStocks = mdCommissionStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                ' The text gathered by the filter in sNativeInfo is appended after the managed
                ' stack trace under a marker heading. The exception is then logged and not
                ' rethrown.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionStocks = Value
        End Set
    End Property

    ''' <summary>
    ''' Selects how CommissionStocks is read in CalculateCommissions. Net makes it a flat amount.
    ''' Percent makes it CommissionStocks / 100 * price.
    ''' </summary>
    Public Property CommissionTypeStocks As enuCalculationMethod Implements ICommissions.CommissionTypeStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeStocks = mnCommissionTypeStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnCommissionTypeStocks = Value
        End Set
    End Property
    ''' <summary>
    ''' ShareContract multiplies the stock commission by the absolute quantity, with tiered pricing
    ''' if enabled. Trade leaves it as one amount for the whole order.
    ''' </summary>
    Public Property CommissionReferenceStocks As enuCommissionReference Implements ICommissions.CommissionReferenceStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionReferenceStocks = mnCommissionReferenceStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCommissionReference)
            mnCommissionReferenceStocks = Value
        End Set
    End Property
    ''' <summary>
    ''' Only when this flag is True is MaxCommission applied, and only to the stock-like symbol
    ''' types.
    ''' </summary>
    Public Property MaxCommissionEnabled As Boolean Implements ICommissions.MaxCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommissionEnabled = mbMaxCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbMaxCommissionEnabled = Value
        End Set
    End Property

    Public Property MaxCommission As Double Implements ICommissions.MaxCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommission = mdMaxCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdMaxCommission = Value
        End Set
    End Property
    ''' <summary>
    ''' Net caps the commission at MaxCommission itself. Percent caps it at MaxCommission percent of
    ''' price times absolute quantity.
    ''' </summary>
    Public Property MaxCommissionType As enuCalculationMethod Implements ICommissions.MaxCommissionType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MaxCommissionType = mnMaxCommissionType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnMaxCommissionType = Value
        End Set
    End Property
    ''' <summary>
    ''' When True, CalculateCommissions raises any stock commission below MinCommission up to
    ''' MinCommission. This includes a commission of 0.
    ''' </summary>
    Public Property MinCommissionEnabled As Boolean Implements ICommissions.MinCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MinCommissionEnabled = mbMinCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbMinCommissionEnabled = Value
        End Set
    End Property
    Public Property MinCommission As Double Implements ICommissions.MinCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                MinCommission = mdMinCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdMinCommission = Value
        End Set
    End Property
    ''' <summary>
    ''' Tiered pricing needs this flag, the ShareContract reference and an absolute quantity above
    ''' IncrementalCommissionLimit, all at once.
    ''' </summary>
    Public Property IncrementalCommissionEnabled As Boolean Implements ICommissions.IncrementalCommissionEnabled
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionEnabled = mbIncrementalCommissionEnabled
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIncrementalCommissionEnabled = Value
        End Set
    End Property

    Public Property IncrementalCommission As Double Implements ICommissions.IncrementalCommission
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommission = mdIncrementalCommission
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdIncrementalCommission = Value
        End Set
    End Property
    ''' <summary>
    ''' Net charges IncrementalCommission per unit above the limit. Percent charges
    ''' IncrementalCommission / 100 * price per unit above the limit.
    ''' </summary>
    Public Property IncrementalCommissionType As enuCalculationMethod Implements ICommissions.IncrementalCommissionType
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionType = mnIncrementalCommissionType
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnIncrementalCommissionType = Value
        End Set
    End Property
    ''' <summary>
    ''' Stored as Int32 in the binary stream, unlike the enum settings, which are stored as Int16.
    ''' </summary>
    Public Property IncrementalCommissionLimit As Integer Implements ICommissions.IncrementalCommissionLimit
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                IncrementalCommissionLimit = mnIncrementalCommissionLimit
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            mnIncrementalCommissionLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Used for the Fund symbol type only, with CommissionTypeFunds choosing between a flat amount
    ''' and a percent of price.
    ''' </summary>
    Public Property CommissionFunds As Double Implements ICommissions.CommissionFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionFunds = mdCommissionFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionFunds = Value
        End Set
    End Property
    Public Property CommissionTypeFunds As enuCalculationMethod Implements ICommissions.CommissionTypeFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeFunds = mnCommissionTypeFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnCommissionTypeFunds = Value
        End Set
    End Property

    ''' <summary>
    ''' Multiplied by the absolute option quantity. CommissionOptionsPerTrade is then added once per
    ''' order.
    ''' </summary>
    Public Property CommissionOptionsPerContract As Double Implements ICommissions.CommissionOptionsPerContract
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionOptionsPerContract = mdCommissionOptionsPerContract
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionOptionsPerContract = Value
        End Set
    End Property
    Public Property CommissionOptionsPerTrade As Double Implements ICommissions.CommissionOptionsPerTrade
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionOptionsPerTrade = mdCommissionOptionsPerTrade
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionOptionsPerTrade = Value
        End Set
    End Property
    ''' <summary>
    ''' Read as a flat amount or as a percent of price, according to CommissionTypeFutures, for
    ''' commodity, future and future-spread symbols.
    ''' </summary>
    Public Property CommissionFutures As Double Implements ICommissions.CommissionFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionFutures = mdCommissionFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdCommissionFutures = Value
        End Set
    End Property
    Public Property CommissionTypeFutures As enuCalculationMethod Implements ICommissions.CommissionTypeFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionTypeFutures = mnCommissionTypeFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnCommissionTypeFutures = Value
        End Set
    End Property
    ''' <summary>
    ''' ShareContract multiplies the futures commission by the absolute quantity. Trade and any
    ''' other value leave it as one amount per order.
    ''' </summary>
    Public Property CommissionReferenceFutures As enuCommissionReference Implements ICommissions.CommissionReferenceFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                CommissionReferenceFutures = mnCommissionReferenceFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCommissionReference)
            mnCommissionReferenceFutures = Value
        End Set
    End Property
    ''' <summary>
    ''' Slippage settings have no effect on CalculateCommissions. A copy made by SetCommissions
    ''' keeps them, but a ToBinary and FromBinary round trip leaves the target's existing values in
    ''' place.
    ''' </summary>
    Public Property SlippageStocks As Double Implements ICommissions.SlippageStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageStocks = mdSlippageStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Double)
            mdSlippageStocks = Value
        End Set
    End Property

    Public Property SlippageTypeStocks As enuCalculationMethod Implements ICommissions.SlippageTypeStocks
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeStocks = mnSlippageTypeStocks
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnSlippageTypeStocks = Value
        End Set
    End Property

    Public Property SlippageFunds As Double Implements ICommissions.SlippageFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageFunds = mdSlippageFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Double)
            mdSlippageFunds = Value
        End Set
    End Property

    Public Property SlippageTypeFunds As enuCalculationMethod Implements ICommissions.SlippageTypeFunds
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeFunds = mnSlippageTypeFunds
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnSlippageTypeFunds = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by mdSlippageoptions, whose lower-case o differs from the property name.
    ''' </summary>
    Public Property SlippageOptions As Double Implements ICommissions.SlippageOptions
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageOptions = mdSlippageoptions
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As Double)
            mdSlippageoptions = Value
        End Set
    End Property

    Public Property SlippageTypeOptions As enuCalculationMethod Implements ICommissions.SlippageTypeOptions
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeOptions = mnSlippageTypeOptions
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnSlippageTypeOptions = Value
        End Set
    End Property

    Public Property SlippageFutures As Double Implements ICommissions.SlippageFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageFutures = mdSlippageFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            mdSlippageFutures = Value
        End Set
    End Property

    Public Property SlippageTypeFutures As enuCalculationMethod Implements ICommissions.SlippageTypeFutures
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SlippageTypeFutures = mnSlippageTypeFutures
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As enuCalculationMethod)
            mnSlippageTypeFutures = Value
        End Set
    End Property
    ''' <summary>
    ''' Writes the commission settings in a fixed order. Doubles take 8 bytes, enums are narrowed
    ''' with CShort to 2 bytes, Booleans take 1 byte and the limit takes 4 bytes. That is 8 doubles,
    ''' 7 shorts, 3 Booleans and 1 integer, 85 bytes in total. CShort throws if an enum value is
    ''' outside the Int16 range. There is no Try here, so writer exceptions reach the caller.
    ''' </summary>
    Private Sub ICommissions_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ICommissions.ToBinary
        With oWriter
            .Write(mdCommissionStocks)
            .Write(CShort(mnCommissionTypeStocks))
            .Write(CShort(mnCommissionReferenceStocks))
            ' The order differs from the field declarations: the incremental group comes before
            ' the max and min groups. FromBinary must read in exactly this sequence.
            .Write(mbIncrementalCommissionEnabled)
            .Write(mdIncrementalCommission)
            .Write(CShort(mnIncrementalCommissionType))
            .Write(mnIncrementalCommissionLimit)
            .Write(mbMaxCommissionEnabled)
            .Write(mdMaxCommission)
            .Write(CShort(mnMaxCommissionType))
            .Write(mbMinCommissionEnabled)
            .Write(mdMinCommission)
            .Write(mdCommissionFunds)
            .Write(CShort(mnCommissionTypeFunds))
            .Write(mdCommissionFutures)
            .Write(CShort(mnCommissionTypeFutures))
            .Write(CShort(mnCommissionReferenceFutures))

            ' The option amounts come last, after the futures fields. Any new field must be
            ' appended at the same position in both ToBinary and FromBinary to keep them aligned.
            .Write(mdCommissionOptionsPerContract)
            .Write(mdCommissionOptionsPerTrade)
        End With
    End Sub

    ''' <summary>
    ''' Reads back exactly what ToBinary wrote, in the same order and with the same widths. A short
    ''' stream makes a BinaryReader call throw EndOfStreamException partway through. The fields read
    ''' before that point have already been overwritten, and the remaining fields keep their old
    ''' values.
    ''' </summary>
    Private Sub ICommissions_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements ICommissions.FromBinary
        With oReader
            mdCommissionStocks = .ReadDouble
            ' With Option Strict Off, the Int16 read here converts implicitly to the enum type. No
            ' check is made that the number matches a defined member.
            mnCommissionTypeStocks = .ReadInt16
            mnCommissionReferenceStocks = .ReadInt16
            mbIncrementalCommissionEnabled = .ReadBoolean
            mdIncrementalCommission = .ReadDouble
            mnIncrementalCommissionType = .ReadInt16
            ' Must be ReadInt32 to match the Integer written by ToBinary. A 2-byte read here would
            ' shift every later field.
            mnIncrementalCommissionLimit = .ReadInt32
            mbMaxCommissionEnabled = .ReadBoolean
            mdMaxCommission = .ReadDouble
            mnMaxCommissionType = .ReadInt16
            mbMinCommissionEnabled = .ReadBoolean
            mdMinCommission = .ReadDouble
            mdCommissionFunds = .ReadDouble
            mnCommissionTypeFunds = .ReadInt16
            mdCommissionFutures = .ReadDouble
            mnCommissionTypeFutures = .ReadInt16
            mnCommissionReferenceFutures = .ReadInt16

            mdCommissionOptionsPerContract = .ReadDouble
            mdCommissionOptionsPerTrade = .ReadDouble

        End With
    End Sub

    ''' <summary>
    ''' Copies every private field from another ICommissions through its public properties, slippage
    ''' included, so the source can be any implementation. Fields are assigned one by one. If a
    ''' property read throws, the fields assigned before it are already changed and the rest keep
    ''' their old values.
    ''' </summary>
    Public Sub SetCommissions(ByVal oCommissions As ICommissions) Implements ICommissions.SetCommissions
        Dim sNativeInfo As String = String.Empty
        Try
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
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the commission for one order of dQuantity units at dPrice. The symbol type chooses
    ''' the rule. The sign of the quantity is ignored because every quantity use goes through
    ''' Math.Abs. bEntry matters only for forex.
    ''' </summary>
    Public Function CalculateCommissions(ByVal oProfitData As IProfitData, _
                                            ByVal nSymbolType As enuSymbolType,
                                            ByVal dQuantity As Double,
                                            ByVal dPrice As Double,
                                            ByVal bEntry As Boolean) As Double Implements ICommissions.CalculateCommissions
        Dim dCommissions As Double
        Dim dIncrementalCommissions As Double
        Dim sNativeInfo As String = String.Empty

        Try
            With Me

                ' An invalid symbol type returns 0 at once. Symbol types matched by no Case below
                ' also end with 0, because dCommissions starts at 0.
                If nSymbolType = enuSymbolType.enuSymbolTypeInvalid Then
                    CalculateCommissions = 0
                    Exit Function
                End If

                ' Stock, group, index, stock-spread and composite symbols share the stock
                ' settings, including the tiered rate, cap and minimum.
                Select Case nSymbolType
                    Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeGroup, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeStockSpread, enuSymbolType.enuSymbolTypeComposite
                        'stock commissions are calculated on ASSET Price and number of shares traded
                        'entries and exits are calculated separately

                        Select Case mnCommissionTypeStocks
                            Case enuCalculationMethod.enuCalculationMethodNet
                                dCommissions = mdCommissionStocks
                            Case enuCalculationMethod.enuCalculationMethodPercent
                                ' Example: a 0.1 percent rate at a price of 50 gives 0.1 / 100 *
                                ' 50 = 0.05 per unit before the reference step.
                                dCommissions = CDbl(mdCommissionStocks / 100 * dPrice)
                        End Select

                        Select Case mnCommissionReferenceStocks
                            Case enuCommissionReference.enuShareContract
                                ' The And operator evaluates both operands. Example: a rate of
                                ' 0.01, a limit of 500, a Net incremental rate of 0.005 and a
                                ' quantity of -1000 give 0.01*500 = 5, plus 0.005*(1000-500) =
                                ' 2.5, for 7.5 in total.
                                If (mbIncrementalCommissionEnabled And System.Math.Abs(dQuantity) > mnIncrementalCommissionLimit) Then
                                    dCommissions = dCommissions * mnIncrementalCommissionLimit

                                    Select Case mnIncrementalCommissionType
                                        Case enuCalculationMethod.enuCalculationMethodNet
                                            dIncrementalCommissions = CDbl(mdIncrementalCommission * (System.Math.Abs(dQuantity) - mnIncrementalCommissionLimit))
                                        Case enuCalculationMethod.enuCalculationMethodPercent
                                            dIncrementalCommissions = CDbl(mdIncrementalCommission * (System.Math.Abs(dQuantity) - mnIncrementalCommissionLimit) / 100 * dPrice)
                                    End Select

                                    dCommissions = dCommissions + dIncrementalCommissions
                                Else
                                    ' Without tiering, the per-unit amount is charged on every
                                    ' unit. Example: 0.05 * 200 shares = 10.
                                    dCommissions = dCommissions * System.Math.Abs(dQuantity)
                                End If
                            ' A Trade reference leaves dCommissions as computed above, so a
                            ' Percent method yields a percent of one unit's price.
                            Case enuCommissionReference.enuTrade

                        End Select

                        ' The cap is applied before the minimum. Continuing the tiered example, a
                        ' Net cap of 5 reduces 7.5 to 5.
                        If mbMaxCommissionEnabled Then

                            Select Case mnMaxCommissionType
                                Case enuCalculationMethod.enuCalculationMethodNet
                                    dCommissions = System.Math.Min(dCommissions, mdMaxCommission)
                                Case enuCalculationMethod.enuCalculationMethodPercent
                                    ' Example: a 1 percent cap at a price of 50 and a quantity of
                                    ' 200 gives a cap of 1*50*200/100 = 100.
                                    dCommissions = System.Math.Min(dCommissions, mdMaxCommission * dPrice * System.Math.Abs(dQuantity) / 100)
                            End Select
                        End If

                        ' Applied last, so the floor also lifts a commission of 0 from an
                        ' unmatched calculation method.
                        If mbMinCommissionEnabled Then
                            dCommissions = System.Math.Max(dCommissions, mdMinCommission)
                        End If
                    ' The fund commission is never multiplied by the quantity.
                    Case enuSymbolType.enuSymbolTypeFund
                        Select Case mnCommissionTypeFunds
                            Case enuCalculationMethod.enuCalculationMethodNet
                                dCommissions = mdCommissionFunds

                            Case enuCalculationMethod.enuCalculationMethodPercent
                                dCommissions = CDbl(mdCommissionFunds / 100 * dPrice)
                            Case Else

                        End Select

                    ' Example: 0.65 per contract on 10 contracts, plus 1 per trade, gives 0.65*10
                    ' + 1 = 7.5. The same amount is charged on entries and on exits.
                    Case enuSymbolType.enuSymbolTypeOption

                        'contract commissions apply on all option (buy, write) transactions

                        dCommissions = mdCommissionOptionsPerContract * System.Math.Abs(dQuantity) + mdCommissionOptionsPerTrade
                    ' Same method and reference logic as stocks, but there is no tiered rate, cap
                    ' or minimum here.
                    Case enuSymbolType.enuSymbolTypeCommodity, enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFutureSpread
                        Select Case mnCommissionTypeFutures
                            Case enuCalculationMethod.enuCalculationMethodNet
                                dCommissions = mdCommissionFutures
                            Case enuCalculationMethod.enuCalculationMethodPercent
                                dCommissions = CDbl(mdCommissionFutures / 100 * dPrice)
                        End Select

                        Select Case mnCommissionReferenceFutures
                            Case enuCommissionReference.enuShareContract
                                ' Example: a Net rate of 2.5 on 4 contracts gives 10.
                                dCommissions = dCommissions * System.Math.Abs(dQuantity)
                            Case enuCommissionReference.enuTrade
                            Case Else
                        End Select
                    Case enuSymbolType.enuSymbolTypeForex
                        ' Forex is charged only when bEntry is True. Exits return 0.
                        If bEntry Then
                            ' The price is narrowed to Single before CalculateForexCommissions is
                            ' called. The result is scaled by the absolute quantity divided by the
                            ' profit data's PriceFactor. For example, a quantity of 200000 with a
                            ' PriceFactor of 100000 multiplies the result by 2.
                            dCommissions = CalculateForexCommissions(oProfitData, CSng(dPrice)) * System.Math.Abs(dQuantity / oProfitData.PriceFactor)
                        End If

                End Select
            End With
            ' This is the only assignment of the result after the early exit. If the Catch runs,
            ' the function returns 0.
            CalculateCommissions = dCommissions

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' After logging, the exception is swallowed and the caller receives a commission of 0.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

End Class
