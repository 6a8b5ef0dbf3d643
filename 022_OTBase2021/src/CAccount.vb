' Holds one trading account's identity, permissions, commission settings, balances, intraday
' figures, performance statistics and a growable list of dated transactions, most of it exposed
' through private members that implement IAccount. Accounts are copied either with Clone, which
' builds a new instance through its property setters, or with CopyProperties, which overwrites
' this instance from another IAccount; both rebuild the transaction list one entry at a time
' through AddTransaction. ToBinary and FromBinary write and read a fixed sequence of fields,
' including an embedded commissions block and the transaction records, so the two must always
' change together. CompareTo orders accounts field by field, and it and several members hand
' caught exceptions that pass modOTError's filter to modOTError for logging.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices

''' <summary>
''' CompareTo below implements System.IComparable.CompareTo while the class lists only IAccount, so
''' IAccount itself carries IComparable and callers sorting IAccount references reach that method.
''' </summary>
Public Class CAccount
    Inherits MarshalByRefObject 'Cross Domain access for component
    Implements IAccount

    ''' <summary>
    ''' String fields start as Nothing until assigned; the string property setters store an empty
    ''' string in place of Nothing, but assignments made straight to the field, as in CopyProperties
    ''' and FromBinary, keep whatever value arrives.
    ''' </summary>
    Private msAccountName As String 'CB53940
    Private msAccountNumber As String
    Private msCustomerInfo As String
    Private mnAccountType As IAccount.enuAccountType
    Private mbDefaultAccount As Boolean
    ''' <summary>
    ''' Only stored and copied: CompareTo checks it last, Clone and CopyProperties carry it over,
    ''' and it is not part of the binary stream written by ToBinary.
    ''' </summary>
    Private mbLoaded As Boolean
    Private mbPermedForEquities As Boolean 'CB59090
    Private mbPermedForFutures As Boolean 'CB59090
    Private mbPermedForForex As Boolean
    Private mbPermedForOptions As Boolean
    Private msBank As String
    Private msBranch As String
    ''' <summary>
    ''' Created in New and called directly by CompareTo, Clone, CopyProperties, ToBinary and
    ''' FromBinary, so it has to hold an object whenever any of those run.
    ''' </summary>
    Private moCommissions As ICommissions
    Private mdOpeningBalance As Double
    Private mdCredit As Double
    Private mdDayTradingBuyingPower As Double 'CB54520
    Private mdDayTradingBuyingPowerSOD As Double 'CB54520
    Private mdStockBuyingPower As Double 'CB54520
    Private mdStockBuyingPowerSOD As Double 'CB54520
    Private mdOptionBuyingPower As Double 'CB54520 
    Private mdOptionBuyingPowerSOD As Double 'CB54520 
    Private mdCurrentBP As Double
    Private mdCurrentCash As Double
    Private mdCurrentEquity As Double
    Private mdCurrentTotalValue As Double
    Private mdLongPositionsValue As Double
    Private mdUnsettledFunds As Double 'CB54520
    Private mdFundsFOrWithDrawal As Double 'CB54520
    Private mdShortPositionsValue As Double
    Private mdLongStocksPositionsValue As Double 'CB54520
    Private mdShortStocksPositionsValue As Double 'CB54520
    Private mdLongOptionsPositionsValue As Double 'CB54520
    Private mdShortOptionsPositionsValue As Double 'CB54520
    ''' <summary>
    ''' Filled in FromBinary as the sum of the absolute long and short position values, or set
    ''' directly through TotalPositionsValue; it is not written by ToBinary, so it is always
    ''' recomputed on load.
    ''' </summary>
    Private mdTotalPositionsValue As Double 'CB54520
    Private mdCurrentExcess As Double
    Private mdExchangeRate As Double
    Private mdRealizedPL As Double
    Private mdUnrealizedPL As Double
    Private mdMargin As Double
    Private mdMarginBalance As Double
    Private mdMorningBP As Double
    Private mdMorningCash As Double
    Private mdMorningEquity As Double
    Private mdMorningExcess As Double
    Private mdMorningOvernightBP As Double
    Private mfQuantityToday As Single
    Private mbRequireNotificationConfirmation As Boolean
    Private mnTradesToday As Integer
    Private mnTaxType As IAccount.enuTaxType
    ''' <summary>
    ''' Zero-based and kept in insertion order. It starts as a zero-length array, never Nothing, so
    ''' Length can be read at once; AddTransaction grows it by one slot and DeleteTransaction
    ''' shrinks it by one.
    ''' </summary>
    Private matTransactions() As IAccount.TypeAccountTransaction 'Transactions array

    ''' <summary>
    ''' The class only stores these two arrays through EquityDates and EquityValues and hands them
    ''' to a clone; it neither fills nor reads their contents.
    ''' </summary>
    Private madEquityDates() As Date 'CB58863
    Private madEquityValues() As Double 'CB58863

    ''' <summary>
    ''' Sets up the two members other code depends on: a commissions object and an empty transaction
    ''' array, both needed before AddTransaction, CompareTo or the binary methods can run.
    ''' </summary>
    Public Sub New()
        moCommissions = New CCommissions
        ' An upper bound of -1 gives an empty array rather than Nothing, which AddTransaction
        ' relies on when it reads Length to find the next slot.
        ReDim matTransactions(-1)
    End Sub
    ''' <summary>
    ''' These performance results are stored and handed to a clone by Clone; CompareTo,
    ''' CopyProperties and the binary stream do not include them.
    ''' </summary>
    Private mdStartingBalance As Double 'CB58863
    Private mdEndingBalance As Double 'CB58863
    Private mdNetProfit As Double 'CB58863
    Private mfAveragePercentInvested As Single 'CB58863
    Private mfAnnualPercentReturn As Single 'CB58863
    Private mfMaxDrawdown As Single 'CB58863
    Private mfMaxDrawdownPercent As Single 'CB58863
    Private mfPercentReturn As Single 'CB58863
    Private mnNumberOfTrades As Integer 'CB58863
    Private mfHitRate As Single 'CB58863
    Private mfReturnvsDrawdown As Single
    Private mfProfitPerTrade As Single

    ''' <summary>
    ''' Compares field by field and returns at the first difference, so earlier fields dominate:
    ''' name, number, type, bank and branch come first, then commissions, balances, permissions,
    ''' morning and daily figures, and Loaded last. Each step negates the other account's comparison
    ''' against this one, which yields this instance's order relative to the other, for example this
    ''' name "B" against "A" gives -("A".CompareTo("B")) = 1, so this account sorts after.
    ''' </summary>
    Public Function CompareTo(oObject As Object) As Integer Implements System.IComparable.CompareTo

        Dim vResults As Integer
        Dim oAccount As IAccount

        ' Handed to modOTError.FilterNativeException in the Catch filter and then appended to the
        ' logged stack text.
        Dim msTrace As String    'CB66102
        msTrace = String.Empty   'CB66102

        Try
            ' A Nothing argument returns -1, which places this instance ahead of Nothing in a
            ' sort.
            If oObject Is Nothing Then
                CompareTo = -1
                Return CompareTo
            Else
                If TypeOf oObject Is IAccount Then
                    oAccount = CType(oObject, IAccount)
                    ' String.CompareTo uses the current culture's rules, so the order of names and
                    ' the other string fields can differ between cultures.
                    vResults = -oAccount.AccountName.CompareTo(msAccountName)
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.AccountNumber.CompareTo(msAccountNumber))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    ' Enum values compare by their underlying numbers, so a lower account type
                    ' sorts first.
                    vResults = -(oAccount.AccountType.CompareTo(mnAccountType))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Bank.CompareTo(msBank))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Branch.CompareTo(msBranch))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    ' Boolean comparison treats False as lower than True; with the negation, an
                    ' account whose setting is True sorts after one whose setting is False, for
                    ' example -(False.CompareTo(True)) = -(-1) = 1.
                    vResults = -(oAccount.Commissions.IncrementalCommissionEnabled.CompareTo(moCommissions.IncrementalCommissionEnabled))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.MaxCommissionEnabled.CompareTo(moCommissions.MaxCommissionEnabled))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.MinCommissionEnabled.CompareTo(moCommissions.MinCommissionEnabled))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionFunds.CompareTo(moCommissions.CommissionFunds))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionFutures.CompareTo(moCommissions.CommissionFutures))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionOptionsPerContract.CompareTo(moCommissions.CommissionOptionsPerContract))
                    ' The per-trade option commission is consulted only when the per-contract
                    ' values are equal, making it a tie-break within the same step.
                    If vResults = 0 Then vResults = -(oAccount.Commissions.CommissionOptionsPerTrade.CompareTo(moCommissions.CommissionOptionsPerTrade))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionStocks.CompareTo(moCommissions.CommissionStocks))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.IncrementalCommission.CompareTo(moCommissions.IncrementalCommission))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.MaxCommission.CompareTo(moCommissions.MaxCommission))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.MinCommission.CompareTo(moCommissions.MinCommission))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionReferenceFutures.CompareTo(moCommissions.CommissionReferenceFutures))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionReferenceStocks.CompareTo(moCommissions.CommissionReferenceStocks))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionTypeFunds.CompareTo(moCommissions.CommissionTypeFunds))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionTypeFutures.CompareTo(moCommissions.CommissionTypeFutures))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.CommissionTypeStocks.CompareTo(moCommissions.CommissionTypeStocks))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.IncrementalCommissionLimit.CompareTo(moCommissions.IncrementalCommissionLimit))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.IncrementalCommissionType.CompareTo(moCommissions.IncrementalCommissionType))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Commissions.MaxCommissionType.CompareTo(moCommissions.MaxCommissionType))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    ' From here the balance and figure fields compare as numbers, so an account
                    ' with a larger value sorts after one with a smaller value once all earlier
                    ' fields match.
                    vResults = -(oAccount.Credit.CompareTo(mdCredit))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.CurrentBP.CompareTo(mdCurrentBP))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.CurrentCash.CompareTo(mdCurrentCash))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.CurrentEquity.CompareTo(mdCurrentEquity))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.CurrentExcess.CompareTo(mdCurrentExcess))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.ExchangeRate.CompareTo(mdExchangeRate))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.CustomerInfo.CompareTo(msCustomerInfo))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.DefaultAccount.CompareTo(mbDefaultAccount))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.PermedForEquities.CompareTo(mbPermedForEquities))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.PermedForFutures.CompareTo(mbPermedForFutures))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.PermedForForex.CompareTo(mbPermedForForex))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.PermedForOptions.CompareTo(mbPermedForOptions))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.Margin.CompareTo(mdMargin))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.MorningBP.CompareTo(mdMorningBP))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.MorningCash.CompareTo(mdMorningCash))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.MorningEquity.CompareTo(mdMorningEquity))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.MorningExcess.CompareTo(mdMorningExcess))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.MorningOvernightBP.CompareTo(mdMorningOvernightBP))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.QuantityToday.CompareTo(mfQuantityToday))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.RealizedPL.CompareTo(mdRealizedPL))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.UnrealizedPL.CompareTo(mdUnrealizedPL))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.OpeningBalance.CompareTo(mdOpeningBalance))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.LongPositionsValue.CompareTo(mdLongPositionsValue))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.ShortPositionsValue.CompareTo(mdShortPositionsValue))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.TaxType.CompareTo(mnTaxType))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.RequireNotificationConfirmation.CompareTo(mbRequireNotificationConfirmation))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    vResults = -(oAccount.TradesToday.CompareTo(mnTradesToday))
                    If vResults <> 0 Then
                        CompareTo = vResults
                        Return CompareTo
                    End If
                    ' Loaded is the last field, so its result is returned directly, 0 when every
                    ' field compared matched.
                    vResults = -(oAccount.Loaded.CompareTo(mbLoaded))
                    CompareTo = vResults
                    Return CompareTo
                Else
                    ' Any argument that is not an IAccount also returns -1, so such objects never
                    ' compare equal to an account.
                    CompareTo = -1
                    Return CompareTo
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
            ' After a filtered exception is logged, the function returns the value of CompareTo,
            ' which is 0 here because it is only assigned right before each Return.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Builds a new CAccount and copies this account's state into it through property setters, so
    ''' Nothing strings arrive as empty strings. Fields not assigned here, such as the buying-power
    ''' values, unsettled funds and the per-type stock and option position values, keep their
    ''' defaults in the copy.
    ''' </summary>
    Private Function IAccount_Clone() As IAccount Implements IAccount.Clone

        Dim oAccount As CAccount
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' The new instance comes from New, so it already has its own commissions object and an
        ' empty transaction array before anything is copied.
        oAccount = New CAccount
        ' Assigning through the CAccount-typed variable works because private members are
        ' accessible anywhere inside this class.
        oAccount.AccountName = msAccountName 'CB53940
        oAccount.AccountNumber = msAccountNumber 'CB53940
        oAccount.AccountType = mnAccountType
        oAccount.Bank = msBank 'CB53940
        oAccount.Branch = msBranch 'CB58046
        oAccount.Credit = mdCredit 'CB53940
        oAccount.OpeningBalance = mdOpeningBalance 'CB53940
        oAccount.CurrentBP = mdCurrentBP
        oAccount.CurrentCash = mdCurrentCash
        oAccount.CurrentEquity = mdCurrentEquity
        oAccount.CurrentExcess = mdCurrentExcess
        oAccount.ExchangeRate = mdExchangeRate 'CB53940
        oAccount.CustomerInfo = msCustomerInfo 'CB53940
        oAccount.DefaultAccount = mbDefaultAccount 'CB53940
        oAccount.Loaded = mbLoaded 'CB54403
        oAccount.PermedForEquities = mbPermedForEquities 'CB59090
        oAccount.PermedForFutures = mbPermedForFutures 'CB59090
        oAccount.PermedForForex = mbPermedForForex
        oAccount.PermedForOptions = mbPermedForOptions
        oAccount.Margin = mdMargin 'CB53940
        oAccount.MorningBP = mdMorningBP 'CB53940
        oAccount.MorningCash = mdMorningCash 'CB53940
        oAccount.MorningEquity = mdMorningEquity 'CB53940
        oAccount.LongPositionsValue = mdLongPositionsValue ' CB54619
        oAccount.ShortPositionsValue = mdShortPositionsValue ' CB54619
        oAccount.MorningExcess = mdMorningExcess 'CB53940
        oAccount.MorningOvernightBP = mdMorningOvernightBP 'CB53940
        oAccount.OpeningBalance = mdOpeningBalance 'CB53940
        oAccount.QuantityToday = mfQuantityToday 'CB53940
        oAccount.RealizedPL = mdRealizedPL 'CB53940
        oAccount.UnrealizedPL = mdUnrealizedPL 'CB53940
        oAccount.RequireNotificationConfirmation = mbRequireNotificationConfirmation 'CB53940
        oAccount.TaxType = mnTaxType 'CB53940
        oAccount.TradesToday = mnTradesToday 'CB53940
        ' Arrays are reference types, so the clone shares these same equity arrays with this
        ' account; a change to an element through either account shows in both.
        oAccount.EquityValues = madEquityValues ' CB58863
        oAccount.EquityDates = madEquityDates ' CB58863
        oAccount.StartingBalance = mdStartingBalance ' CB58863
        oAccount.EndingBalance = mdEndingBalance ' CB58863
        oAccount.NetProfit = mdNetProfit ' CB58863
        oAccount.PercentReturn = mfPercentReturn ' CB58863
        oAccount.MaxDrawdown = mfMaxDrawdown ' CB58863
        oAccount.MaxDrawdownPercent = mfMaxDrawdownPercent ' CB58863
        oAccount.ReturnvsDrawdown = mfReturnvsDrawdown ' CB58863
        oAccount.AnnualPercentReturn = mfAnnualPercentReturn ' CB58863
        oAccount.AveragePercentInvested = mfAveragePercentInvested ' CB58863
        oAccount.NumberOfTrades = mnNumberOfTrades ' CB58863
        oAccount.HitRate = mfHitRate ' CB58863
        oAccount.ProfitPerTrade = mfProfitPerTrade ' CB58863

        ' The clone keeps the commissions object it received from New and takes this account's
        ' settings through SetCommissions, rather than sharing moCommissions.
        oAccount.Commissions.SetCommissions(moCommissions) 'CB60169

        ' Transactions are re-added one by one so that the clone gets its own array; each
        ' structure is passed by value, so later edits here do not reach the clone.
        If matTransactions IsNot Nothing Then
            If matTransactions.Length > 0 Then
                For Each oTransaction In matTransactions
                    oAccount.AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
                Next
            End If
        End If

        ' The result is returned as IAccount because that interface is the only way outside code
        ' reaches the private members.
        IAccount_Clone = CType(oAccount, IAccount)

    End Function

    ''' <summary>
    ''' Overwrites this account's identity, balances, permissions, daily figures, commissions and
    ''' transactions from another IAccount. Unlike Clone, it leaves the equity arrays, the
    ''' performance statistics and the buying-power fields untouched, and it writes the string
    ''' fields directly, so a Nothing from the source stays Nothing here.
    ''' </summary>
    Private Sub IAccount_CopyProperties(oAccountSource As IAccount) Implements IAccount.CopyProperties

        msAccountName = oAccountSource.AccountName
        msAccountNumber = oAccountSource.AccountNumber 'CB53940
        mnAccountType = oAccountSource.AccountType 'CB53940
        msBank = oAccountSource.Bank 'CB53940
        msBranch = oAccountSource.Branch 'CB58046
        mdCredit = oAccountSource.Credit 'CB53940
        mdOpeningBalance = oAccountSource.OpeningBalance 'CB53940
        mdCurrentBP = oAccountSource.CurrentBP ' CB54619
        mdCurrentCash = oAccountSource.CurrentCash ' CB54619
        mdCurrentEquity = oAccountSource.CurrentEquity ' CB54619
        mdLongPositionsValue = oAccountSource.LongPositionsValue ' CB54619
        mdShortPositionsValue = oAccountSource.ShortPositionsValue ' CB54619
        mdCurrentExcess = oAccountSource.CurrentExcess ' CB54619
        mdExchangeRate = oAccountSource.ExchangeRate 'CB53940
        msCustomerInfo = oAccountSource.CustomerInfo 'CB53940
        mbDefaultAccount = oAccountSource.DefaultAccount 'CB53940
        mbLoaded = oAccountSource.Loaded 'CB54403
        mbPermedForEquities = oAccountSource.PermedForEquities 'CB59090
        mbPermedForFutures = oAccountSource.PermedForFutures  'CB59090
        mbPermedForOptions = oAccountSource.PermedForOptions
        mbPermedForForex = oAccountSource.PermedForForex 'CB106223
        mdMargin = oAccountSource.Margin 'CB53940
        mdMorningBP = oAccountSource.MorningBP 'CB53940
        mdMorningCash = oAccountSource.MorningCash 'CB53940
        mdMorningEquity = oAccountSource.MorningEquity 'CB53940
        mdMorningExcess = oAccountSource.MorningExcess 'CB53940
        mdMorningOvernightBP = oAccountSource.MorningOvernightBP 'CB53940
        mdOpeningBalance = oAccountSource.OpeningBalance 'CB53940
        mfQuantityToday = oAccountSource.QuantityToday 'CB53940
        mdRealizedPL = oAccountSource.RealizedPL 'CB53940
        mdUnrealizedPL = oAccountSource.UnrealizedPL 'CB53940
        mbRequireNotificationConfirmation = oAccountSource.RequireNotificationConfirmation 'CB53940
        mnTaxType = oAccountSource.TaxType 'CB53940
        mnTradesToday = oAccountSource.TradesToday 'CB53940

        'Set commissions
        moCommissions.SetCommissions(oAccountSource.Commissions)	'CB58046

        'Clear transactions
        ReDim matTransactions(-1)	'CB58046

        ' The local transactions were cleared just above, so if the source is this same instance
        ' NumTransactions reads 0 here and the list ends empty.
        If oAccountSource.NumTransactions > 0 Then
            Dim oTransaction As IAccount.TypeAccountTransaction
            For Each oTransaction In oAccountSource.Transactions
                ' Each source transaction is appended in order, so the indexes here match the
                ' source's indexes.
                AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Writes the account as a fixed sequence: five strings, the account type as Int16, the default
    ''' flag, the commissions block, fourteen Doubles, a Single, the tax type as Int16, two more
    ''' scalars, then a transaction count and that many records. FromBinary reads exactly this order
    ''' and these types, so any field added, removed or moved must be changed in both methods, and
    ''' fields not written here, such as UnrealizedPL and ExchangeRate, do not survive a round trip.
    ''' </summary>
    Private Sub IAccount_ToBinary(oWriter As System.IO.BinaryWriter) Implements IAccount.ToBinary
        Dim oTransaction As IAccount.TypeAccountTransaction
        Dim lIndex As Integer
        ' The extra parentheses pass a copy of the field, so StringToBinary cannot alter
        ' msAccountName even if its parameter is ByRef.
        CBinaryUtils.StringToBinary((msAccountName), oWriter) 'CB53940
        CBinaryUtils.StringToBinary((msAccountNumber), oWriter) 'CB53940
        CBinaryUtils.StringToBinary((msBank), oWriter) 'CB53940
        CBinaryUtils.StringToBinary((msBranch), oWriter) 'CB58046
        CBinaryUtils.StringToBinary(msCustomerInfo, oWriter)
        ' The enum is narrowed to Int16 to match the ReadInt16 in FromBinary; changing either
        ' width would shift every field after it.
        oWriter.Write(CShort(mnAccountType))
        oWriter.Write(mbDefaultAccount)
        ' The commissions data sits in the middle of the account stream, so its size as written by
        ' moCommissions must match what its FromBinary consumes or all later fields are read from
        ' the wrong place.
        moCommissions.ToBinary(oWriter)
        oWriter.Write(mdCredit) 'CB53940
        oWriter.Write(mdCurrentCash) 'CB53940
        oWriter.Write(mdCurrentBP) 'CB53940
        oWriter.Write(mdCurrentEquity) 'CB53940
        oWriter.Write(mdLongPositionsValue) 'CB54619
        oWriter.Write(mdShortPositionsValue) 'CB54619
        oWriter.Write(mdCurrentExcess) 'CB53940
        oWriter.Write(mdRealizedPL) 'CB53940
        oWriter.Write(mdMargin) 'CB53940
        oWriter.Write(mdMorningBP) 'CB53940
        oWriter.Write(mdMorningCash) 'CB53940
        oWriter.Write(mdMorningEquity) 'CB53940
        oWriter.Write(mdMorningExcess) 'CB53940
        oWriter.Write(mdMorningOvernightBP) 'CB53940
        oWriter.Write(mdOpeningBalance) 'CB53940
        oWriter.Write(mfQuantityToday) 'CB53940
        oWriter.Write(CShort(mnTaxType)) 'CB53940
        oWriter.Write(mnTradesToday) 'CB53940
        oWriter.Write(mbRequireNotificationConfirmation)
        ' The record count goes ahead of the records so the reader knows how many to read; an
        ' empty list writes 0 and no records.
        oWriter.Write(matTransactions.Length)

        For lIndex = 0 To matTransactions.Length - 1
            oTransaction = matTransactions(lIndex)
            ' Dates are stored as OLE Automation Doubles and rebuilt in FromBinary with
            ' Date.FromOADate.
            oWriter.Write(oTransaction.dTransDate.ToOADate())
            oWriter.Write(CShort(oTransaction.nTransType))
            oWriter.Write(oTransaction.dAmount)
            CBinaryUtils.StringToBinary(oTransaction.sMemo, oWriter)
        Next
    End Sub

    ''' <summary>
    ''' Reads the fields in the same order and with the same types that ToBinary writes, replacing
    ''' the stored values; members ToBinary does not write keep the values they had before the call.
    ''' </summary>
    Private Sub IAccount_FromBinary(oReader As System.IO.BinaryReader) Implements IAccount.FromBinary
        Dim oTransaction As IAccount.TypeAccountTransaction
        Dim lIndex As Integer
        Dim lCount As Integer

        msAccountName = CBinaryUtils.StringFromBinary(oReader) 'CB53940
        msAccountNumber = CBinaryUtils.StringFromBinary(oReader) 'CB53940
        msBank = CBinaryUtils.StringFromBinary(oReader) 'CB53940
        msBranch = CBinaryUtils.StringFromBinary(oReader) 'CB58046
        msCustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        mnAccountType = CType(oReader.ReadInt16, IAccount.enuAccountType)
        mbDefaultAccount = oReader.ReadBoolean
        ' The commissions object reads its own block here, and the account's remaining fields
        ' continue right after it in the stream.
        moCommissions.FromBinary(oReader)
        mdCredit = oReader.ReadDouble 'CB53940
        mdCurrentCash = oReader.ReadDouble 'CB53940
        mdCurrentBP = oReader.ReadDouble 'CB53940
        mdCurrentEquity = oReader.ReadDouble 'CB53940
        mdLongPositionsValue = oReader.ReadDouble 'CB54619
        mdShortPositionsValue = oReader.ReadDouble 'CB54619
        ' Derived rather than read: a long value of 1500 and a short value of -400 give 1500 + 400
        ' = 1900.
        mdTotalPositionsValue = System.Math.Abs(mdLongPositionsValue) + System.Math.Abs(mdShortPositionsValue) 'CB54520	'CB54619
        mdCurrentExcess = oReader.ReadDouble 'CB53940
        mdRealizedPL = oReader.ReadDouble 'CB53940
        mdMargin = oReader.ReadDouble 'CB53940
        mdMorningBP = oReader.ReadDouble 'CB53940
        mdMorningCash = oReader.ReadDouble 'CB53940
        mdMorningEquity = oReader.ReadDouble 'CB53940
        mdMorningExcess = oReader.ReadDouble 'CB53940
        mdMorningOvernightBP = oReader.ReadDouble 'CB53940
        mdOpeningBalance = oReader.ReadDouble 'CB53940
        mfQuantityToday = oReader.ReadSingle 'CB53940
        mnTaxType = CType(oReader.ReadInt16, IAccount.enuTaxType) 'CB53940
        mnTradesToday = oReader.ReadInt32 'CB53940
        mbRequireNotificationConfirmation = oReader.ReadBoolean

        ' The current transaction array is cleared first, so a count of zero or less leaves it
        ' empty.
        lCount = oReader.ReadInt32
        ReDim matTransactions(-1)
        If lCount > 0 Then
            ' With a positive count, the array is sized to hold exactly that many records, for
            ' example a count of 3 gives indexes 0 to 2.
            ReDim matTransactions(lCount - 1)
            For lIndex = 0 To lCount - 1
                ' Resetting the structure first keeps the record built for one entry from carrying
                ' any field into the next.
                oTransaction = Nothing
                oTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble)

                oTransaction.nTransType = CType(oReader.ReadInt16, IAccount.enuTransactionType)
                oTransaction.dAmount = oReader.ReadDouble
                ' The memo is the last field of each record, so the next loop pass starts reading
                ' at the following record's date.
                oTransaction.sMemo = CBinaryUtils.StringFromBinary(oReader)
                matTransactions(lIndex) = oTransaction
            Next
        End If

    End Sub

    ''' <summary>
    ''' Appends one transaction at the end. ReDim Preserve copies the array into one slot larger
    ''' each time, and the old Length becomes the new last index: with 3 entries, the array is
    ''' resized to upper bound 3, giving Length 4, and the new entry goes into index 3.
    ''' </summary>
    Private Sub AddTransaction(dTransDate As Date, nTransType As IAccount.enuTransactionType, dAmount As Double, sMemo As String) Implements IAccount.AddTransaction
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' Assigning Nothing resets the structure to its default before the four fields are filled.
        oTransaction = Nothing
        oTransaction.dTransDate = dTransDate
        oTransaction.nTransType = nTransType
        oTransaction.dAmount = dAmount
        oTransaction.sMemo = sMemo

        ReDim Preserve matTransactions(matTransactions.Length)
        matTransactions(matTransactions.Length - 1) = oTransaction

    End Sub

    ''' <summary>
    ''' Replaces the four fields of the transaction at the given zero-based index in place; an index
    ''' outside the array raises an exception, which is logged when modOTError's filter accepts it.
    ''' </summary>
    Public Sub EditTransaction(nTransactionNumber As Integer, dTransDate As Date, nTransType As IAccount.enuTransactionType, dAmount As Double, sMemo As String) Implements IAccount.EditTransaction

        Dim msTrace As String      'CB60841
        msTrace = String.Empty     'CB60841

        Try
            ' Array elements of a structure type are changed in place through the index, so the
            ' stored transaction itself is updated, not a copy.
            matTransactions(nTransactionNumber).dTransDate = dTransDate
            matTransactions(nTransactionNumber).nTransType = nTransType
            matTransactions(nTransactionNumber).dAmount = dAmount
            matTransactions(nTransactionNumber).sMemo = sMemo

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes the transaction at the given zero-based index by shifting later entries down one
    ''' place and then dropping the last slot. With four entries and index 1, entries 2 and 3 move
    ''' to 1 and 2, and the array shrinks to upper bound 2, giving three entries.
    ''' </summary>
    Public Sub DeleteTransaction(nTransactionNumber As Integer) Implements IAccount.DeleteTransaction

        Dim nIndex As Integer

        Dim msTrace As String      'CB60841
        msTrace = String.Empty     'CB60841

        Try
            For nIndex = nTransactionNumber + 1 To matTransactions.Length - 1
                matTransactions(nIndex - 1) = matTransactions(nIndex)
            Next

            ' Preserve keeps the shifted entries; the duplicate that the shift left in the old
            ' last slot is the one removed here.
            ReDim Preserve matTransactions(matTransactions.Length - 2)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' Empties the transaction list while keeping it a zero-length array, so NumTransactions reads
    ''' 0 and AddTransaction can still append.
    ''' </summary>
    Private Sub IAccount_ClearTransactions() Implements IAccount.ClearTransactions

        ReDim matTransactions(-1)

    End Sub

    ''' <summary>
    ''' Members declared Private but implementing IAccount can be reached from outside only through
    ''' an IAccount reference, not through a CAccount variable.
    ''' </summary>
    Private Property PermedForForex() As Boolean Implements IAccount.PermedForForex
        Get
            PermedForForex = mbPermedForForex
        End Get
        Set(value As Boolean)
            mbPermedForForex = value
        End Set
    End Property

    Private Property AccountType() As IAccount.enuAccountType Implements IAccount.AccountType
        Get
            AccountType = mnAccountType
        End Get
        Set(value As IAccount.enuAccountType)
            mnAccountType = value
        End Set
    End Property

    Private Property DefaultAccount() As Boolean Implements IAccount.DefaultAccount
        Get
            DefaultAccount = mbDefaultAccount
        End Get
        Set(value As Boolean)
            mbDefaultAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is stored as an empty string, so the field never holds Nothing after a value is
    ''' assigned through this setter.
    ''' </summary>
    Private Property Bank() As String Implements IAccount.Bank
        Get
            Bank = msBank
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                msBank = value
            Else
                msBank = "" 'CB58916
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same rule as Bank: Nothing becomes an empty string.
    ''' </summary>
    Private Property Branch() As String Implements IAccount.Branch
        Get
            Branch = msBranch
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                msBranch = value
            Else
                msBranch = "" 'CB58916
            End If
        End Set
    End Property

    Private Property Credit() As Double Implements IAccount.Credit
        Get
            Credit = mdCredit
        End Get
        Set(value As Double)
            mdCredit = value
        End Set
    End Property

    ''' <summary>
    ''' One of the few public members; the getter only reads a field, and any exception it raises is
    ''' logged when the filter accepts it.
    ''' </summary>
    Public Property OpeningBalance() As Double Implements IAccount.OpeningBalance
        Get
            Dim msTrace As String
            msTrace = String.Empty

            Try
                OpeningBalance = mdOpeningBalance

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
            End Try
        End Get
        Set(value As Double)
            ' Unlike the getter, the setter has no exception handling.
            mdOpeningBalance = value
        End Set
    End Property

    Private Property StockBuyingPower() As Double Implements IAccount.StockBuyingPower
        Get
            StockBuyingPower = mdStockBuyingPower
        End Get
        Set(value As Double)
            mdStockBuyingPower = value
        End Set
    End Property

    Private Property StockBuyingPowerSOD() As Double Implements IAccount.StockBuyingPowerSOD
        Get
            StockBuyingPowerSOD = mdStockBuyingPowerSOD
        End Get
        Set(value As Double)
            mdStockBuyingPowerSOD = value
        End Set
    End Property

    Private Property OptionBuyingPower() As Double Implements IAccount.OptionBuyingPower
        Get
            OptionBuyingPower = mdOptionBuyingPower
        End Get
        Set(value As Double)
            mdOptionBuyingPower = value
        End Set
    End Property

    Private Property OptionBuyingPowerSOD() As Double Implements IAccount.OptionBuyingPowerSOD
        Get
            OptionBuyingPowerSOD = mdOptionBuyingPowerSOD
        End Get
        Set(value As Double)
            mdOptionBuyingPowerSOD = value
        End Set
    End Property

    Private Property DayTradingBuyingPower() As Double Implements IAccount.DayTradingBuyingPower
        Get
            DayTradingBuyingPower = mdDayTradingBuyingPower
        End Get
        Set(value As Double)
            mdDayTradingBuyingPower = value
        End Set
    End Property

    Private Property DayTradingBuyingPowerSOD() As Double Implements IAccount.DayTradingBuyingPowerSOD
        Get
            DayTradingBuyingPowerSOD = mdDayTradingBuyingPowerSOD
        End Get
        Set(value As Double)
            mdDayTradingBuyingPowerSOD = value
        End Set
    End Property

    Private Property CurrentBP() As Double Implements IAccount.CurrentBP
        Get
            CurrentBP = mdCurrentBP
        End Get
        Set(value As Double)
            mdCurrentBP = value
        End Set
    End Property

    Private Property CurrentCash() As Double Implements IAccount.CurrentCash
        Get
            CurrentCash = mdCurrentCash
        End Get
        Set(value As Double)
            mdCurrentCash = value
        End Set
    End Property

    Private Property CurrentEquity() As Double Implements IAccount.CurrentEquity
        Get
            CurrentEquity = mdCurrentEquity
        End Get
        Set(value As Double)
            mdCurrentEquity = value
        End Set
    End Property

    Private Property UnsettledFunds() As Double Implements IAccount.UnsettledFunds
        Get
            UnsettledFunds = mdUnsettledFunds
        End Get
        Set(value As Double)
            mdUnsettledFunds = value
        End Set
    End Property

    Private Property FundsForWithdrawal() As Double Implements IAccount.FundsForWithdrawal
        Get
            FundsForWithdrawal = mdFundsFOrWithDrawal
        End Get
        Set(value As Double)
            mdFundsFOrWithDrawal = value
        End Set
    End Property

    Private Property LongStocksPositionsValue() As Double Implements IAccount.LongStocksPositionsValue
        Get
            LongStocksPositionsValue = mdLongStocksPositionsValue
        End Get
        Set(value As Double)
            mdLongStocksPositionsValue = value
        End Set
    End Property

    Private Property ShortStocksPositionsValue() As Double Implements IAccount.ShortStocksPositionsValue
        Get
            ShortStocksPositionsValue = mdShortStocksPositionsValue
        End Get
        Set(value As Double)
            mdShortStocksPositionsValue = value
        End Set
    End Property

    Private Property LongOptionsPositionsValue() As Double Implements IAccount.LongOptionsPositionsValue
        Get
            LongOptionsPositionsValue = mdLongOptionsPositionsValue
        End Get
        Set(value As Double)
            mdLongOptionsPositionsValue = value
        End Set
    End Property

    Private Property ShortOptionsPositionsValue() As Double Implements IAccount.ShortOptionsPositionsValue
        Get
            ShortOptionsPositionsValue = mdShortOptionsPositionsValue
        End Get
        Set(value As Double)
            mdShortOptionsPositionsValue = value
        End Set
    End Property

    Private Property LongPositionsValue() As Double Implements IAccount.LongPositionsValue
        Get
            LongPositionsValue = mdLongPositionsValue
        End Get
        Set(value As Double)
            mdLongPositionsValue = value
        End Set
    End Property

    Private Property ShortPositionsValue() As Double Implements IAccount.ShortPositionsValue
        Get
            ShortPositionsValue = mdShortPositionsValue
        End Get
        Set(value As Double)
            mdShortPositionsValue = value
        End Set
    End Property

    ''' <summary>
    ''' Its setter can replace the value FromBinary derived from the long and short totals; the next
    ''' FromBinary call recomputes it.
    ''' </summary>
    Private Property TotalPositionsValue() As Double Implements IAccount.TotalPositionsValue
        Get
            TotalPositionsValue = mdTotalPositionsValue
        End Get
        Set(value As Double)
            mdTotalPositionsValue = value
        End Set
    End Property

    Private Property CurrentExcess() As Double Implements IAccount.CurrentExcess
        Get
            CurrentExcess = mdCurrentExcess
        End Get
        Set(value As Double)
            mdCurrentExcess = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing is stored as an empty string, as with the other string setters.
    ''' </summary>
    Private Property CustomerInfo() As String Implements IAccount.CustomerInfo
        Get
            CustomerInfo = msCustomerInfo
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                msCustomerInfo = value
            Else
                msCustomerInfo = "" 'CB58916
            End If
        End Set
    End Property

    Private Property ExchangeRate() As Double Implements IAccount.ExchangeRate
        Get
            ExchangeRate = mdExchangeRate
        End Get
        Set(value As Double)
            mdExchangeRate = value
        End Set
    End Property

    Private Property Loaded() As Boolean Implements IAccount.Loaded
        Get
            Loaded = mbLoaded
        End Get
        Set(value As Boolean)
            mbLoaded = value
        End Set
    End Property

    Private Property RealizedPL() As Double Implements IAccount.RealizedPL
        Get
            RealizedPL = mdRealizedPL
        End Get
        Set(value As Double)
            mdRealizedPL = value
        End Set
    End Property

    Private Property UnrealizedPL() As Double Implements IAccount.UnrealizedPL
        Get
            UnrealizedPL = mdUnrealizedPL
        End Get
        Set(value As Double)
            mdUnrealizedPL = value
        End Set
    End Property

    Private Property RequireNotificationConfirmation() As Boolean Implements IAccount.RequireNotificationConfirmation
        Get
            RequireNotificationConfirmation = mbRequireNotificationConfirmation
        End Get
        Set(value As Boolean)
            mbRequireNotificationConfirmation = value
        End Set
    End Property

    ''' <summary>
    ''' Public like OpeningBalance, with the same logged read in the getter and a plain field write
    ''' in the setter.
    ''' </summary>
    Public Property TaxType() As IAccount.enuTaxType Implements IAccount.TaxType
        Get
            Dim msTrace As String
            msTrace = String.Empty

            Try
                TaxType = mnTaxType 'CB53940

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
            End Try
        End Get
        Set(value As IAccount.enuTaxType)
            mnTaxType = value
        End Set
    End Property

    Private Property Margin() As Double Implements IAccount.Margin
        Get
            Margin = mdMargin
        End Get
        Set(value As Double)
            mdMargin = value
        End Set
    End Property

    Private Property MarginBalance() As Double Implements IAccount.MarginBalance
        Get
            MarginBalance = mdMarginBalance
        End Get
        Set(value As Double)
            mdMarginBalance = value
        End Set
    End Property

    Private Property MorningBP() As Double Implements IAccount.MorningBP
        Get
            MorningBP = mdMorningBP
        End Get
        Set(value As Double)
            mdMorningBP = value
        End Set
    End Property

    Private Property MorningCash() As Double Implements IAccount.MorningCash
        Get
            MorningCash = mdMorningCash
        End Get
        Set(value As Double)
            mdMorningCash = value
        End Set
    End Property

    Private Property MorningEquity() As Double Implements IAccount.MorningEquity
        Get
            MorningEquity = mdMorningEquity
        End Get
        Set(value As Double)
            mdMorningEquity = value
        End Set
    End Property

    Private Property MorningExcess() As Double Implements IAccount.MorningExcess
        Get
            MorningExcess = mdMorningExcess
        End Get
        Set(value As Double)
            mdMorningExcess = value
        End Set
    End Property

    Private Property MorningOvernightBP() As Double Implements IAccount.MorningOvernightBP
        Get
            MorningOvernightBP = mdMorningOvernightBP
        End Get
        Set(value As Double)
            mdMorningOvernightBP = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing becomes an empty string; Clone relies on this setter, so cloned names are never
    ''' Nothing.
    ''' </summary>
    Private Property AccountName() As String Implements IAccount.AccountName 'CB53940
        Get
            AccountName = msAccountName
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                msAccountName = value
            Else
                msAccountName = "" 'CB58916
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same Nothing-to-empty rule as AccountName.
    ''' </summary>
    Private Property AccountNumber() As String Implements IAccount.AccountNumber 'CB53940
        Get
            AccountNumber = msAccountNumber
        End Get
        Set(value As String)
            If value IsNot Nothing Then
                msAccountNumber = value
            Else
                msAccountNumber = "" 'CB58916
            End If
        End Set
    End Property

    Private Property QuantityToday() As Single Implements IAccount.QuantityToday
        Get
            QuantityToday = mfQuantityToday
        End Get
        Set(value As Single)
            mfQuantityToday = value
        End Set
    End Property

    Private Property TradesToday() As Integer Implements IAccount.TradesToday
        Get
            TradesToday = mnTradesToday
        End Get
        Set(value As Integer)
            mnTradesToday = value
        End Set
    End Property

    Private Property PermedForEquities() As Boolean Implements IAccount.PermedForEquities
        Get
            PermedForEquities = mbPermedForEquities 'CB59090
        End Get
        Set(value As Boolean)
            mbPermedForEquities = value 'CB59090
        End Set
    End Property

    Private Property PermedForFutures() As Boolean Implements IAccount.PermedForFutures
        Get
            PermedForFutures = mbPermedForFutures 'CB59090
        End Get
        Set(value As Boolean)
            mbPermedForFutures = value 'CB59090
        End Set
    End Property

    ''' <summary>
    ''' Public with a logged getter, like OpeningBalance and TaxType.
    ''' </summary>
    Public Property PermedForOptions() As Boolean Implements IAccount.PermedForOptions
        Get
            Dim msTrace As String
            msTrace = String.Empty

            Try
                PermedForOptions = mbPermedForOptions

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), msTrace)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & msTrace, False)
            End Try
        End Get
        Set(value As Boolean)
            mbPermedForOptions = value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the commissions object outright; assigning Nothing would leave
    ''' CompareTo, Clone, CopyProperties and the binary methods without an object to call.
    ''' </summary>
    Private Property Commissions() As ICommissions Implements IAccount.Commissions
        Get
            Commissions = moCommissions
        End Get
        Set(value As ICommissions)
            moCommissions = value
        End Set
    End Property

    ''' <summary>
    ''' Reads the array length, so it is 0 after New, ClearTransactions or a load with a zero count.
    ''' </summary>
    Private ReadOnly Property NumTransactions() As Integer Implements IAccount.NumTransactions
        Get
            NumTransactions = matTransactions.Length
        End Get
    End Property

    ''' <summary>
    ''' Returns a copy of the structure, so changing the result does not alter the stored
    ''' transaction; EditTransaction is the way to change one.
    ''' </summary>
    Private ReadOnly Property Transaction(nIndex As Integer) As IAccount.TypeAccountTransaction Implements IAccount.Transaction
        Get
            Transaction = matTransactions(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' Returns the internal array itself, so a caller that writes into its elements changes this
    ''' account's transactions directly.
    ''' </summary>
    Private ReadOnly Property Transactions() As IAccount.TypeAccountTransaction() Implements IAccount.Transactions
        Get
            Transactions = matTransactions
        End Get
    End Property

    ''' <summary>
    ''' The getter and setter pass the array reference as is, so callers and this account share the
    ''' same array.
    ''' </summary>
    Private Property EquityDates() As Date() Implements IAccount.EquityDates
        Get
            EquityDates = madEquityDates
        End Get
        Set(value As Date())
            madEquityDates = value
        End Set
    End Property

    Private Property EquityValues() As Double() Implements IAccount.EquityValues
        Get
            EquityValues = madEquityValues
        End Get
        Set(value As Double())
            madEquityValues = value
        End Set
    End Property

    ''' <summary>
    ''' This and the following statistics properties only store and return their values; nothing in
    ''' this class computes them.
    ''' </summary>
    Private Property StartingBalance() As Double Implements IAccount.StartingBalance
        Get
            StartingBalance = mdStartingBalance
        End Get
        Set(value As Double)
            mdStartingBalance = value
        End Set
    End Property

    Private Property EndingBalance() As Double Implements IAccount.EndingBalance
        Get
            EndingBalance = mdEndingBalance
        End Get
        Set(value As Double)
            mdEndingBalance = value
        End Set
    End Property

    Private Property NetProfit() As Double Implements IAccount.NetProfit
        Get
            NetProfit = mdNetProfit
        End Get
        Set(value As Double)
            mdNetProfit = value
        End Set
    End Property

    Private Property PercentReturn() As Single Implements IAccount.PercentReturn
        Get
            PercentReturn = mfPercentReturn
        End Get
        Set(value As Single)
            mfPercentReturn = value
        End Set
    End Property

    Private Property AnnualPercentReturn() As Single Implements IAccount.AnnualPercentReturn
        Get
            AnnualPercentReturn = mfAnnualPercentReturn
        End Get
        Set(value As Single)
            mfAnnualPercentReturn = value
        End Set
    End Property

    Private Property AveragePercentInvested() As Single Implements IAccount.AveragePercentInvested
        Get
            AveragePercentInvested = mfAveragePercentInvested
        End Get
        Set(value As Single)
            mfAveragePercentInvested = value
        End Set
    End Property

    Private Property MaxDrawdown() As Single Implements IAccount.MaxDrawdown
        Get
            MaxDrawdown = mfMaxDrawdown
        End Get
        Set(value As Single)
            mfMaxDrawdown = value
        End Set
    End Property

    Private Property MaxDrawdownPercent() As Single Implements IAccount.MaxDrawdownPercent
        Get
            MaxDrawdownPercent = mfMaxDrawdownPercent
        End Get
        Set(value As Single)
            mfMaxDrawdownPercent = value
        End Set
    End Property

    Private Property ReturnvsDrawdown() As Single Implements IAccount.ReturnvsDrawdown
        Get
            ReturnvsDrawdown = mfReturnvsDrawdown
        End Get
        Set(value As Single)
            mfReturnvsDrawdown = value
        End Set
    End Property

    Private Property NumberOfTrades() As Integer Implements IAccount.NumberOfTrades
        Get
            NumberOfTrades = mnNumberOfTrades
        End Get
        Set(value As Integer)
            mnNumberOfTrades = value
        End Set
    End Property

    Private Property HitRate() As Single Implements IAccount.HitRate
        Get
            HitRate = mfHitRate
        End Get
        Set(value As Single)
            mfHitRate = value
        End Set
    End Property

    Private Property ProfitPerTrade() As Single Implements IAccount.ProfitPerTrade
        Get
            ProfitPerTrade = mfProfitPerTrade
        End Get
        Set(value As Single)
            mfProfitPerTrade = value
        End Set
    End Property

End Class
