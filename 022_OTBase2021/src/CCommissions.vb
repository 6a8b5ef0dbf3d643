' Holds one broker cost profile and turns it into the commission for a single trade: flat or
' percent commissions for stocks, funds and futures, per-contract and per-trade amounts for
' options, and slippage settings for each asset class. Settings come in through the properties,
' through SetCommissions copying another ICommissions, or through FromBinary reading a stream that
' ToBinary wrote. The binary pair carries only the commission settings, so slippage values come
' only from the properties or from SetCommissions. CalculateCommissions picks a branch by symbol
' type and reads only commission fields, so slippage is stored and copied here but never used in a
' calculation. Option Strict Off is what lets FromBinary assign Int16 reads straight to enum
' fields.
Option Strict Off
Option Explicit On

Public Class CCommissions
    Implements ICommissions

#Region "Member variables"
    'Commission parameters
    Private mdCommissionStocks As Double
    ''' <summary>
    ''' Net makes mdCommissionStocks a flat amount and Percent makes it a percent of the price; any
    ''' other value leaves the first stock step at 0.
    ''' </summary>
    Private mnCommissionTypeStocks As enuCalculationMethod
    ''' <summary>
    ''' ShareContract multiplies the stock commission by the absolute quantity, or splits it for the
    ''' incremental case; Trade keeps one amount for the whole order.
    ''' </summary>
    Private mnCommissionReferenceStocks As enuCommissionReference
    ''' <summary>
    ''' The cap is applied after the quantity step and before the minimum, so a minimum set above
    ''' the maximum still wins.
    ''' </summary>
    Private mbMaxCommissionEnabled As Boolean 'Is commission limited by a maximum value
    Private mdMaxCommission As Double
    ''' <summary>
    ''' Net caps at mdMaxCommission itself, while Percent caps at that percent of price times
    ''' absolute quantity.
    ''' </summary>
    Private mnMaxCommissionType As enuCalculationMethod
    Private mbMinCommissionEnabled As Boolean 'Will only commissions higher than minimum be used?...
    ''' <summary>
    ''' A flat floor with no calculation type, compared only with the final stock commission and
    ''' never with funds, options, futures or forex.
    ''' </summary>
    Private mdMinCommission As Double
    ''' <summary>
    ''' Read only when the stock reference is ShareContract; with Trade the incremental settings
    ''' have no effect.
    ''' </summary>
    Private mbIncrementalCommissionEnabled As Boolean
    Private mdIncrementalCommission As Double
    ''' <summary>
    ''' Net charges mdIncrementalCommission for each share beyond the limit, and Percent charges
    ''' that percent of the price for each share beyond it.
    ''' </summary>
    Private mnIncrementalCommissionType As enuCalculationMethod
    Private mnIncrementalCommissionLimit As Integer 'If the quantity traded is bigger than the limit, commission gets calculated incrementally
    ''' <summary>
    ''' The fund commission is never multiplied by quantity and gets no maximum, minimum or
    ''' incremental handling.
    ''' </summary>
    Private mdCommissionFunds As Double
    Private mnCommissionTypeFunds As enuCalculationMethod
    ''' <summary>
    ''' Multiplied by the absolute quantity and added to the per-trade amount, on entry and exit
    ''' alike, because the options branch does not check bEntry.
    ''' </summary>
    Private mdCommissionOptionsPerContract As Double
    Private mdCommissionOptionsPerTrade As Double
    Private mdCommissionFutures As Double
    ''' <summary>
    ''' Uses the same Net and Percent rules as stocks, but futures have no incremental split, cap or
    ''' floor.
    ''' </summary>
    Private mnCommissionTypeFutures As enuCalculationMethod
    Private mnCommissionReferenceFutures As enuCommissionReference

    'Slippage parameters
    Private mdSlippageStocks As Double
    ''' <summary>
    ''' Slippage fields are set through the properties and copied by SetCommissions, but neither
    ''' CalculateCommissions nor the binary stream reads or writes them.
    ''' </summary>
    Private mnSlippageTypeStocks As enuCalculationMethod
    Private mdSlippageFunds As Double
    Private mnSlippageTypeFunds As enuCalculationMethod
    Private mdSlippageoptions As Double
    Private mnSlippageTypeOptions As enuCalculationMethod
    Private mdSlippageFutures As Double
    Private mnSlippageTypeFutures As enuCalculationMethod
#End Region

#Region "Constants"
    Private Const SECTION As String = "Profit Calculation"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Each getter has this shape. The Try reads the field and the When filter decides whether to
    ''' catch. If FilterNativeException returns False, the exception goes to the caller without
    ''' being logged. If it catches, LogError records the exception and the getter returns the
    ''' default for its type. Setters store any value as given, with no range or enum check.
    ''' </summary>
    Public Property CommissionStocks() As Double Implements ICommissions.CommissionStocks
        Get
            ' sError is passed to the filter and then appended under the native exception heading,
            ' so the log joins the managed stack trace with the native details.
            Dim sError As String = String.Empty
            Try
                CommissionStocks = mdCommissionStocks
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdCommissionStocks = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by the first stock step; a value other than Net or Percent makes that step yield 0, and
    ''' the later multiplication keeps it at 0.
    ''' </summary>
    Public Property CommissionTypeStocks() As enuCalculationMethod Implements ICommissions.CommissionTypeStocks
        Get
            Dim sError As String = String.Empty
            Try
                CommissionTypeStocks = mnCommissionTypeStocks
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnCommissionTypeStocks = Value
        End Set
    End Property

    ''' <summary>
    ''' Chooses between the per-share or incremental path and a single per-order amount in the stock
    ''' branch.
    ''' </summary>
    Public Property CommissionReferenceStocks() As enuCommissionReference Implements ICommissions.CommissionReferenceStocks
        Get
            Dim sError As String = String.Empty
            Try
                CommissionReferenceStocks = mnCommissionReferenceStocks
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCommissionReference)
            mnCommissionReferenceStocks = Value
        End Set
    End Property

    ''' <summary>
    ''' Only the stock branch reads this flag; funds, options, futures and forex are never capped.
    ''' </summary>
    Public Property MaxCommissionEnabled() As Boolean Implements ICommissions.MaxCommissionEnabled
        Get
            Dim sError As String = String.Empty
            Try
                MaxCommissionEnabled = mbMaxCommissionEnabled
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbMaxCommissionEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Read through MaxCommissionType: an amount for Net, or a percent of price times absolute
    ''' quantity for Percent.
    ''' </summary>
    Public Property MaxCommission() As Double Implements ICommissions.MaxCommission
        Get
            Dim sError As String = String.Empty
            Try
                MaxCommission = mdMaxCommission
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdMaxCommission = Value
        End Set
    End Property

    ''' <summary>
    ''' Any value other than Net or Percent leaves the stock commission uncapped even when the
    ''' maximum is enabled, because the cap Select has no Case Else.
    ''' </summary>
    Public Property MaxCommissionType() As enuCalculationMethod Implements ICommissions.MaxCommissionType
        Get
            Dim sError As String = String.Empty
            Try
                MaxCommissionType = mnMaxCommissionType
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnMaxCommissionType = Value
        End Set
    End Property

    ''' <summary>
    ''' Checked after the cap, so an enabled minimum is the last word on the stock commission.
    ''' </summary>
    Public Property MinCommissionEnabled() As Boolean Implements ICommissions.MinCommissionEnabled
        Get
            Dim sError As String = String.Empty
            Try
                MinCommissionEnabled = mbMinCommissionEnabled
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbMinCommissionEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Compared as a plain amount, whether the commission itself was computed as Net or Percent.
    ''' </summary>
    Public Property MinCommission() As Double Implements ICommissions.MinCommission
        Get
            Dim sError As String = String.Empty
            Try
                MinCommission = mdMinCommission
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdMinCommission = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes effect only when the absolute quantity is strictly above IncrementalCommissionLimit
    ''' and the stock reference is ShareContract.
    ''' </summary>
    Public Property IncrementalCommissionEnabled() As Boolean Implements ICommissions.IncrementalCommissionEnabled
        Get
            Dim sError As String = String.Empty
            Try
                IncrementalCommissionEnabled = mbIncrementalCommissionEnabled
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Boolean)
            mbIncrementalCommissionEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Applied only to the shares beyond the limit; the shares up to the limit keep the first-step
    ''' per-share rate.
    ''' </summary>
    Public Property IncrementalCommission() As Double Implements ICommissions.IncrementalCommission
        Get
            Dim sError As String = String.Empty
            Try
                IncrementalCommission = mdIncrementalCommission
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdIncrementalCommission = Value
        End Set
    End Property

    ''' <summary>
    ''' A value other than Net or Percent adds nothing for the shares beyond the limit, so only the
    ''' limit's worth of shares is charged.
    ''' </summary>
    Public Property IncrementalCommissionType() As enuCalculationMethod Implements ICommissions.IncrementalCommissionType
        Get
            Dim sError As String = String.Empty
            Try
                IncrementalCommissionType = mnIncrementalCommissionType
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnIncrementalCommissionType = Value
        End Set
    End Property

    ''' <summary>
    ''' An Integer compared with Math.Abs(dQuantity); a limit of 0 sends every nonzero quantity down
    ''' the incremental path.
    ''' </summary>
    Public Property IncrementalCommissionLimit() As Integer Implements ICommissions.IncrementalCommissionLimit
        Get
            Dim sError As String = String.Empty
            Try
                IncrementalCommissionLimit = mnIncrementalCommissionLimit
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Integer)
            mnIncrementalCommissionLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Used in the fund branch as a flat amount or as a percent of one unit's price, never
    ''' multiplied by quantity.
    ''' </summary>
    Public Property CommissionFunds() As Double Implements ICommissions.CommissionFunds
        Get
            Dim sError As String = String.Empty
            Try
                CommissionFunds = mdCommissionFunds
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdCommissionFunds = Value
        End Set
    End Property

    ''' <summary>
    ''' Net or Percent for funds; any other value makes the fund commission 0.
    ''' </summary>
    Public Property CommissionTypeFunds() As enuCalculationMethod Implements ICommissions.CommissionTypeFunds
        Get
            Dim sError As String = String.Empty
            Try
                CommissionTypeFunds = mnCommissionTypeFunds
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnCommissionTypeFunds = Value
        End Set
    End Property

    ''' <summary>
    ''' Multiplied by the absolute quantity, so a quantity of -10 at 0.65 gives 6.5 before the
    ''' per-trade part.
    ''' </summary>
    Public Property CommissionOptionsPerContract() As Double Implements ICommissions.CommissionOptionsPerContract
        Get
            Dim sError As String = String.Empty
            Try
                CommissionOptionsPerContract = mdCommissionOptionsPerContract
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdCommissionOptionsPerContract = Value
        End Set
    End Property

    ''' <summary>
    ''' Added once per call whatever the quantity, including a quantity of 0.
    ''' </summary>
    Public Property CommissionOptionsPerTrade() As Double Implements ICommissions.CommissionOptionsPerTrade
        Get
            Dim sError As String = String.Empty
            Try
                CommissionOptionsPerTrade = mdCommissionOptionsPerTrade
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdCommissionOptionsPerTrade = Value
        End Set
    End Property

    ''' <summary>
    ''' Read as a flat amount or as a percent of price, depending on CommissionTypeFutures.
    ''' </summary>
    Public Property CommissionFutures() As Double Implements ICommissions.CommissionFutures
        Get
            Dim sError As String = String.Empty
            Try
                CommissionFutures = mdCommissionFutures
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdCommissionFutures = Value
        End Set
    End Property

    ''' <summary>
    ''' Covers futures, future spreads and commodities alike, since they share one branch.
    ''' </summary>
    Public Property CommissionTypeFutures() As enuCalculationMethod Implements ICommissions.CommissionTypeFutures
        Get
            Dim sError As String = String.Empty
            Try
                CommissionTypeFutures = mnCommissionTypeFutures
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnCommissionTypeFutures = Value
        End Set
    End Property

    ''' <summary>
    ''' ShareContract multiplies by the absolute quantity; Trade keeps one amount per order.
    ''' </summary>
    Public Property CommissionReferenceFutures() As enuCommissionReference Implements ICommissions.CommissionReferenceFutures
        Get
            Dim sError As String = String.Empty
            Try
                CommissionReferenceFutures = mnCommissionReferenceFutures
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCommissionReference)
            mnCommissionReferenceFutures = Value
        End Set
    End Property

    ''' <summary>
    ''' Held and copied only; no calculation in this class reads any slippage value.
    ''' </summary>
    Public Property SlippageStocks() As Double Implements ICommissions.SlippageStocks
        Get
            Dim sError As String = String.Empty
            Try
                SlippageStocks = mdSlippageStocks
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdSlippageStocks = Value
        End Set
    End Property

    Public Property SlippageTypeStocks() As enuCalculationMethod Implements ICommissions.SlippageTypeStocks
        Get
            Dim sError As String = String.Empty
            Try
                SlippageTypeStocks = mnSlippageTypeStocks
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnSlippageTypeStocks = Value
        End Set
    End Property

    Public Property SlippageFunds() As Double Implements ICommissions.SlippageFunds
        Get
            Dim sError As String = String.Empty
            Try
                SlippageFunds = mdSlippageFunds
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdSlippageFunds = Value
        End Set
    End Property

    Public Property SlippageTypeFunds() As enuCalculationMethod Implements ICommissions.SlippageTypeFunds
        Get
            Dim sError As String = String.Empty
            Try
                SlippageTypeFunds = mnSlippageTypeFunds
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnSlippageTypeFunds = Value
        End Set
    End Property

    Public Property SlippageOptions() As Double Implements ICommissions.SlippageOptions
        Get
            Dim sError As String = String.Empty
            Try
                SlippageOptions = mdSlippageoptions
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdSlippageoptions = Value
        End Set
    End Property

    Public Property SlippageTypeOptions() As enuCalculationMethod Implements ICommissions.SlippageTypeOptions
        Get
            Dim sError As String = String.Empty
            Try
                SlippageTypeOptions = mnSlippageTypeOptions
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnSlippageTypeOptions = Value
        End Set
    End Property

    Public Property SlippageFutures() As Double Implements ICommissions.SlippageFutures
        Get
            Dim sError As String = String.Empty
            Try
                SlippageFutures = mdSlippageFutures
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As Double)
            mdSlippageFutures = Value
        End Set
    End Property

    Public Property SlippageTypeFutures() As enuCalculationMethod Implements ICommissions.SlippageTypeFutures
        Get
            Dim sError As String = String.Empty
            Try
                SlippageTypeFutures = mnSlippageTypeFutures
            Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
            End Try
        End Get
        Set(Value As enuCalculationMethod)
            mnSlippageTypeFutures = Value
        End Set
    End Property

#End Region

#Region "Save & Load"
    ''' <summary>
    ''' Writes the commission settings as 8 doubles (64 bytes), 7 shorts (14 bytes), 3 booleans (3
    ''' bytes) and one Int32 (4 bytes), 85 bytes in all, in a fixed order that FromBinary must read
    ''' back exactly. Slippage is not part of this layout.
    ''' </summary>
    Private Sub ICommissions_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements ICommissions.ToBinary
        oWriter.Write(mdCommissionStocks)
        ' CShort narrows each enum to two bytes, so an enum value outside the Int16 range would
        ' throw an OverflowException here.
        oWriter.Write(CShort(mnCommissionTypeStocks))
        oWriter.Write(CShort(mnCommissionReferenceStocks))

        ' The incremental group is written before the maximum and minimum, unlike the field
        ' declaration order, and FromBinary follows this sequence rather than the declarations.
        oWriter.Write(mbIncrementalCommissionEnabled)
        oWriter.Write(mdIncrementalCommission)
        oWriter.Write(CShort(mnIncrementalCommissionType))
        ' Written as a four-byte Int32 to match the ReadInt32 in FromBinary.
        oWriter.Write(mnIncrementalCommissionLimit)

        oWriter.Write(mbMaxCommissionEnabled)
        oWriter.Write(mdMaxCommission)
        oWriter.Write(CShort(mnMaxCommissionType))
        oWriter.Write(mbMinCommissionEnabled)
        oWriter.Write(mdMinCommission)

        ' Futures come before the two options amounts here, and the reader mirrors that order.
        oWriter.Write(mdCommissionFunds)
        oWriter.Write(CShort(mnCommissionTypeFunds))
        oWriter.Write(mdCommissionFutures)
        oWriter.Write(CShort(mnCommissionTypeFutures))
        oWriter.Write(CShort(mnCommissionReferenceFutures))
        oWriter.Write(mdCommissionOptionsPerContract)
        oWriter.Write(mdCommissionOptionsPerTrade)
    End Sub

    ''' <summary>
    ''' Reads the same 85 bytes in the same order as ToBinary and has no Try. A short stream throws
    ''' EndOfStreamException from the reader, leaving the fields read so far replaced and the rest
    ''' unchanged. Slippage fields keep whatever values they had before the call.
    ''' </summary>
    Private Sub ICommissions_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements ICommissions.FromBinary
        mdCommissionStocks = oReader.ReadDouble
        ' ReadInt16 returns a Short, which Option Strict Off lets VB convert to the enum
        ' implicitly. No check confirms that the number is a defined member, so an unknown value
        ' falls into the Case Else branches of CalculateCommissions.
        mnCommissionTypeStocks = oReader.ReadInt16
        mnCommissionReferenceStocks = oReader.ReadInt16

        ' One byte is read as a Boolean, matching BinaryWriter.Write(Boolean) in ToBinary.
        mbIncrementalCommissionEnabled = oReader.ReadBoolean
        mdIncrementalCommission = oReader.ReadDouble
        mnIncrementalCommissionType = oReader.ReadInt16
        ' ReadInt32 consumes four bytes; reading it as Int16 would shift every later field.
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

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Copies every commission and slippage field from another ICommissions through its properties,
    ''' so an implementation whose getters compute values passes on the computed values. All fields
    ''' are value types, so afterwards the two objects share no state.
    ''' </summary>
    Public Sub SetCommissions(ByVal oCommissions As ICommissions) Implements ICommissions.SetCommissions
        Dim sError As String = String.Empty

        Try
            ' If a property read throws partway through, the fields already assigned keep their
            ' new values and the rest keep their old ones; a Nothing argument fails at the first
            ' read.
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

                ' This is the only path besides the property setters that moves slippage settings
                ' between objects.
                mdSlippageStocks = .SlippageStocks
                mnSlippageTypeStocks = .SlippageTypeStocks
                mdSlippageFunds = .SlippageFunds
                mnSlippageTypeFunds = .SlippageTypeFunds
                mdSlippageoptions = .SlippageOptions
                mnSlippageTypeOptions = .SlippageTypeOptions
                mdSlippageFutures = .SlippageFutures
                mnSlippageTypeFutures = .SlippageTypeFutures

            End With

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Will calculate the commissions for the trade
    ''' </summary>
    ''' <param name="oProfitData"></param>
    ''' <param name="nSymbolType"></param>
    ''' <param name="dQuantity"></param>
    ''' <param name="dPrice"></param>
    ''' <param name="bEntry">Some commission types only pay comm on opening orders</param>
    ''' <returns></returns>
    Public Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double Implements ICommissions.CalculateCommissions

        ' Starts at 0, so any branch or Case Else that assigns nothing returns 0.
        Dim dCommission As Double
        Dim dIncrementalCommission As Double
        Dim sError As String = String.Empty

        Try
            ' An invalid symbol type returns 0 at once, before any setting is read.
            If nSymbolType = enuSymbolType.enuSymbolTypeInvalid Then
                CalculateCommissions = 0
                Exit Function
            End If

            Select Case nSymbolType
                ' Stocks, groups, indexes, stock spreads and composites all share the stock
                ' settings, including incremental, maximum and minimum.
                Case enuSymbolType.enuSymbolTypeStock, enuSymbolType.enuSymbolTypeGroup, enuSymbolType.enuSymbolTypeIndex, enuSymbolType.enuSymbolTypeStockSpread, enuSymbolType.enuSymbolTypeComposite 'shares

                    'Calculate commission (1st)
                    Select Case mnCommissionTypeStocks
                        Case enuCalculationMethod.enuCalculationMethodNet
                            ' Net: the stock amount is a per-share or per-order figure, depending
                            ' on the reference chosen next.
                            dCommission = mdCommissionStocks
                        Case enuCalculationMethod.enuCalculationMethodPercent
                            ' Percent of one unit's price: 0.1 percent at a price of 50 gives 0.1
                            ' / 100 * 50 = 0.05 per share, and 200 shares then give 10.
                            dCommission = mdCommissionStocks / 100 * dPrice
                        Case Else
                            'not valid
                    End Select

                    'Calculate commission based on mode according to value and multiply by quantity (2nd)
                    Select Case mnCommissionReferenceStocks
                        ' The incremental path runs only when it is enabled and the absolute
                        ' quantity is strictly above the limit; a quantity exactly equal to the
                        ' limit takes the plain per-share branch.
                        Case enuCommissionReference.enuShareContract

                            'Handle incremental commissions... which is like a fixed commission and once a limit is exceeded pre-set commissions apply
                            If mbIncrementalCommissionEnabled And (Math.Abs(dQuantity) > mnIncrementalCommissionLimit) Then

                                'First get the part that applies to the fixed component
                                dCommission = dCommission * mnIncrementalCommissionLimit

                                'and add the incremental part
                                Select Case mnIncrementalCommissionType
                                    Case enuCalculationMethod.enuCalculationMethodNet
                                        ' Net example: 0.02 per share, limit 100, incremental
                                        ' 0.01, quantity 250. The fixed part is 0.02 * 100 = 2 and
                                        ' the extra part is 0.01 * 150 = 1.5, for a total of 3.5.
                                        dIncrementalCommission = mdIncrementalCommission * (Math.Abs(dQuantity) - mnIncrementalCommissionLimit)
                                    Case enuCalculationMethod.enuCalculationMethodPercent
                                        ' Percent example: 0.1 percent at a price of 20 with 150
                                        ' shares beyond the limit gives 0.1 * 150 / 100 * 20 = 3.
                                        dIncrementalCommission = (mdIncrementalCommission * (Math.Abs(dQuantity) - mnIncrementalCommissionLimit)) / 100 * dPrice
                                    Case Else
                                        'not valid
                                End Select

                                ' The fixed part was already multiplied by the limit, so this sum
                                ' is the complete commission before the cap and floor.
                                dCommission += dIncrementalCommission
                            Else
                                ' Math.Abs makes buys and sells, or long and short, cost the same:
                                ' -500 shares at 0.01 gives 5.
                                dCommission = dCommission * Math.Abs(dQuantity)
                            End If

                        ' With Trade, the first-step value stands for the whole order; under
                        ' Percent it is a percent of one unit's price, not of the trade value.
                        Case enuCommissionReference.enuTrade
                            'Means nothing
                        Case Else
                            'not valid
                    End Select

                    ' Apply maximum, if enabled
                    If mbMaxCommissionEnabled Then
                        ' A cap type other than Net or Percent leaves dCommission unchanged.
                        Select Case mnMaxCommissionType
                            Case enuCalculationMethod.enuCalculationMethodNet
                                ' Example: a computed 5 with a Net maximum of 3 becomes 3.
                                dCommission = Math.Min(dCommission, mdMaxCommission)
                            Case enuCalculationMethod.enuCalculationMethodPercent
                                ' Example: a 1 percent cap at a price of 50 on 200 shares allows
                                ' at most 1 * 50 * 200 / 100 = 100.
                                dCommission = Math.Min(dCommission, mdMaxCommission * dPrice * System.Math.Abs(dQuantity) / 100)
                        End Select
                    End If

                    ' Apply minimum, if enabled
                    If mbMinCommissionEnabled Then
                        ' Runs after the cap: a capped 3 with a minimum of 4 becomes 4.
                        dCommission = Math.Max(dCommission, mdMinCommission)
                    End If

                    'Mutual funds
                Case enuSymbolType.enuSymbolTypeFund

                    'Calculate commission (only forward type)
                    Select Case mnCommissionTypeFunds
                        ' Fund commission is charged once per call whatever the quantity.
                        Case enuCalculationMethod.enuCalculationMethodNet
                            dCommission = mdCommissionFunds
                        Case enuCalculationMethod.enuCalculationMethodPercent
                            ' Example: 2 percent at a price of 30 gives 0.6.
                            dCommission = mdCommissionFunds / 100 * dPrice
                        Case Else
                            'not valid
                    End Select

                Case enuSymbolType.enuSymbolTypeOption 'options
                    ' Example: 0.65 per contract, 1 per trade, quantity -10 gives 0.65 * 10 + 1 =
                    ' 7.5.
                    dCommission = mdCommissionOptionsPerContract * Math.Abs(dQuantity) + mdCommissionOptionsPerTrade

                Case enuSymbolType.enuSymbolTypeFuture, enuSymbolType.enuSymbolTypeFutureSpread, enuSymbolType.enuSymbolTypeCommodity 'futures
                    ' The first step for futures matches the stock rules; a value other than Net
                    ' or Percent leaves 0.
                    Select Case mnCommissionTypeFutures
                        Case enuCalculationMethod.enuCalculationMethodNet
                            dCommission = mdCommissionFutures
                        Case enuCalculationMethod.enuCalculationMethodPercent
                            dCommission = mdCommissionFutures / 100 * dPrice
                        Case Else
                            'not valid
                    End Select

                    'Is commission per contract?
                    Select Case mnCommissionReferenceFutures
                        Case enuCommissionReference.enuTrade
                            'Means nothing
                        Case enuCommissionReference.enuShareContract
                            ' Example: a Net 2.5 per contract on -4 contracts gives 10.
                            dCommission = dCommission * Math.Abs(dQuantity)
                        Case Else
                            'not valid
                    End Select

                Case enuSymbolType.enuSymbolTypeForex
                    ' Forex is charged only on entry, so an exit call returns 0. Only this branch
                    ' dereferences oProfitData, so a Nothing argument matters only for forex.
                    If bEntry Then 'Forex just spread
                        ' The amount per PriceFactor units comes from CalculateForexCommissions
                        ' and is scaled by the quantity in those units: a quantity of 20000 with a
                        ' PriceFactor of 10000 doubles it.
                        dCommission = modBrokerSDK.CalculateForexCommissions(oProfitData, dPrice) * Math.Abs(dQuantity / oProfitData.PriceFactor)
                    End If

                ' Any other symbol type leaves dCommission at 0.
                Case Else 'Skip non-supported symbol types
            End Select

            ' This is the only assignment of the result after the early exit, so an exception
            ' caught before it makes the function return 0.
            CalculateCommissions = dCommission

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sError)
            ' The caught exception is logged and not rethrown, so the caller gets 0 rather than an
            ' error.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, False)
        End Try
    End Function
#End Region

End Class
