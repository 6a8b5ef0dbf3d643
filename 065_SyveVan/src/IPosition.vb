' Describes one position in one instrument for one account, with its list of transactions and its
' entry, exit, quantity and profit figures. Each transaction is a TypePositionTransaction row that
' is added, edited or deleted through the interface and read back by index or as an array.
' ToBinary and FromBinary carry the position through a BinaryWriter and BinaryReader, while Clone
' and CopyProperties duplicate it. Implementations must also be comparable.
Option Strict On
Option Explicit On 

Imports System
Imports System.Runtime.InteropServices

<Guid("3DEAE3D2-38F6-4AB3-B51C-0CD76CD0DF5F")> _
Public Interface IPosition
    Inherits IComparable

#Region "Transaction type"

    ''' <summary>
    ''' The structure carries its own Guid for COM, and its fields mirror the parameters of
    ''' AddTransaction one for one.
    ''' </summary>
    <Guid("2F28CB44-BC93-41CD-B99E-BE54CDA0707D")> _
    Structure TypePositionTransaction
        ''' <summary>
        ''' Marshals the order number as a COM BSTR whenever the structure crosses into unmanaged
        ''' code.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> _
        Public sOrderNumber As String
        Public dTransDate As Date
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' Quantity is a Single while prices and money amounts are Double, like the Single quantity
        ''' properties further down.
        ''' </summary>
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        Public dFees As Double
        Public dAmount As Double

    End Structure

#End Region

    ''' <summary>
    ''' Whatever ToBinary writes, FromBinary must read back in the same order and with the same
    ''' types, since a BinaryReader has no field markers to realign on.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Function Clone() As IPosition
    Sub CopyProperties(ByVal oPositionSource As IPosition)

    Sub AddTransaction(ByVal sOrderNumber As String, ByVal dTransDate As Date, _
                       ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
                       ByVal fQuantity As Single, ByVal dPrice As Double, _
                       ByVal dCommission As Double, ByVal dFees As Double, _
                       ByVal dAmount As Double)
    ''' <summary>
    ''' Transactions are addressed by an Int32 number here and in DeleteTransaction, the same type
    ''' that the Transaction property takes as its index.
    ''' </summary>
    Sub EditTransaction(ByVal nTransNumber As Int32, _
                         ByVal sOrderNumber As String, ByVal dTransDate As Date, _
                         ByVal nOrderAction As IOrder.enuOrderAction, ByVal nOrderType As IOrder.enuOrderType, _
                         ByVal fQuantity As Single, ByVal dPrice As Double, _
                         ByVal dCommission As Double, ByVal dAmount As Double)
    Sub DeleteTransaction(ByVal nTransNumber As Int32)

    Property AccountName() As String
    Property Symbol() As String
    Property Country() As String
    Property Exchange() As String
    Property SymbolType() As enuSymbolType

    ''' <summary>
    ''' A second instrument key in the same four-part form as Symbol, Country, Exchange and
    ''' SymbolType above.
    ''' </summary>
    Property UnderlyerSymbol() As String
    Property UnderlyerCountry() As String
    Property UnderlyerExchange() As String
    Property UnderlyerSymbolType() As enuSymbolType

    Property ManagerID() As String

    ' Advisor
    Property OptionContract() As IOption
    Property PriceFactor() As Double
    Property Margin() As Double
    Property Advisor() As Int32
    Property Memo() As String

    Property Periodicity() As enuPeriodicity
    Property Compression() As Int16

    Property EntryDate() As Date
    Property ExitDate() As Date
    Property EntryPrice() As Double
    Property ExitPrice() As Double
    Property BarEntryDate() As Date
    Property BarExitDate() As Date

    Property LastPrice() As Double
    Property AggregateQuantity() As Single
    Property CloseableQuantity() As Single
    Property PendingBuyQuantity() As Single
    Property PendingSellQuantity() As Single

    Property BarsInTrade() As Int32
    Property CurrentPL() As Double
    Property RealizedPL() As Double
    Property CurrentCommission() As Double

    ReadOnly Property NumTransactions() As Int32
    ''' <summary>
    ''' Returns the structure by value, so changing fields on the result leaves the stored
    ''' transaction untouched; EditTransaction is the member that takes new values.
    ''' </summary>
    ReadOnly Property Transaction(ByVal nIndex As Int32) As TypePositionTransaction
    ReadOnly Property Transactions() As TypePositionTransaction()

End Interface
