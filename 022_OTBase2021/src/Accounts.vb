' Declares the account contract the rest of the program codes against, with no behaviour of its
' own. IAccount holds an account's identity, balances, buying power, permissions, deposit,
' withdrawal and fee transactions, and performance statistics, and can clone itself and round-trip
' through a binary stream. IAccountCollection groups accounts by name with one marked as default,
' and IAccountEventsNotify is the callback shape for listeners on account changes. Each type
' carries a fixed Guid, so COM clients see stable identities.
Imports System.Runtime.InteropServices

''' <summary>
''' Inheriting IComparable obliges every implementation to supply CompareTo(Object), so lists or
''' arrays of accounts can be sorted without a separate comparer; the ordering rule belongs to the
''' implementing class.
''' </summary>
<Guid("B649D06B-4B67-4BB3-AF16-FD98F95162A8")> Public Interface IAccount
    Inherits IComparable

    ''' <summary>
    ''' The three enums in this interface number their members from 1, so a field left at its
    ''' default of 0, as in a freshly declared TypeAccountTransaction, matches no named member and
    ''' has to be read as unset.
    ''' </summary>
    <Guid("5B95C7F6-9BC4-4E2A-9E36-D14B7A44332C")> Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum 'ENUM: enuAccountType  The type of account status; i.e. cash, margin, game, etc.

    <Guid("6B59DE45-91B4-4B03-AFE9-9B9F97B9848D")> Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum 'ENUM: enuTransactionType Specifies account transaction types. <p>enuDeposit (1) User depositing funds into the account</p><p>enuWithdrawal (2) User withdrawing funds from the account</p><p>enuFee(3) An account fee</p>

    ''' <summary>
    ''' Sequential layout keeps the fields in declaration order when marshaled, and the memo travels
    ''' as a COM BSTR, so unmanaged callers see date, type, amount and memo in that order.
    ''' </summary>
    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential), Guid("287B452D-9748-4044-815D-0DBEF0FAB9E9")> Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> Dim sMemo As String
    End Structure

    <Guid("6FF9F1CA-4168-4931-8A07-DA3FEC265E43")> Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    ''' <summary>
    ''' BinaryReader has no field markers, so an implementation's FromBinary must read exactly the
    ''' values, types and order its ToBinary wrote, or every later read from the same stream is
    ''' misaligned.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()

    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property DayTradingBuyingPower() As Double
    Property DayTradingBuyingPowerSOD() As Double
    Property StockBuyingPower() As Double       'Cash available for stock trades
    Property StockBuyingPowerSOD() As Double       'Cash available for stock trades at start of day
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
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean        'Future, we don't support Forex yet
    Property PermedForOptions() As Boolean
    Property Commissions() As ICommissions
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' TypeAccountTransaction is a structure, so this default property hands back a copy; changing
    ''' the returned value leaves the stored transaction untouched, and EditTransaction is the way
    ''' to change one.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()
    Property EquityDates() As Date()
    Property EquityValues() As Double()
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
End Interface

''' <summary>
''' Accounts are addressed by name in the add, remove and lookup methods and through the default
''' indexed property, so a collection reads as colAccounts("name"); DefaultAccount is read-only and
''' is chosen through SetDefaultAccount, which reports its outcome as a Boolean.
''' </summary>
<Guid("F338F405-DDE8-4E62-BB78-0FF097114163")> Public Interface IAccountCollection
    Sub ClearAccounts()
    Sub RemoveAccount(ByVal sAccountName As String)
    Function ContainsAccount(ByVal sAccountName As String) As Boolean
    Sub AddAccount(ByVal sAccountName As String, ByVal oAccount As IAccount)
    Function GetAccountNames(ByRef asAccountNames() As String) As Integer
    Function SetDefaultAccount(ByVal sAccountName As String) As Boolean

    Default Property Account(ByVal sAccountName As String) As IAccount
    ReadOnly Property DefaultAccount() As IAccount
    ReadOnly Property Accounts() As List(Of IAccount)
    ReadOnly Property NumAccounts() As Integer
End Interface

''' <summary>
''' Each callback receives the affected account, and Name is a read-only label for the listener
''' itself.
''' </summary>
<Guid("D11EB137-B2BC-4FF2-967C-498807D13683")> Public Interface IAccountEventsNotify
    Sub AccountAdded(ByVal oAccount As IAccount)
    Sub AccountRemoved(ByVal oAccount As IAccount)
    Sub AccountUpdated(ByVal oAccount As IAccount)
    Sub AccountChanged(ByVal oAccount As IAccount)
    Sub AccountDefaultChanged(ByVal oAccount As IAccount)
    Sub EquityCurveUpdated(ByVal oAccount As IAccount)
    ReadOnly Property Name As String
End Interface
