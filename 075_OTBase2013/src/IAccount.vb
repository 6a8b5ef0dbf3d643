Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

'-----------------------------------------------------------------------------------------------------------
'   Interface used to define an account object
<Guid("5353F1C3-1790-4398-A7A1-14F75DEF3996")> _
Public Interface IAccount
    Inherits System.IComparable

    '------------------------------------------------------------------------------
    '   Enumerations
    <Guid("6A9BFD8A-BCD3-4276-A45D-66331FC5C189")> Enum enuAccountType
        ''' <summary>
        ''' Values start at 1, so a field of this type left at its default of zero matches no
        ''' member. Keep existing numbers when adding account types.
        ''' </summary>
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    ''' <summary>
    ''' Also numbered from 1, so zero is never a valid tax type.
    ''' </summary>
    <Guid("A928D6FB-BECF-45F9-A4BA-FED3D45C4116")> Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

    ''' <summary>
    ''' Numbered from 1, so a default TypeAccountTransaction carries a transaction type of zero,
    ''' which is none of these members.
    ''' </summary>
    <Guid("53D5FB94-ABC9-41B5-A8B3-DE6FDABBA56C")> Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    ' Structures
    <Guid("B01C1A73-D0D8-4B80-A2FF-4E96DEA730B5")> _
    Structure TypeAccountTransaction
        ''' <summary>
        ''' This is a value type. Transaction(nIndex) returns a copy, so setting its fields does not
        ''' change the account; use EditTransaction for that.
        ''' </summary>
        Dim dTransDate As Date                      ' Transaction date
        Dim nTransType As enuTransactionType        ' Transaction type
        Dim dAmount As Double                       ' Dollar amount
        ''' <summary>
        ''' The memo is marshalled as a BSTR when this structure crosses into COM.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String                         ' Memo field
    End Structure

    '------------------------------------------------------------------------------
    '   Functions
    Function Clone() As IAccount
    ''' <summary>
    ''' IAccount inherits IComparable, so every implementation must also supply CompareTo. That is
    ''' what lets accounts be ordered against each other.
    ''' </summary>
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    ''' <summary>
    ''' FromBinary has to read fields in the same order and types that ToBinary writes them. A
    ''' single mismatch misreads every field after it.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    '------------------------------------------------------------------------------
    '   Transaction collection management functions
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    ''' <summary>
    ''' Edit and delete address a transaction by number; NumTransactions gives the count to bound
    ''' that number against.
    ''' </summary>
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()

    '------------------------------------------------------------------------------
    '   Properties
    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property Credit() As Double

    '---Cash Accounts
    Property CurrentBP() As Double                  ' Current Buying power
    Property CurrentCash() As Double                ' Current cash
    Property CurrentEquity() As Double              ' Current Equity
    Property LongPositionsValue() As Double         ' Account's open positions value for what is owned
    Property ShortPositionsValue() As Double        ' Account's open positions value for what is sold
    Property TotalPositionsValue() As Double

    '---Margin aKounts
    Property CurrentExcess() As Double              ' Current Excess
    '-----------

    Property CustomerInfo() As String
    Property Loaded() As Boolean

    '---Realized and Unrealized P&L
    Property RealizedPL() As Double                 ' Running tally: Day's realized P&L
    Property UnrealizedPL() As Double               ' Running tally: Day's unrealized P&L

    Property RequireNotificationConfirmation() As Boolean

    '------------------------------------------------------------------------------
    '   For Margin Accounts
    Property Margin() As Double                     ' Margin requirements (optional)

    '------------------------------------------------------------------------------
    '   For Cash and Margin Accounts
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double            ' Equity preceeding most recent market close price update
    Property MorningExcess() As Double            ' Excess equity preceeding most recent market close price update
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer

    '------------------------------------------------------------------------------
    '   Instruments allowed on the margin account
    Property PermedForEquities() As Boolean         ' True if Equities can be traded in this account
    Property PermedForFutures() As Boolean          ' True if Futures can be traded in this account
    Property PermedForForex() As Boolean            ' True if Forex can be traded in this account
    Property PermedForOptions() As Boolean          ' True if Options can be traded in this account
    '------------------------------------------------------------------------------
    '   Does this account have its own commission data?
    Property Commissions() As ICommissions          ' If nothing, then it doesn't
    '------------------------------------------------------------------------------
    '   Transaction collection
    '------------------------------------------------------------------------------
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' This is the default property, so oAccount(n) reads the same entry as
    ''' oAccount.Transaction(n).
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()


End Interface
