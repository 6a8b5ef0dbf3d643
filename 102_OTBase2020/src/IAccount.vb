' Defines one trading account: identity and bank details, cash, buying power and position values,
' trading permissions, a commission schedule, a transaction list and simulation performance
' figures. Clone makes a copy, and CopyProperties fills an existing account from another one.
' ToBinary and FromBinary persist the account to a stream. Transactions are read through the
' default indexer, the Transactions array or NumTransactions, and are changed through the Add,
' Edit, Delete and Clear methods.
Option Explicit On

''' <summary>
''' The Guid attribute fixes the interface identity seen through COM interop. Inheriting IComparable
''' means every implementation must supply CompareTo, so standard sorting routines can order
''' accounts.
''' </summary>
<System.Runtime.InteropServices.Guid("B105EC03-B201-482B-8604-5D3F931D3640")> Public Interface IAccount
    Inherits IComparable

    ''' <summary>
    ''' A structure with its own Guid, so COM callers receive it by value.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("AD4A97F5-6722-4861-837D-2D296E494C9A")> Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        ''' <summary>
        ''' Marshalled as a COM BSTR whenever the structure is passed to unmanaged code.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Dim sMemo As String
    End Structure
    ''' <summary>
    ''' Numbering starts at 1 (enuCash = 1, enuMargin = 2, enuGame = 3), so a field left at its
    ''' default of 0 matches no account type.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("F3F0AB60-3987-4260-A6FA-0618D772792D")> Enum enuAccountType

        enuCash = 1
        enuMargin
        enuGame

    End Enum
    ''' <summary>
    ''' Implicit numbering continues from 1, so enuWithdrawal is 2 and enuFee is 3; the blank lines
    ''' between members do not change this.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("9B728446-E1C9-4E79-ABF4-1856290FC7D7")> Enum enuTransactionType


        enuDeposit = 1
        enuWithdrawal

        enuFee

    End Enum
    ''' <summary>
    ''' This enum also starts at 1, so 0 is not a valid tax type.
    ''' </summary>
    <System.Runtime.InteropServices.Guid("147C8014-FF2C-41AE-BF73-7CA4FF9EE4AA")> Enum enuTaxType

        enuTaxable = 1
        enuTaxDeferred
        enuPaper


    End Enum

    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    ''' <summary>
    ''' Whatever ToBinary writes, FromBinary must read back in the same order and with the same
    ''' types, because a binary stream carries no field names.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    ''** Transaction Methods **

    ''Simulation Only
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()


    ''** Properties **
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

    ''** Required by Interface **
    Property Commissions() As ICommissions


    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Returns a TypeAccountTransaction, which is a value type, so changing fields on the returned
    ''' value leaves the stored transaction untouched; use EditTransaction to change it.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()
    ''' <summary>
    ''' Set independently of EquityValues, so nothing in the contract keeps the two arrays the same
    ''' length; code that pairs them by index should check both bounds.
    ''' </summary>
    Property EquityDates() As Date()
    Property EquityValues() As Double()

    ''** Simulation Properties **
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
