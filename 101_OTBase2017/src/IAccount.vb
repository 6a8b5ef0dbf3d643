' Declares the contract for one trading account, exposed to COM through its Guid attributes. It
' carries the account's identity, balances, buying power, position values, permissions and
' commission settings, a list of deposit, withdrawal and fee transactions, an equity curve and
' performance results. Transactions are changed through the four methods and read back through the
' Transactions region. Accounts can also be compared through IComparable, copied, and written to
' or read from a binary stream.
Option Strict On
Imports System.IO
Imports System.Runtime.InteropServices
<Guid("3AEB68C0-7934-4F67-AC6C-6C7730212F36")> _
Public Interface IAccount
    Inherits IComparable

#Region " Properties and Methods "

#Region " Enums and Structs "
    ''' <summary>
    ''' Sequential layout keeps the four fields in their declared order when the structure is
    ''' marshaled, so reordering them changes the layout COM clients see.
    ''' </summary>
    <Guid("FBF11AE4-8FDA-47D3-90DA-262373A5A29A")> _
        <StructLayout(LayoutKind.Sequential)> _
    Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        ''' <summary>
        ''' The memo is marshaled as a BSTR, so COM clients receive an automation string rather than
        ''' a raw pointer.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure

    ''' <summary>
    ''' All three enums here start at 1, so an Integer field left at its default of 0 matches no
    ''' named member of enuAccountType, enuTaxType or enuTransactionType.
    ''' </summary>
    <Guid("981BE0FF-AFEB-4A75-B051-DC4116008E75")> _
    Enum enuAccountType As Integer
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <Guid("FF54F75B-77FB-47C1-8891-39DD3E945598")> _
        Enum enuTaxType As Integer
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

    <Guid("4A1197EA-FE95-40A2-AF19-A2DC9F3F1125")> _
        Enum enuTransactionType As Integer
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum
#End Region
    ''' <summary>
    ''' Clone hands back an IAccount as its result, while CopyProperties returns nothing and fills
    ''' the existing receiver from oAccountSource.
    ''' </summary>
    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)

    ''' <summary>
    ''' BinaryWriter output carries no field names, so an implementation's FromBinary has to read
    ''' values in the same order and types that its ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)

#Region " Methods "
    ''' <summary>
    ''' A transaction is added from loose fields rather than a TypeAccountTransaction. Edit and
    ''' Delete address an existing entry by its number, and the result is read back through
    ''' NumTransactions, Transaction and Transactions.
    ''' </summary>
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()
#End Region

#Region " General "


    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    '971
    Property DayTradingBuyingPower() As Double
    Property DayTradingBuyingPowerSOD() As Double
    Property StockBuyingPower() As Double
    Property StockBuyingPowerSOD() As Double
    Property OptionBuyingPower() As Double
    Property OptionBuyingPowerSOD() As Double
    '/971
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property UnsettledFunds() As Double
    Property FundsForWithdrawal() As Double
    '/928
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property LongStocksPositionsValue() As Double
    Property LongOptionsPositionsValue() As Double
    Property ShortOptionsPositionsValue() As Double
    Property ShortStocksPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    '/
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
    '/734
    Property TradesToday() As Integer
    '/
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean
    '/852
    Property Commissions() As ICommissions

#End Region

#Region " Transactions "
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Because this property is Default, callers can write oAccount(i) to fetch one
    ''' TypeAccountTransaction, while Transactions returns them all as an array.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()
#End Region


#Region " Equity Curve "
    ''' <summary>
    ''' The equity curve is exposed as two separate settable arrays, one of dates and one of values.
    ''' </summary>
    Property EquityDates() As Date()
    Property EquityValues() As Double()
#End Region

#Region " Results "
    Property StartingBalance() As Double
    Property EndingBalance() As Double
    Property NetProfit() As Double
    Property PercentReturn() As Single
    Property AnnualPercentReturn() As Single
    Property AveragePercentInvested() As Single
    Property MaxDrawdown() As Single
    Property MaxDrawdownPercent() As Single
    Property ReturnvsDrawdown() As Single
    Property NumberOfTrades() As Integer
    Property HitRate() As Single
    Property ProfitPerTrade() As Single
#End Region

#End Region

End Interface
