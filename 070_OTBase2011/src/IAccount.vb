' Declares what a trading account exposes: identity and bank details, cash, equity, buying-power
' and position values, trading permissions, tax and account kinds, a commission settings object,
' and a list of dated transactions. Transactions change only through the add, edit, delete and
' clear methods, and are read back one at a time, as an array or as a count. An account can also
' clone itself, copy another account's properties, write itself to and read itself from a binary
' stream, and be ordered against other accounts through IComparable.
Imports System.IO
''' <summary>
''' COM clients identify the interface by this Guid, so changing it makes it a different interface
''' to them; the nested types below carry their own Guids for the same reason.
''' </summary>
<System.Runtime.InteropServices.Guid("B5702EA3-A035-4DEC-84CA-C30FAA36D7C1")> _
Public Interface IAccount

    Inherits IComparable

#Region " AccountTransaction "

    <System.Runtime.InteropServices.Guid("03206449-50E8-4719-8336-C879D97C8F98")> _
    Structure TypeAccountTransaction

        ''' <summary>
        ''' The four fields line up with the parameters of AddTransaction and EditTransaction: date,
        ''' transaction type, amount and memo.
        ''' </summary>
        Dim dTransDate As Date

        Dim nTransType As IAccount.enuTransactionType

        Dim dAmount As Double

        ''' <summary>
        ''' Marshals the memo as a COM BSTR when the structure crosses into COM.
        ''' </summary>
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> _
        Dim sMemo As String

    End Structure

#End Region 'AccountTransaction

#Region " enuAccountType "

    <System.Runtime.InteropServices.Guid("591A2994-4FF8-4732-949C-9DB9532D86CF")> _
    Enum enuAccountType

        ''' <summary>
        ''' VB numbers the following members up from here, so enuMargin is 2 and enuGame is 3; the
        ''' other two enums in this interface also start at 1, so 0 matches no member of any of
        ''' them.
        ''' </summary>
        enuCash = 1

        enuMargin

        enuGame

    End Enum

    <System.Runtime.InteropServices.Guid("93DFECF6-12B4-4A6D-A745-1FB6902CA7C0")> _
    Enum enuTaxType

        enuTaxable = 1

        enuTaxDeferred

        enuPaper

    End Enum

    <System.Runtime.InteropServices.Guid("2E2BA482-0D2E-4C50-8D53-8E284A7FB920")> _
    Enum enuTransactionType

        enuDeposit = 1

        enuWithdrawal

        enuFee

    End Enum

#End Region 'enuAccountType

#Region " Methods "

    Function Clone() As IAccount

    Sub CopyProperties(oAccountSource As IAccount)

    ''' <summary>
    ''' BinaryWriter stores no field names, so FromBinary has to read fields in exactly the order
    ''' and types ToBinary writes them.
    ''' </summary>
    Sub ToBinary(oWriter As BinaryWriter)

    Sub FromBinary(oReader As BinaryReader)

    Sub AddTransaction(dTransDate As Date, nTransType As enuTransactionType, dAmount As Double, sMemo As String)

    Sub EditTransaction(nTransactionNumber As Integer, dTransDate As Date, nTransType As enuTransactionType, dAmount As Double, sMemo As String)

    Sub DeleteTransaction(nTransactionNumber As Integer)

    Sub ClearTransactions()

#End Region 'Methods

#Region " Properties "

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

    Property Loaded As Boolean

    Property RealizedPL As Double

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

#End Region 'Properties

    ReadOnly Property Transaction(nIndex As Integer) As TypeAccountTransaction

    ReadOnly Property Transactions As IAccount.TypeAccountTransaction()

End Interface
