' Defines a trading account as a COM-visible contract. It covers identity and type, buying power,
' cash, equity and position values, per-asset-class permissions, a commission set, a list of cash
' transactions, and equity-curve and performance statistics. State moves between instances through
' CopyProperties or Clone. It is persisted through the paired ToBinary and FromBinary calls, so a
' reader must consume values in exactly the order and types the writer produced. Inheriting
' IComparable lets collections of accounts be sorted by whatever ordering the implementation
' defines.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed GUID gives the interface a stable COM identity; changing it breaks any COM client
''' compiled against the existing one.
''' </summary>
<Guid("170D1B1F-6DA4-4BDE-A78F-38FEC3883080")>
Public Interface IAccount
    Inherits IComparable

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
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean
    Property Commissions() As ICommissions
    ''' <summary>
    ''' CopyProperties overwrites this account's state from oAccountSource, while Clone returns a
    ''' separate IAccount, so use Clone when the caller must not share the instance.
    ''' </summary>
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    Function Clone() As IAccount
    ''' <summary>
    ''' Keep ToBinary and FromBinary symmetric: a value added to one needs the same type at the same
    ''' position in the other, or every later value of a stored account is read misaligned.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As IO.BinaryReader)

    <Guid("5CE0C79C-AA55-4CA5-B866-B5DC88CBA192")>
    Enum enuAccountType
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <Guid("F40C415A-B52E-4EAB-8195-58008BC72EDC")>
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum


    <Guid("C904420B-268C-40A0-9E8A-2127049D513E")>
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    <Guid("B14C2A59-2FE4-4201-B410-5A50751040A3")>
    Structure TypeAccountTransaction
        Public dTransDate As DateTime
        Public nTransType As enuTransactionType
        Public dAmount As Double
        ''' <summary>
        ''' BStr marshalling makes the memo a COM BSTR when the structure crosses into unmanaged
        ''' code.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Public sMemo As String
    End Structure

    Sub AddTransaction(ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    ''' <summary>
    ''' Edit and Delete address a transaction by number, so the numbering they use must agree with
    ''' the index accepted by the Transaction indexer.
    ''' </summary>
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As DateTime, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()

    ReadOnly Property NumTransactions() As Integer
    ReadOnly Property Transactions() As TypeAccountTransaction()
    ''' <summary>
    ''' Declared Default, so an account can be indexed directly, as in oAccount(n), to read one
    ''' transaction.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction

    ''' <summary>
    ''' EquityDates and EquityValues are read as a pair, so keeping them the same length keeps index
    ''' i of each describing the same point on the curve.
    ''' </summary>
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
