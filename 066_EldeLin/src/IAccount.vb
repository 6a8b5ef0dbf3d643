Imports System.Runtime.InteropServices
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Inherits IComparable, so implementations must supply CompareTo(Object). The interface GUID
''' and member order fix the COM vtable.
''' </summary>
<GuidAttribute("7BBE45C5-212A-492D-9C27-CB549403805A")> _
Public Interface IAccount
    Inherits System.IComparable

#Region " Structures "

    ''' <summary>
    ''' Equals is not overridden, so equality falls to ValueType.Equals. That compares field by
    ''' field, using reflection because sMemo is a reference type.
    ''' </summary>
    <GuidAttribute("9A9A81F2-862D-444E-B681-A054DBFD8D43")> _
    <SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")> _
    Structure TypeAccountTransaction

        Dim dTransDate As Date
        Dim nTransType As IAccount.enuTransactionType
        Dim dAmount As Double
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String

    End Structure

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' These enums start at 1, so a default value of 0 matches no member.
    ''' </summary>
    <GuidAttribute("4CB581E6-DC65-4381-9334-60A820219E60")> _
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    <GuidAttribute("0A738EB5-B97C-4B57-9899-CFF75D2D2CC1")> _
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <GuidAttribute("85C1105F-A65B-41E6-A7B5-4D32B104116B")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

#End Region

#Region " Properties And Methods "

    ''' <summary>
    ''' The elements are structures, so changing a field of an element changes only that array
    ''' slot. It does not go through EditTransaction.
    ''' </summary>
    ReadOnly Property Transactions() As TypeAccountTransaction()
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Default property, letting callers write oAccount(n) for Transaction(n).
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction

    Function Clone() As IAccount
    ''' <summary>
    ''' The stream carries no field tags, so FromBinary must read fields in the same order
    ''' ToBinary writes them.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()
    Sub CopyProperties(ByVal oAccountSource As IAccount)

#End Region

#Region "Trade Station Fields"

    Property AccountName() As String                      'Account Name
    Property AccountNumber() As String                    'Brokerage Account Number
    Property AccountType() As enuAccountType              'Cash, Margin, Game, etc.
    Property DefaultAccount() As Boolean

'These seem to be the Trade Station Fields for now
Property Bank() As String
    Property Branch() As String
    Property DayTradingBuyingPower() As Double
    Property DayTradingBuyingPowerSOD() As Double            'Start of day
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

#End Region

#Region "Profit Fields"

    Property RealizedPL() As Double                   'NOTE: NSTP has presence of Long and Short realized in CPROFITREPORTDAILY but that is not a Trade Station data item
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MarginBalance() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double                         'Overnight bp
    Property OpeningBalance() As Double
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType                                         'Taxable, Tax Deferred, Paper Trading
    Property TradesToday() As Integer

#End Region


    'NOTE: This doesn't really do anything for VTBase...the type is descriptive only.
    'Also: Needs to know whether it is approved for: equities, futures, forex, and options

    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean

    ' This is a composite class that aggregates all the OM fields, so it
    ' needs to have a commission object in it and grab what it needs.

    Property Commissions() As ICommissions

    ' NOTE: not sure about the handling of the AVL for a given account.
    ' These are arrays that get populated when an account is picked.

    Property EquityDates() As Date()
    ''' <summary>
    ''' EquityDates and EquityValues are separate arrays, and nothing in this interface enforces
    ''' that their lengths match.
    ''' </summary>
    Property EquityValues() As Double()

    ' Performance Values
    Property StartingBalance() As Double
    Property EndingBalance() As Double
    Property NetProfit() As Double
    ''' <summary>
    ''' These percentage and drawdown figures are Single, about 7 significant digits, while the
    ''' balances above are Double.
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
