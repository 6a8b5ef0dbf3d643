' Defines the COM-visible contract for a trading account: name, number and bank details, current
' and Morning-named balance, buying-power and equity figures, profit values, per-asset trading
' permissions, a commissions object, and a list of deposit, withdrawal and fee records. Records
' change through four methods and are read back by count, by index through the default Transaction
' property, or as an array. Accounts can be duplicated with Clone, filled from another account
' with CopyProperties, streamed in binary, and compared, since IComparable is inherited.
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' The Guid fixes the COM interface identifier, so changing it breaks COM clients built against the
''' old value; inheriting IComparable makes CompareTo a required member of every account.
''' </summary>
<Guid("CCA4D2D2-065A-4941-874D-19EF9DF6E64A")> Public Interface IAccount
  Inherits IComparable


  'Interface Methods:
  '-----------------------------------------------------------------------------
  Function Clone() As IAccount
  Sub CopyProperties(ByVal oAccountSource As IAccount)

  ''' <summary>
  ''' BinaryReader has no field markers, so FromBinary only round-trips data if it reads fields in
  ''' the same order and types that ToBinary wrote them.
  ''' </summary>
  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

  Sub AddTransaction(ByVal dTransDate As Date, ByVal nTransType As enuTransactionType, ByVal dAmount As Double,
                     ByVal sMemo As String)
  Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As enuTransactionType,
                      ByVal dAmount As Double, ByVal sMemo As String)
  Sub DeleteTransaction(ByVal nTransactionNumber As Integer)
  Sub ClearTransactions()

  'Interface Properties:
  '-----------------------------------------------------------------------------
  Property AccountName As String
  Property AccountNumber As String
  Property AccountType As enuAccountType
  Property DefaultAccount As Boolean
  Property Bank As String
  Property Branch As String
  Property Credit As Double
  Property CurrentBP As Double
  Property CurrentCash As Double
  Property CurrentEquity As Double
  Property LongPositionsValue As Double
  Property ShortPositionsValue As Double
  Property TotalPositionsValue As Double
  Property CurrentExcess As Double
  Property CustomerInfo As String
  Property ExchangeRate As Double
  Property Loaded As Boolean
  Property RealizedPL As Double
  Property UnrealizedPL As Double
  Property RequireNotificationConfirmation As Boolean
  Property Margin As Double
  Property MorningBP As Double
  Property MorningCash As Double
  Property MorningEquity As Double
  Property MorningExcess As Double
  Property MorningOvernightBP As Double
  Property OpeningBalance As Double
  Property QuantityToday As Single
  Property TaxType As enuTaxType
  Property TradesToday As Integer
  Property PermedForEquities As Boolean
  Property PermedForFutures As Boolean
  Property PermedForForex As Boolean
  Property PermedForOptions As Boolean
  Property Commissions As ICommissions

  ReadOnly Property NumTransactions As Integer
  ''' <summary>
  ''' As the Default property it can be read as oAccount(n); the result is a structure, so changing
  ''' its fields alters only the caller's copy, and stored records change through EditTransaction.
  ''' </summary>
  Default ReadOnly Property Transaction(nIndex As Integer) As TypeAccountTransaction
  ReadOnly Property Transactions As TypeAccountTransaction()

  'Interface Enumerations:
  '-----------------------------------------------------------------------------
  <Guid("C7C48872-779C-4450-AEA7-F5FFCF8731F7")>
  Enum enuTransactionType
    ''' <summary>
    ''' Numbering starts at 1, so the zero held by a freshly declared TypeAccountTransaction matches
    ''' no named transaction type.
    ''' </summary>
    enuDeposit = 1
    enuWithdrawal = 2
    enuFee = 3
  End Enum
  <Guid("D6D8EC30-37C0-479C-B183-0DD6C9E264EF")>
  Enum enuTaxType
    enuTaxable = 1
    enuTaxDeferred = 2
    enuPaper = 3
  End Enum
  <Guid("8B23B826-84C0-41E6-B25F-D6166DA3F151")>
  Enum enuAccountType
    enuCash = 1
    enuMargin = 2
    enuGame = 3
  End Enum

  '1. Records are necessary if we are to pass the login account info back to the brokerclient 
  '   without provided any interface access to the OTSim/OTPortfolio DB
  '2. https://stackoverflow.com/questions/1599540/why-does-c-sharp-require-fixed-to-access-members-of-a-struct-through-a-pointer?rq=1

  <Guid("01BD33EC-1EE5-4E77-BDDD-541DEA636FE1")>
  Structure TypeAccountTransaction
    Dim dTransDate As DateTime
    Dim nTransType As enuTransactionType
    Dim dAmount As Double
    ''' <summary>
    ''' MarshalAs BStr makes the memo cross COM interop as a BSTR string.
    ''' </summary>
    <MarshalAs(UnmanagedType.BStr)> Dim sMemo As String

  End Structure
End Interface
