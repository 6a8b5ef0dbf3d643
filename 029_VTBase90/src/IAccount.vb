' Defines the contract for a trading account. It carries identity, tax and account type, balance
' and buying-power figures, trading permissions, a commissions object, and an editable history of
' dated deposit, withdrawal and fee entries. Callers duplicate accounts with Clone or
' CopyProperties, and move them through streams with ToBinary and FromBinary, which share the
' writer's and reader's position with whatever else the caller writes. History entries are changed
' through the Add, Edit, Delete and Clear methods. They are read back by index, as a whole array,
' or counted through NumTransactions.
Option Strict Off
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports System.IO

''' <summary>
''' Inheriting IComparable obliges every implementation to supply CompareTo, which lets List.Sort or
''' Array.Sort order accounts without a separate comparer.
''' </summary>
<GuidAttribute("C5B05F14-A43F-4953-8BF3-7427EB95D656")> Public Interface IAccount
    Inherits IComparable

    '-----------------------------------------------------------------------------
    'Account types
    '-----------------------------------------------------------------------------
    <GuidAttribute("C5CF4F97-0F88-4FA3-AB5E-50A6861BC0E5")> Enum enuAccountType
        ''' <summary>
        ''' enuMargin is computed as enuCash * 2, so the members are 1, 2 and 3. Because 3 equals 1
        ''' Or 2, these values cannot be combined as bit flags. No member is 0, so an unassigned
        ''' field of this enum matches none of them.
        ''' </summary>
        enuCash = 1
        enuMargin = enuCash * 2
        enuGame = 3
    End Enum
    '-----------------------------------------------------------------------------
    'Tax types
    '-----------------------------------------------------------------------------
    <GuidAttribute("4AD6BBB8-C736-45E3-9CE2-1D2252582E7F")> Enum enuTaxType
        ''' <summary>
        ''' Same layout as the account types: enuTaxDeferred works out to 2 and enuPaper is 3. The
        ''' zero held by an unset field names no member.
        ''' </summary>
        enuTaxable = 1
        enuTaxDeferred = enuTaxable * 2
        enuPaper = 3
    End Enum
    '-----------------------------------------------------------------------------
    'Account transaction types
    '-----------------------------------------------------------------------------
    <GuidAttribute("440D4DEE-11A0-4CAD-B3C2-1715D2428BDB")> Enum enuTransactionType
        ''' <summary>
        ''' enuWithdrawal evaluates to 2 and enuFee is 3. As with the other enums, 0 is not a
        ''' member, yet it is what an uninitialized nTransType holds.
        ''' </summary>
        enuDeposit = 1
        enuWithdrawal = enuDeposit * 2
        enuFee = 3
    End Enum
    '-----------------------------------------------------------------------------
    'Structure to retrieve account transaction history
    '-----------------------------------------------------------------------------
    <GuidAttribute("3CFFFA66-9C51-4FE7-8428-EF8B65FAE4FD")> Structure TypeAccountTransaction
        Dim dTransDate As Date
        Dim nTransType As enuTransactionType
        Dim dAmount As Double
        ''' <summary>
        ''' MarshalAs makes sMemo travel as a COM BSTR when the structure is marshaled to unmanaged
        ''' code; the other fields use default marshaling.
        ''' </summary>
        <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String
    End Structure
    '-----------------------------------------------------------------------------
    'Purp: Create a copy of this account object
    '-----------------------------------------------------------------------------
    Function Clone() As IAccount
    '-----------------------------------------------------------------------------
    'Purp: Copy properties from another account
    '-----------------------------------------------------------------------------
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    '-----------------------------------------------------------------------------
    'Purp: Serialization (objects are marshaled by value)
    '-----------------------------------------------------------------------------
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    ''' <summary>
    ''' FromBinary has to consume values in exactly the order and types ToBinary wrote them, because
    ''' BinaryReader sees only raw bytes with no field markers. One mismatch shifts every later read
    ''' from the same stream.
    ''' </summary>
    Sub FromBinary(ByVal oReader As BinaryReader)
    '-----------------------------------------------------------------------------
    'Purp: Add a transaction to the account history
    '-----------------------------------------------------------------------------
    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType,
        ByVal dAmount As Double, ByVal sMemo As String)

    '-----------------------------------------------------------------------------
    'Purp: Edit a transaction in the account history
    '-----------------------------------------------------------------------------
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType,
        ByVal dAmount As Double, ByVal sMemo As String)
    '-----------------------------------------------------------------------------
    'Purp: Delete a transaction from the account history
    '-----------------------------------------------------------------------------
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    '-----------------------------------------------------------------------------
    'Purp: Remove all transactions in the account history
    '-----------------------------------------------------------------------------
    Sub ClearTransactions()

    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean 'account is a default account

    '-----------------------------------------------------------------------------
    'Purp: General Info
    '-----------------------------------------------------------------------------
    Property Bank() As String
    Property Branch() As String

    '-----------------------------------------------------------------------------
    'Purp: Calculated column values
    '-----------------------------------------------------------------------------
    Property Credit() As Double
    ''' <summary>
    ''' Although grouped as calculated values, each of these is a plain read-write property. The
    ''' interface ties none of them together, so nothing here keeps TotalPositionsValue in step with
    ''' LongPositionsValue and ShortPositionsValue.
    ''' </summary>
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property ExchangeRate() As Double
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property UnrealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
    Property MorningBP() As Double
    Property MorningCash() As Double
    Property MorningEquity() As Double
    Property MorningExcess() As Double
    Property MorningOvernightBP() As Double
    Property OpeningBalance() As Double
    ''' <summary>
    ''' QuantityToday is Single while the money values are Double, so it keeps only about seven
    ''' significant digits.
    ''' </summary>
    Property QuantityToday() As Single
    Property TaxType() As enuTaxType
    Property TradesToday() As Integer
    Property PermedForEquities() As Boolean
    Property PermedForFutures() As Boolean
    Property PermedForForex() As Boolean
    Property PermedForOptions() As Boolean
    Property Commissions() As ICommissions
    ''' <summary>
    ''' NumTransactions, the Transaction indexer and the Transactions array are three read-only
    ''' paths over the history; changes go through the transaction methods.
    ''' </summary>
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' As the Default property, Transaction lets callers write oAccount(n). The structure it
    ''' returns is a copy, so assigning to its fields leaves the stored entry unchanged.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

End Interface
