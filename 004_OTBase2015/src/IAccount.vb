' Defines a trading account: balances and buying power, position values, profit and loss, trading
' permissions, commissions, and a numbered list of cash transactions. Accounts can be cloned,
' copied from another account, compared through IComparable for sorting, and serialized to and
' from a binary stream.
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices

<Guid("5795C1CB-F1EF-4B97-A46B-D0BC56B9CA08")> Public Interface IAccount
	Inherits IComparable
    ''' <summary>
    ''' Clone returns a new IAccount, while CopyProperties overwrites this instance from a source
    ''' account, so callers can choose between a fresh object and updating an existing instance in
    ''' place.
    ''' </summary>
    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    ''' <summary>
    ''' BinaryWriter and BinaryReader carry no field names, so FromBinary has to read values in
    ''' exactly the order and types that ToBinary wrote them, and adding a property to the stream
    ''' means changing both.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property DayTradingBuyingPower() As Double
    Property DayTradingBuyingPowerSOD() As Double
    Property StockBuyingPower() As Double
    Property StockBuyingPowerSOD() As Double
    Property OptionBuyingPower() As Double
    Property OptionBuyingPowerSOD() As Double
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property FundsForWithdrawal() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property LongStocksPositionsValue() As Double
    Property LongOptionsPositionsValue() As Double
    Property ShortOptionsPositionsValue() As Double
    Property ShortStocksPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property ExchangeRate() As Double
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MarginBalance() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer

    ''' <summary>
    ''' One transaction entry; sMemo is marshalled as a COM BSTR, so the memo crosses the COM
    ''' boundary in that form rather than the default string form.
    ''' </summary>
    <Guid("F215513F-79E6-4B37-9352-B02EB92A3AD6")> Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure
    ''' <summary>
    ''' EditTransaction and DeleteTransaction address a transaction by an Integer number, the
    ''' default Transaction property reads one by index, and Transactions returns them all as an
    ''' array.
    ''' </summary>
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()
    ReadOnly Property NumTransactions() As Integer
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

    Property PermedForEquities As Boolean
    Property PermedForFutures As Boolean
    Property PermedForForex As Boolean
    Property PermedForOptions As Boolean

    Property Commissions As ICommissions

    ''' <summary>
    ''' Numbering starts at 1, so zero, the default for an unset field, matches no named member; the
    ''' same holds for enuTaxType and enuTransactionType.
    ''' </summary>
    <Guid("8173641A-9F44-4291-95E1-48F7AE5C3708")> Enum enuAccountType
        enuCash = 1
        enuMargin
        enuGame
    End Enum
    <Guid("68B7A32F-4721-4275-930D-8FCD90059CCB")> Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred
        enuPaper
    End Enum
    <Guid("8D96206B-4DEC-4CBE-A39F-884F3295A9F4")> Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal
        enuFee
    End Enum
End Interface
