' Declares one trading account: identity and broker fields, morning and current balance figures,
' permissions per asset class, a commission set, and an indexed list of deposit, withdrawal and
' fee transactions changed through AddTransaction, EditTransaction, DeleteTransaction and
' ClearTransactions. An account can be duplicated in two ways: Clone returns a new instance, and
' CopyProperties overwrites an existing one. Accounts are persisted through the ToBinary and
' FromBinary pair and are ordered through IComparable. The Guid attributes fix the COM identity of
' the interface, its enums and its structure, so changing one breaks COM clients built against the
' old value.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Inheriting IComparable obliges every implementer to supply CompareTo, so List.Sort can order
''' accounts with no comparer passed.
''' </summary>
<Guid("2508756A-BCDC-4C8D-A733-C5BF080359E8")> _
Public Interface IAccount
    Inherits System.IComparable

    <Guid("731FB4D9-15B1-4A05-ABE9-A65FDF348921")> _
    Enum enuAccountType
        ''' <summary>
        ''' Numbering starts at 1, so an enuAccountType field left at its default of 0 matches no
        ''' named member; the same holds for the transaction and tax enums below.
        ''' </summary>
        enuCash = 1
        enuMargin = 2
        enuGame = 3
    End Enum

    <Guid("788917FC-C3B1-4570-BABF-43A0C4B4BD86")> _
    Enum enuTransactionType
        enuDeposit = 1
        enuWithdrawal = 2
        enuFee = 3
    End Enum

    <Guid("B7D17038-DDAF-4E07-A8AE-DC6E78A59AC6")> _
    Enum enuTaxType
        enuTaxable = 1
        enuTaxDeferred = 2
        enuPaper = 3
    End Enum

    <Guid("9087AE43-E12E-4996-886C-7675AB7A12A5")> _
    Structure TypeAccountTransaction
        Public dTransDate As Date
        Public nTransType As IAccount.enuTransactionType
        Public dAmount As Double
        ''' <summary>
        ''' MarshalAs BStr makes the memo cross COM as a BSTR.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sMemo As String
    End Structure
    Function Clone() As IAccount
    Sub CopyProperties(ByVal oAccountSource As IAccount)
    ''' <summary>
    ''' BinaryReader has no field markers, so FromBinary must read fields in the exact order
    ''' ToBinary wrote them. A field added to one side must be added to the other at the same
    ''' position.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Property AccountName() As String
    Property AccountNumber() As String
    Property AccountType() As enuAccountType
    Property DefaultAccount() As Boolean
    Property Bank() As String
    Property Branch() As String
    Property Credit() As Double
    Property CurrentBP() As Double
    Property CurrentCash() As Double
    Property CurrentEquity() As Double
    Property LongPositionsValue() As Double
    Property ShortPositionsValue() As Double
    Property TotalPositionsValue() As Double
    Property CurrentExcess() As Double
    Property CustomerInfo() As String
    Property Loaded() As Boolean
    Property RealizedPL() As Double
    Property RequireNotificationConfirmation() As Boolean
    Property Margin() As Double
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
    ReadOnly Property NumTransactions() As Integer
    ''' <summary>
    ''' Transaction returns the structure by value, so assigning to the fields of the result changes
    ''' only a copy; EditTransaction takes the new field values for a stored entry.
    ''' </summary>
    Default ReadOnly Property Transaction(ByVal nIndex As Integer) As TypeAccountTransaction
    ReadOnly Property Transactions() As TypeAccountTransaction()

    Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String)
    Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
    Sub ClearTransactions()
End Interface
