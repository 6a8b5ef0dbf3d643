' Defines what every trading account object exposes: name and bank details, balance and
' buying-power figures, a ledger of dated deposit, withdrawal and fee entries, and equity-curve
' statistics. Entries are changed through the add, edit, delete and clear methods and read back
' through the indexed and array properties. ToBinary and FromBinary write the account to a stream
' and read it back. Clone and CopyProperties let one account be duplicated or overwritten from
' another, and the nested enums and structure are shared by any code reading these values.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid keeps the interface's COM identity stable, so changing it breaks clients bound to
''' the old one. Inheriting IComparable obliges each implementation to supply CompareTo, so accounts
''' can be ordered by standard sorting routines.
''' </summary>
<Guid("22AA64DE-8E0D-4ED1-BCA8-7884468157C2")>
Public Interface IAccount
    Inherits IComparable

    '
    '   Account Types
    <Guid("5BA59D81-7035-42E8-90D7-5DC5D6FB6F2B")>
    Enum enuAccountType
        ''' <summary>
        ''' Numbering starts at 1, so a zero value, such as a field never assigned, matches no named
        ''' account type.
        ''' </summary>
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    '
    '   Tax Types
    <Guid("A7ABEBE0-4039-4BB3-B085-CC638D72A539")>
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

    '
    '   Account Transaction types
    <Guid("A79565EC-94F5-4B9D-A651-5B10B7905F5B")>
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    '
    '   Trading Account Transaction type
    <Guid("ECE012C8-94C2-4348-BE71-9C945D17C227")>
    Structure TypeAccountTransaction
        ''' <summary>
        ''' One ledger entry. Because it is a Structure, it is copied by value whenever it is
        ''' returned or assigned.
        ''' </summary>
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        ''' <summary>
        ''' Marshals the memo as a COM BSTR when the structure crosses into unmanaged code.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> _
        Dim sMemo As String
    End Structure

    '
    '   Methods
    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)

    ''' <summary>
    ''' Both methods work on a stream supplied by the caller. A saved account loads back correctly
    ''' only if FromBinary reads fields in the same order ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    ''' <summary>
    ''' Entries are addressed by an Integer number, the same kind of index the Transaction property
    ''' takes.
    ''' </summary>
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()


    '
    '   Properties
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
    Property UnsettledFunds() As Double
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

    Property PermedForEquities As Boolean
    Property PermedForFutures As Boolean
    Property PermedForForex As Boolean
    Property PermedForOptions As Boolean

    ' Commissions
    Property Commissions() As ICommissions

    '
    '   Transaction Properties
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' This is the default property, so oAccount(n) reads entry n. The caller gets a copy of the
    ''' Structure, so assigning to its fields leaves the stored entry unchanged; use EditTransaction
    ''' to change it.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

    '
    '   Equity Curve Properties
    Property EquityDates() As Date()
    Property EquityValues() As Double()
    Property StartingBalance() As Double
    Property EndingBalance() As Double

    Property NetProfit() As Double
    ''' <summary>
    ''' Return and drawdown statistics are Single while the money amounts above are Double, so they
    ''' carry only about seven significant digits.
    ''' </summary>
    Property PercentReturn() As Single
    Property AnnualPercentReturn() As Single
    Property AveragePercentInvested() As Single
    Property MaxDrawdown() As Single
    Property MaxDrawdownPercent() As Single
    Property ReturnvsDrawdown() As Single

    Property NumberOfTrades() As Integer
    Property HitRate() As Single
    Property ProfitPerTrade() As Single

End Interface
