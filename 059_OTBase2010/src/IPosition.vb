' Declares the contract for a trading position: the instrument and its underlyer, entry and exit
' data, quantities, profit and loss, and a list of transaction records. Transactions are
' TypePositionTransaction values, changed through AddTransaction, EditTransaction and
' DeleteTransaction and read back one at a time or as an array. ToBinary and FromBinary persist
' the position through a BinaryWriter and BinaryReader, so an implementation must read fields in
' exactly the order it writes them. The interface and its nested structure carry fixed GUIDs for
' COM interop.
Option Strict On
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' It inherits the non-generic IComparable, so CompareTo takes Object.
''' </summary>
<Guid("2D14C44B-E9DD-4952-9EA7-20E22AFB90ED")>
Public Interface IPosition
    Inherits System.IComparable
    'Structures
    '********************************************
    <Guid("095528A4-EF01-4891-B34F-C1DD9AD12856")> Structure TypePositionTransaction
        ''' <summary>
        ''' When marshalled to unmanaged code, the order number is passed as a BSTR.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sOrderNumber As String
        Public dTransDate As Date
        Public nOrderAction As IOrder.enuOrderAction
        Public nOrderType As IOrder.enuOrderType
        ''' <summary>
        ''' Transaction quantity is Single, like the position's quantity properties, so the same
        ''' whole-number precision limit applies.
        ''' </summary>
        Public fQuantity As Single
        Public dPrice As Double
        Public dCommission As Double
        Public dAmount As Double
    End Structure
    '********************************************

    Sub ToBinary(oWriter As BinaryWriter)
    Sub FromBinary(oReader As BinaryReader)

    ''' <summary>
    ''' Clone returns a new position object, while CopyProperties fills an existing one from a
    ''' source position.
    ''' </summary>
    Function Clone() As IPosition
    Sub CopyProperties(oPositionSource As IPosition)

    Sub AddTransaction(sOrderNumber As String, dTransDate As Date, nOrderAction As IOrder.enuOrderAction, nOrderType As IOrder.enuOrderType, fQuantity As Single, dPrice As Double, dCommission As Double, dAmount As Double)
    Sub EditTransaction(nTransNumber As Integer, sOrderNumber As String, dTransDate As Date, nOrderAction As IOrder.enuOrderAction, nOrderType As IOrder.enuOrderType, fQuantity As Single, dPrice As Double, dCommission As Double, dAmount As Double)
    ''' <summary>
    ''' Transactions are addressed by nTransNumber here, while the Transaction property takes
    ''' nIndex.
    ''' </summary>
    Sub DeleteTransaction(nTransNumber As Integer)

    Property AccountName As String
    Property Symbol As String
    Property Country As String
    Property Exchange As String
    Property SymbolType As enuSymbolType
    Property UnderlyerSymbol As String
    Property UnderlyerCountry As String
    Property UnderlyerExchange As String
    Property UnderlyerSymbolType As enuSymbolType
    Property ManagerID As String
    Property OptionContract As IOption
    Property PriceFactor As Double
    Property Margin As Double
    Property Advisor As Integer
    Property Memo As String
    Property Periodicity As enuPeriodicity
    Property Compression As Short
    Property EntryDate As Date
    Property ExitDate As Date
    Property EntryPrice As Double
    Property ExitPrice As Double
    Property BarEntryDate As Date
    Property BarExitDate As Date
    Property LastPrice As Double
    ''' <summary>
    ''' Quantities are Single, which keeps whole numbers exact only up to 16,777,216.
    ''' </summary>
    Property AggregateQuantity As Single
    Property CloseableQuantity As Single
    Property PendingBuyQuantity As Single
    Property PendingSellQuantity As Single
    Property BarsInTrade As Integer
    Property CurrentPL As Double
    Property RealizedPL As Double
    Property CurrentCommission As Double
    ReadOnly Property NumTransactions As Integer
    ''' <summary>
    ''' Default property, so a position can be indexed directly to get one record; because the
    ''' structure is a value type, the caller gets a copy, and changing its fields leaves the stored
    ''' transaction unchanged.
    ''' </summary>
    Default ReadOnly Property Transaction(nIndex As Integer) As TypePositionTransaction
    ''' <summary>
    ''' Returns all transaction records as an array; NumTransactions gives their count.
    ''' </summary>
    ReadOnly Property Transactions As TypePositionTransaction()

End Interface
