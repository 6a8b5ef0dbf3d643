' Holds one trading account's identity, permissions, balances, buying-power figures, commission
' settings, a growable list of cash transactions and performance statistics, and exposes them
' through IAccount. Most members only wrap fields. The real work is in a few places: CompareTo
' orders accounts field by field, Clone and CopyProperties copy state into a new or existing
' account, and ToBinary and FromBinary write and read one fixed record. ToBinary and FromBinary
' must agree on field order and types. The transaction array is shared by the add, edit, delete,
' clear, count and serialization members. Commission data lives in a separate ICommissions object,
' and comparison, copying and serialization all call into it.
Imports System.Runtime.InteropServices
Imports OTBase2020.IAccount

''' <summary>
''' Inheriting MarshalByRefObject means an instance that crosses an application-domain boundary
''' reaches the other side as a proxy to this object, not as a copy. Property calls made from there
''' act on this instance. Most IAccount members are Private, so they can only be reached through an
''' IAccount reference. CompareTo, OpeningBalance, TaxType, PermedForOptions, EditTransaction and
''' DeleteTransaction are Public, so they can also be called on a CAccount variable.
''' </summary>
Public Class CAccount
    Inherits MarshalByRefObject
    Implements OTBase2020.IAccount

    '================================================================================
    'Implement IComparable
    '================================================================================
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        ' Orders accounts field by field, and the first field that differs decides. Each
        ' comparison calls the argument's value against this account's and negates it, so a
        ' positive result means this account sorts after the argument. The order of the blocks
        ' below is the sort precedence.
        Const PROCEDURE_NAME As String = "CompareTo"
        ' Passed to the exception filter and included in the logged message under the native-stack
        ' heading.
        Dim sNativeStack As String = String.Empty

        ' The filter in the Catch clause runs before the stack unwinds. An exception it rejects is
        ' not caught here and propagates to the caller.
        Try

            Dim nResult As Integer

            ' A missing argument returns -1 instead of throwing, so this account sorts before
            ' Nothing.
            If oObject Is Nothing Then
                CompareTo = -1    'Non-zero
                Exit Function
            End If

            ' An object that is not an IAccount is treated like Nothing: the result is -1 and no
            ' exception is raised.
            If Not TypeOf oObject Is IAccount Then
                CompareTo = -1    'Non-zero
                Exit Function
            Else
                Dim oAccount As IAccount = CType(oObject, IAccount)

                ' String.CompareTo uses the current culture's rules. Example: this name is "Beta"
                ' and the argument is "Alpha". Then "Alpha".CompareTo("Beta") is negative, the
                ' negation makes it positive, and this account sorts after. The call is made on
                ' the argument's AccountName, so that value must not be Nothing.
                nResult = -oAccount.AccountName.CompareTo(msAccountName)
                ' An Integer used as an If condition converts to Boolean. Any non-zero result ends
                ' the comparison; zero falls through to the next field.
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.AccountNumber.CompareTo(msAccountNumber)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' Enum values compare by their underlying numbers, so the order follows the
                ' declared values of enuAccountType, not their names.
                nResult = -oAccount.AccountType.CompareTo(mnAccountType)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Bank.CompareTo(msBank)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Branch.CompareTo(msBranch)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' From here on, both this account's moCommissions and the argument's Commissions
                ' must be objects. A Nothing on either side raises NullReferenceException, which
                ' goes to the filter below. Booleans order False before True. Example: this value
                ' is True and the argument's is False, so False.CompareTo(True) is -1, negated to
                ' 1.
                nResult = -oAccount.Commissions.IncrementalCommissionEnabled.CompareTo(moCommissions.IncrementalCommissionEnabled)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.MaxCommissionEnabled.CompareTo(moCommissions.MaxCommissionEnabled)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.MinCommissionEnabled.CompareTo(moCommissions.MinCommissionEnabled)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionFunds.CompareTo(moCommissions.CommissionFunds)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionFutures.CompareTo(moCommissions.CommissionFutures)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionOptionsPerContract.CompareTo(moCommissions.CommissionOptionsPerContract)
                ' The per-contract and per-trade option commissions share one exit. The per-trade
                ' values are compared only when the per-contract values tie, which gives the same
                ' result as two separate blocks.
                If nResult = 0 Then nResult = -oAccount.Commissions.CommissionOptionsPerTrade.CompareTo(moCommissions.CommissionOptionsPerTrade)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionStocks.CompareTo(moCommissions.CommissionStocks)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.IncrementalCommission.CompareTo(moCommissions.IncrementalCommission)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.MaxCommission.CompareTo(moCommissions.MaxCommission)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.MinCommission.CompareTo(moCommissions.MinCommission)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionReferenceFutures.CompareTo(moCommissions.CommissionReferenceFutures)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionReferenceStocks.CompareTo(moCommissions.CommissionReferenceStocks)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionTypeFunds.CompareTo(moCommissions.CommissionTypeFunds)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionTypeFutures.CompareTo(moCommissions.CommissionTypeFutures)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.CommissionTypeStocks.CompareTo(moCommissions.CommissionTypeStocks)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.IncrementalCommissionLimit.CompareTo(moCommissions.IncrementalCommissionLimit)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.IncrementalCommissionType.CompareTo(moCommissions.IncrementalCommissionType)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Commissions.MaxCommissionType.CompareTo(moCommissions.MaxCommissionType)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' Double.CompareTo orders NaN before every number and treats two NaNs as equal.
                ' Example: this Credit is 500 and the argument's is 300, so 300.CompareTo(500) is
                ' -1, negated to 1, and this account sorts after.
                nResult = -oAccount.Credit.CompareTo(mdCredit)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.CurrentBP.CompareTo(mdCurrentBP)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.CurrentCash.CompareTo(mdCurrentCash)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.CurrentEquity.CompareTo(mdCurrentEquity)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.CurrentExcess.CompareTo(mdCurrentExcess)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' ExchangeRate takes part in the ordering here, but it is not part of the binary
                ' record that ToBinary writes.
                nResult = -oAccount.ExchangeRate.CompareTo(mdExchangeRate)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.CustomerInfo.CompareTo(msCustomerInfo)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' The flags from here on (DefaultAccount and the four permission flags) follow the
                ' same rule as the commission flags: False sorts before True.
                nResult = -oAccount.DefaultAccount.CompareTo(mbDefaultAccount)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.PermedForEquities.CompareTo(mbPermedForEquities)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.PermedForFutures.CompareTo(mbPermedForFutures)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.PermedForForex.CompareTo(mbPermedForForex)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.PermedForOptions.CompareTo(mbPermedForOptions)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.Margin.CompareTo(mdMargin)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.MorningBP.CompareTo(mdMorningBP)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.MorningCash.CompareTo(mdMorningCash)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.MorningEquity.CompareTo(mdMorningEquity)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.MorningExcess.CompareTo(mdMorningExcess)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.MorningOvernightBP.CompareTo(mdMorningOvernightBP)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.QuantityToday.CompareTo(mfQuantityToday)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.RealizedPL.CompareTo(mdRealizedPL)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.UnrealizedPL.CompareTo(mdUnrealizedPL)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.OpeningBalance.CompareTo(mdOpeningBalance)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.LongPositionsValue.CompareTo(mdLongPositionsValue)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.ShortPositionsValue.CompareTo(mdShortPositionsValue)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.TaxType.CompareTo(mnTaxType)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.RequireNotificationConfirmation.CompareTo(mbRequireNotificationConfirmation)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                nResult = -oAccount.TradesToday.CompareTo(mnTradesToday)
                If nResult Then
                    CompareTo = nResult
                    Exit Function
                End If

                ' Loaded is the last key and its result is returned directly, so two accounts that
                ' are equal in every listed field give 0. Fields not compared above play no part:
                ' the buying-power values, the transaction list, the equity arrays and the
                ' performance statistics. Accounts that differ only in those compare as equal.
                CompareTo = -oAccount.Loaded.CompareTo(mbLoaded)

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            ' When the filter accepts an exception, it is logged and the function returns whatever
            ' CompareTo holds at that point. Every assignment except the last is followed at once
            ' by Exit Function, so that value is 0 and the two accounts are reported as equal.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)

        End Try

    End Function

    '================================================================================
    'Implement IAccount
    '================================================================================
    Private msAccountName As String
    ''' <summary>
    ''' Like msAccountName above, these string fields start as Nothing. Once set through their
    ''' properties they always hold a string, because each setter replaces Nothing with an empty
    ''' string.
    ''' </summary>
    Private msAccountNumber As String
    Private msCustomerInfo As String
    ''' <summary>
    ''' Stored as the enum but serialized as Int16, so the value must fit in 16 bits.
    ''' </summary>
    Private mnAccountType As IAccount.enuAccountType
    Private mbDefaultAccount As Boolean
    ''' <summary>
    ''' Copied, cloned and used as the last CompareTo key, but not written to the binary record.
    ''' After FromBinary it keeps whatever value it had before.
    ''' </summary>
    Private mbLoaded As Boolean
    Private mbPermedForEquities As Boolean
    Private mbPermedForFutures As Boolean
    Private mbPermedForForex As Boolean
    Private mbPermedForOptions As Boolean
    Private msBank As String
    Private msBranch As String

    ''' <summary>
    ''' Reference to the commission settings. The Commissions setter stores the caller's object
    ''' itself. CopyProperties and Clone instead copy values into an existing object through
    ''' SetCommissions. CompareTo, CopyProperties, ToBinary and FromBinary all call into it and need
    ''' it to be an object.
    ''' </summary>
    Private moCommissions As ICommissions
    Private mdOpeningBalance As Double
    Private mdCredit As Double
    Private mdDayTradingBuyingPower As Double
    Private mdDayTradingBuyingPowerSOD As Double
    Private mdStockBuyingPower As Double
    Private mdStockBuyingPowerSOD As Double
    Private mdOptionBuyingPower As Double
    Private mdOptionBuyingPowerSOD As Double
    Private mdCurrentBP As Double
    Private mdCurrentCash As Double
    Private mdCurrentEquity As Double
    Private mdCurrentTotalValue As Double
    Private mdLongPositionsValue As Double
    Private mdUnsettledFunds As Double
    Private mdFundsFOrWithDrawal As Double
    Private mdShortPositionsValue As Double
    Private mdLongStocksPositionsValue As Double
    Private mdShortStocksPositionsValue As Double
    Private mdLongOptionsPositionsValue As Double
    Private mdShortOptionsPositionsValue As Double
    ''' <summary>
    ''' Derived in FromBinary as the sum of the absolute long and short values; otherwise it changes
    ''' only through its own setter. Nothing here recomputes it when LongPositionsValue or
    ''' ShortPositionsValue change.
    ''' </summary>
    Private mdTotalPositionsValue As Double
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
    ''' <summary>
    ''' A Single rather than a Double, so it takes four bytes in the binary record.
    ''' </summary>
    Private mfQuantityToday As Single
    Private mbRequireNotificationConfirmation As Boolean
    Private mnTradesToday As Integer
    Private mnTaxType As IAccount.enuTaxType

    'Extras for Optimalog
    Private matTransactions() As IAccount.TypeAccountTransaction

    ''' <summary>
    ''' The transaction array declared above starts as Nothing. AddTransaction, DeleteTransaction,
    ''' NumTransactions and ToBinary all read its Length, so ClearTransactions, CopyProperties or
    ''' FromBinary must have given it an array first. The two equity arrays here are stored exactly
    ''' as passed in, and nothing in this class checks that their lengths match.
    ''' </summary>
    Private madEquityDates() As Date
    Private madEquityValues() As Double
    ''' <summary>
    ''' These statistics are only stored and returned. No member here calculates them, CompareTo
    ''' ignores them, and they are not in the binary record. Clone copies them; CopyProperties does
    ''' not.
    ''' </summary>
    Private mdStartingBalance As Double
    Private mdEndingBalance As Double
    Private mdNetProfit As Double
    Private mfAveragePercentInvested As Single
    Private mfAnnualPercentReturn As Single
    Private mfMaxDrawdown As Single
    Private mfMaxDrawdownPercent As Single
    Private mfPercentReturn As Single
    Private mnNumberOfTrades As Integer
    Private mfHitRate As Single
    Private mfReturnvsDrawdown As Single
    Private mfProfitPerTrade As Single

    '---------------------------------------------------------------------------
    Private Function IAccount_Clone() As IAccount Implements IAccount.Clone
        Const PROCEDURE_NAME As String = "IAccount_Clone"

        '---------------------------------------------------------------------------

        Dim oAccount As IAccount
        Dim nIndex As Integer
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' The copy is filled through its IAccount properties rather than its fields. As a result,
        ' the string setters' Nothing-to-empty rule applies to the clone.
        oAccount = New OTBase2020.CAccount()
        oAccount.AccountName = msAccountName
        oAccount.AccountNumber = msAccountNumber
        oAccount.AccountType = mnAccountType
        oAccount.Bank = msBank
        oAccount.Branch = msBranch
        oAccount.Credit = mdCredit
        oAccount.OpeningBalance = mdOpeningBalance
        oAccount.CurrentBP = mdCurrentBP
        oAccount.CurrentCash = mdCurrentCash
        oAccount.CurrentEquity = mdCurrentEquity
        oAccount.CurrentExcess = mdCurrentExcess
        oAccount.ExchangeRate = mdExchangeRate
        oAccount.CustomerInfo = msCustomerInfo
        oAccount.DefaultAccount = mbDefaultAccount
        oAccount.Loaded = mbLoaded
        oAccount.PermedForEquities = mbPermedForEquities
        oAccount.PermedForFutures = mbPermedForFutures
        oAccount.PermedForForex = mbPermedForForex
        oAccount.PermedForOptions = mbPermedForOptions
        oAccount.Margin = mdMargin
        oAccount.MorningBP = mdMorningBP
        oAccount.MorningCash = mdMorningCash
        oAccount.MorningEquity = mdMorningEquity
        oAccount.LongPositionsValue = mdLongPositionsValue
        oAccount.ShortPositionsValue = mdShortPositionsValue
        oAccount.MorningExcess = mdMorningExcess
        oAccount.MorningOvernightBP = mdMorningOvernightBP
        oAccount.OpeningBalance = mdOpeningBalance
        oAccount.QuantityToday = mfQuantityToday
        oAccount.RealizedPL = mdRealizedPL
        oAccount.UnrealizedPL = mdUnrealizedPL
        oAccount.RequireNotificationConfirmation = mbRequireNotificationConfirmation
        oAccount.TaxType = mnTaxType
        oAccount.TradesToday = mnTradesToday

        ' Arrays are reference types, so the clone receives the same EquityValues and EquityDates
        ' arrays, not copies. A change to an element made through either account is seen by both.
        oAccount.EquityValues = madEquityValues
        oAccount.EquityDates = madEquityDates
        oAccount.StartingBalance = mdStartingBalance
        oAccount.EndingBalance = mdEndingBalance
        oAccount.NetProfit = mdNetProfit
        oAccount.PercentReturn = mfPercentReturn
        oAccount.MaxDrawdown = mfMaxDrawdown
        oAccount.MaxDrawdownPercent = mfMaxDrawdownPercent
        oAccount.ReturnvsDrawdown = mfReturnvsDrawdown
        oAccount.AnnualPercentReturn = mfAnnualPercentReturn
        oAccount.AveragePercentInvested = mfAveragePercentInvested
        oAccount.NumberOfTrades = mnNumberOfTrades
        oAccount.HitRate = mfHitRate
        oAccount.ProfitPerTrade = mfProfitPerTrade

        ' Commission settings are copied by calling SetCommissions on the object the new account's
        ' Commissions property returns, not by handing over this account's reference. The new
        ' account must therefore already hold a commissions object.
        oAccount.Commissions.SetCommissions(moCommissions)

        ' Unlike the other transaction paths, this one accepts matTransactions being Nothing. A
        ' Nothing or empty list simply means no transactions are added to the clone.
        If Not matTransactions Is Nothing Then
            If matTransactions.Length > 0 Then
                For Each oTransaction In matTransactions
                    ' Each call grows the clone's array by one element. Transactions are added in
                    ' order, so indices in the clone match this account's indices.
                    oAccount.AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
                Next
            End If
        End If

        Return oAccount
    End Function
    '---------------------------------------------------------------------------
    Private Sub IAccount_CopyProperties(ByVal oAccountSource As IAccount) Implements IAccount.CopyProperties
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' Overwrites this account's fields from the source, read through its IAccount getters.
        ' Some fields are not touched and keep their current values, among them the buying-power
        ' values, TotalPositionsValue, MarginBalance, the equity arrays and the performance
        ' statistics.
        msAccountName = oAccountSource.AccountName
        msAccountNumber = oAccountSource.AccountNumber
        mnAccountType = oAccountSource.AccountType
        msBank = oAccountSource.Bank
        msBranch = oAccountSource.Branch
        mdCredit = oAccountSource.Credit
        mdOpeningBalance = oAccountSource.OpeningBalance
        mdCurrentBP = oAccountSource.CurrentBP
        mdCurrentCash = oAccountSource.CurrentCash
        mdCurrentEquity = oAccountSource.CurrentEquity
        mdLongPositionsValue = oAccountSource.LongPositionsValue
        mdShortPositionsValue = oAccountSource.ShortPositionsValue
        mdCurrentExcess = oAccountSource.CurrentExcess
        mdExchangeRate = oAccountSource.ExchangeRate
        msCustomerInfo = oAccountSource.CustomerInfo
        mbDefaultAccount = oAccountSource.DefaultAccount
        mbLoaded = oAccountSource.Loaded
        mbPermedForEquities = oAccountSource.PermedForEquities
        mbPermedForFutures = oAccountSource.PermedForFutures
        mbPermedForForex = oAccountSource.PermedForForex
        mbPermedForOptions = oAccountSource.PermedForOptions
        mdMargin = oAccountSource.Margin
        mdMorningBP = oAccountSource.MorningBP
        mdMorningCash = oAccountSource.MorningCash
        mdMorningEquity = oAccountSource.MorningEquity
        mdMorningExcess = oAccountSource.MorningExcess
        mdMorningOvernightBP = oAccountSource.MorningOvernightBP
        mdOpeningBalance = oAccountSource.OpeningBalance
        mfQuantityToday = oAccountSource.QuantityToday
        mdRealizedPL = oAccountSource.RealizedPL
        mdUnrealizedPL = oAccountSource.UnrealizedPL
        mbRequireNotificationConfirmation = oAccountSource.RequireNotificationConfirmation
        mnTaxType = oAccountSource.TaxType
        mnTradesToday = oAccountSource.TradesToday

        ' Requires moCommissions to be an object already. Its values are replaced from the
        ' source's Commissions, but this account keeps its own reference.
        moCommissions.SetCommissions(oAccountSource.Commissions)

        ' Clearing to an empty array first means the result holds exactly the source's
        ' transactions, never a mix with the old ones. It also leaves the array non-Nothing when
        ' the source has none.
        ReDim matTransactions(-1)
        If oAccountSource.NumTransactions > 0 Then
            ' Each source transaction goes through IAccount_AddTransaction, which grows this
            ' account's array by one slot per call. The source's array is only read.
            For Each oTransaction In oAccountSource.Transactions
                IAccount_AddTransaction(oTransaction.dTransDate, oTransaction.nTransType, oTransaction.dAmount, oTransaction.sMemo)
            Next
        End If

    End Sub
    '---------------------------------------------------------------------------
    Private Sub IAccount_ToBinary(ByVal oWriter As System.IO.BinaryWriter) Implements IAccount.ToBinary
        Dim i As Integer
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' Record layout, which FromBinary reads back in exactly this order. Five strings in
        ' CBinaryUtils format, AccountType as Int16, DefaultAccount as a Boolean, the commissions
        ' block, fifteen Doubles, a Single, TaxType as Int16, TradesToday as Int32, a Boolean,
        ' then the transaction count and the transaction records. Changing the order or a type
        ' here without the same change in FromBinary misreads every field after it.
        CBinaryUtils.StringToBinary(msAccountName, oWriter)
        CBinaryUtils.StringToBinary(msAccountNumber, oWriter)
        CBinaryUtils.StringToBinary(msBank, oWriter)
        CBinaryUtils.StringToBinary(msBranch, oWriter)
        CBinaryUtils.StringToBinary(msCustomerInfo, oWriter)
        ' CShort on an enum whose value is outside Int16 range raises OverflowException. The
        ' writer is then left partly written.
        oWriter.Write(CShort(mnAccountType))
        oWriter.Write(mbDefaultAccount)
        ' The commissions object writes its own bytes at this point, so its format is part of this
        ' record's layout.
        moCommissions.ToBinary(oWriter)
        ' Fifteen Doubles follow at 8 bytes each, 120 bytes in all. Adding the Single (4), TaxType
        ' (2), TradesToday (4) and the final Boolean (1) makes 131 bytes from Credit through
        ' RequireNotificationConfirmation. CurrentCash is written before CurrentBP.
        oWriter.Write(mdCredit)
        oWriter.Write(mdCurrentCash)
        oWriter.Write(mdCurrentBP)
        oWriter.Write(mdCurrentEquity)
        oWriter.Write(mdLongPositionsValue)
        oWriter.Write(mdShortPositionsValue)
        oWriter.Write(mdCurrentExcess)
        oWriter.Write(mdRealizedPL)
        oWriter.Write(mdMargin)
        oWriter.Write(mdMorningBP)
        oWriter.Write(mdMorningCash)
        oWriter.Write(mdMorningEquity)
        oWriter.Write(mdMorningExcess)
        oWriter.Write(mdMorningOvernightBP)
        oWriter.Write(mdOpeningBalance)
        oWriter.Write(mfQuantityToday)
        oWriter.Write(CShort(mnTaxType))
        oWriter.Write(mnTradesToday)
        ' ExchangeRate, UnrealizedPL, Loaded, the four permission flags and the buying-power
        ' values are not in the record. An account loaded with FromBinary keeps its own values for
        ' them.
        oWriter.Write(mbRequireNotificationConfirmation)

        ' The count is written as an Int32 taken from matTransactions.Length, so the array must
        ' exist. Each record after it is an 8-byte date, a 2-byte type, an 8-byte amount and a
        ' memo string. Example: three transactions add 3 × 18 = 54 bytes plus their memos after
        ' the 4-byte count.
        oWriter.Write(matTransactions.Length)
        For i = 0 To matTransactions.Length - 1
            oTransaction = matTransactions(i)
            ' Dates are stored as OLE Automation Doubles through ToOADate and restored with
            ' Date.FromOADate.
            oWriter.Write(oTransaction.dTransDate.ToOADate)
            oWriter.Write(CShort(oTransaction.nTransType))
            oWriter.Write(oTransaction.dAmount)
            CBinaryUtils.StringToBinary(oTransaction.sMemo, oWriter)
        Next i

    End Sub
    '-----------------------------------------------------------------------------
    Private Sub IAccount_FromBinary(ByVal oReader As System.IO.BinaryReader) Implements IAccount.FromBinary

        Dim nNumTrans As Integer
        Dim nIndex As Integer
        Dim oTransaction As IAccount.TypeAccountTransaction

        ' Fields are overwritten as they are read. A BinaryReader that runs past the end of the
        ' stream throws EndOfStreamException, which has no handler here. In that case this account
        ' is left with some fields new and the rest old.
        msAccountName = CBinaryUtils.StringFromBinary(oReader)
        msAccountNumber = CBinaryUtils.StringFromBinary(oReader)
        msBank = CBinaryUtils.StringFromBinary(oReader)
        msBranch = CBinaryUtils.StringFromBinary(oReader)
        msCustomerInfo = CBinaryUtils.StringFromBinary(oReader)
        ' The Int16 is cast to the enum without a range check, so a number with no named member is
        ' kept as it is.
        mnAccountType = CType(oReader.ReadInt16, IAccount.enuAccountType)
        mbDefaultAccount = oReader.ReadBoolean

        ' Reads the commissions block at the same position where ToBinary wrote it. moCommissions
        ' must already be an object.
        Call moCommissions.FromBinary(oReader)

        mdCredit = oReader.ReadDouble
        mdCurrentCash = oReader.ReadDouble
        mdCurrentBP = oReader.ReadDouble
        mdCurrentEquity = oReader.ReadDouble
        mdLongPositionsValue = oReader.ReadDouble
        mdShortPositionsValue = oReader.ReadDouble
        ' Derived rather than read. Example: long 10000 and short -4000 give 10000 + 4000 = 14000,
        ' whatever sign is stored for short values.
        mdTotalPositionsValue = Math.Abs(mdLongPositionsValue) + Math.Abs(mdShortPositionsValue)
        mdCurrentExcess = oReader.ReadDouble
        mdRealizedPL = oReader.ReadDouble
        mdMargin = oReader.ReadDouble
        mdMorningBP = oReader.ReadDouble
        mdMorningCash = oReader.ReadDouble
        mdMorningEquity = oReader.ReadDouble
        mdMorningExcess = oReader.ReadDouble
        mdMorningOvernightBP = oReader.ReadDouble
        mdOpeningBalance = oReader.ReadDouble
        mfQuantityToday = oReader.ReadSingle
        mnTaxType = CType(oReader.ReadInt16, IAccount.enuTaxType)
        mnTradesToday = oReader.ReadInt32
        mbRequireNotificationConfirmation = oReader.ReadBoolean

        ' The current transaction array is cleared first, so a count of zero or less leaves it
        ' empty.
        nNumTrans = oReader.ReadInt32
        ReDim matTransactions(-1)
        If nNumTrans > 0 Then
            ' The array is sized once from the count. Example: a count of 3 gives upper bound 2,
            ' so indices 0 to 2 are filled in stream order.
            ReDim matTransactions(nNumTrans - 1)
            For nIndex = 0 To nNumTrans - 1
                oTransaction = New IAccount.TypeAccountTransaction
                ' The OLE Automation Double written by ToBinary is turned back into a Date here.
                oTransaction.dTransDate = Date.FromOADate(oReader.ReadDouble)
                oTransaction.nTransType = CType(oReader.ReadInt16, IAccount.enuTransactionType)
                oTransaction.dAmount = oReader.ReadDouble
                oTransaction.sMemo = CBinaryUtils.StringFromBinary(oReader)
                matTransactions(nIndex) = oTransaction
            Next nIndex
        End If
    End Sub
    '---------------------------------------------------------------------------
    Private Sub IAccount_AddTransaction(ByVal dTransDate As Date, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As System.Double, ByVal sMemo As String) Implements IAccount.AddTransaction
        Dim oAccountTransaction As IAccount.TypeAccountTransaction

        ' Builds the record from the four arguments. sMemo is stored as passed, including Nothing.
        oAccountTransaction = New IAccount.TypeAccountTransaction
        oAccountTransaction.dTransDate = dTransDate
        oAccountTransaction.nTransType = nTransType
        oAccountTransaction.dAmount = dAmount
        oAccountTransaction.sMemo = sMemo

        'Increase array size
        ReDim Preserve matTransactions(matTransactions.Length)

        ' ReDim Preserve copies the old elements into a new array one element longer. Example:
        ' with 3 entries, matTransactions(3) gives length 4 and the new record lands at index 3.
        ' The Length is read first, so the array must already exist. A caller still holding the
        ' array returned earlier by Transactions keeps the old, shorter array.
        matTransactions(matTransactions.Length - 1) = oAccountTransaction

    End Sub
    '---------------------------------------------------------------------------
    Public Sub EditTransaction(ByVal nTransactionNumber As Integer, ByVal dTransDate As Date, ByVal nTransType As IAccount.enuTransactionType, ByVal dAmount As Double, ByVal sMemo As String) Implements IAccount.EditTransaction
        Const PROCEDURE_NAME As String = "EditTransaction"
        Dim sNativeStack As String = String.Empty

        Try
            ' nTransactionNumber is a zero-based index, the same as for Item and
            ' DeleteTransaction. An index outside 0 to NumTransactions - 1 raises
            ' IndexOutOfRangeException on this first line. The exception goes to the filter and,
            ' if caught, is logged with no field changed.
            matTransactions(nTransactionNumber).dTransDate = dTransDate
            matTransactions(nTransactionNumber).nTransType = nTransType
            matTransactions(nTransactionNumber).dAmount = dAmount
            matTransactions(nTransactionNumber).sMemo = sMemo

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try

    End Sub
    '---------------------------------------------------------------------------
    Public Sub DeleteTransaction(ByVal nTransactionNumber As Integer) Implements IAccount.DeleteTransaction
        Const PROCEDURE_NAME As String = "DeleteTransaction"
        Dim sNativeStack As String = String.Empty

        Dim nIndex As Integer

        Try
            'Remove the item from the array and decrease array size
            For nIndex = nTransactionNumber + 1 To matTransactions.Length - 1
                ' Shifts every later record down one slot. Example: length 4, delete index 1.
                ' Elements 2 and 3 move to slots 1 and 2, then the ReDim below keeps indices 0 to
                ' 2.
                matTransactions(nIndex - 1) = matTransactions(nIndex)
            Next nIndex

            ' Length - 2 is the new upper bound, one element fewer than before. ReDim Preserve
            ' drops the last slot, which after the shift duplicates the slot before it. When the
            ' deleted index is the last one, the loop does nothing and this line alone removes the
            ' record.
            ReDim Preserve matTransactions(matTransactions.Length - 2)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
        End Try
    End Sub
    '---------------------------------------------------------------------------
    Private Sub IAccount_ClearTransactions() Implements IAccount.ClearTransactions
        ' An upper bound of -1 gives an empty array rather than Nothing. NumTransactions then
        ' returns 0, and later AddTransaction calls work.
        ReDim matTransactions(-1)
    End Sub

    '================================================================================
    'Implement IAccount properties
    '================================================================================

    '---------------------------------------------------------------------------
    Private Property IAccount_AccountType() As IAccount.enuAccountType Implements IAccount.AccountType
        Set(ByVal Value As IAccount.enuAccountType)
            mnAccountType = Value
        End Set
        Get
            Return mnAccountType
        End Get
    End Property
    '---------------------------------------------------------------------------
    Private Property IAccount_DefaultAccount() As Boolean Implements IAccount.DefaultAccount
        Set(ByVal Value As Boolean)
            mbDefaultAccount = Value
        End Set
        Get
            Return mbDefaultAccount
        End Get
    End Property
    '---------------------------------------------------------------------------
    Private Property IAccount_Bank() As String Implements IAccount.Bank
        Set(ByVal Value As String)
            ' Nothing is stored as an empty string. After any set, Bank returns a string, so
            ' ToBinary and CompareTo receive a string from it.
            If Not Value Is Nothing Then
                msBank = Value
            Else
                msBank = ""
            End If
        End Set
        Get
            Return msBank
        End Get
    End Property
    '---------------------------------------------------------------------------
    Private Property IAccount_Branch() As String Implements IAccount.Branch
        Set(ByVal Value As String)
            ' Same Nothing-to-empty rule as Bank.
            If Not Value Is Nothing Then
                msBranch = Value
            Else
                msBranch = ""
            End If
        End Set
        Get
            Return msBranch
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_Credit() As Double Implements IAccount.Credit
        Set(ByVal Value As Double)
            mdCredit = Value
        End Set
        Get
            Return mdCredit
        End Get
    End Property
    '--------------------------------------------------------------------------
    Public Property OpeningBalance() As Double Implements IAccount.OpeningBalance
        Get
            ' Public, so this getter can also be called on a CAccount variable. The value is
            ' returned by assigning to the property name. If the filter accepts an exception, it
            ' is logged and the getter returns the Double default of 0.
            Const PROCEDURE_NAME As String = "OpeningBalance"
            Dim sNativeStack As String = String.Empty

            Try
                OpeningBalance = mdOpeningBalance

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
        Set(value As Double)
            mdOpeningBalance = value
        End Set
    End Property

    '--------------------------------------------------------------------------
    Private Property IAccount_StockBuyingPower() As Double Implements IAccount.StockBuyingPower
        Set(ByVal Value As Double)
            mdStockBuyingPower = Value
        End Set
        Get
            Return mdStockBuyingPower
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_StockBuyingPowerSOD() As Double Implements IAccount.StockBuyingPowerSOD
        Set(ByVal Value As Double)
            mdStockBuyingPowerSOD = Value
        End Set
        Get
            Return mdStockBuyingPowerSOD
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_OptionBuyingPower() As Double Implements IAccount.OptionBuyingPower
        Set(ByVal Value As Double)
            mdOptionBuyingPower = Value
        End Set
        Get
            Return mdOptionBuyingPower
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_OptionBuyingPowerSOD() As Double Implements IAccount.OptionBuyingPowerSOD
        Set(ByVal Value As Double)
            mdOptionBuyingPowerSOD = Value
        End Set
        Get
            Return mdOptionBuyingPowerSOD
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_DayTradingBuyingPower() As Double Implements IAccount.DayTradingBuyingPower
        Set(ByVal Value As Double)
            mdDayTradingBuyingPower = Value
        End Set
        Get
            Return mdDayTradingBuyingPower
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_DayTradingBuyingPowerSOD() As Double Implements IAccount.DayTradingBuyingPowerSOD
        Set(ByVal Value As Double)
            mdDayTradingBuyingPowerSOD = Value
        End Set
        Get
            Return mdDayTradingBuyingPowerSOD
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_CurrentBP() As Double Implements IAccount.CurrentBP
        Set(ByVal Value As Double)
            mdCurrentBP = Value
        End Set
        Get
            Return mdCurrentBP
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_CurrentCash() As Double Implements IAccount.CurrentCash
        Set(ByVal Value As Double)
            mdCurrentCash = Value
        End Set
        Get
            Return mdCurrentCash
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_CurrentEquity() As Double Implements IAccount.CurrentEquity
        Set(ByVal Value As Double)
            mdCurrentEquity = Value
        End Set
        Get
            Return mdCurrentEquity
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_UnsettledFunds() As Double Implements IAccount.UnsettledFunds
        Set(ByVal Value As Double)
            mdUnsettledFunds = Value
        End Set
        Get
            Return mdUnsettledFunds
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_FundsForWithdrawal() As Double Implements IAccount.FundsForWithdrawal
        Set(ByVal Value As Double)
            mdFundsFOrWithDrawal = Value
        End Set
        Get
            Return mdFundsFOrWithDrawal
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_LongStocksPositionsValue() As Double Implements IAccount.LongStocksPositionsValue
        Set(ByVal Value As Double)
            mdLongStocksPositionsValue = Value
        End Set
        Get
            Return mdLongStocksPositionsValue
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_ShortStocksPositionsValue() As Double Implements IAccount.ShortStocksPositionsValue
        Set(ByVal Value As Double)
            mdShortStocksPositionsValue = Value
        End Set
        Get
            Return mdShortStocksPositionsValue
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_LongOptionsPositionsValue() As Double Implements IAccount.LongOptionsPositionsValue
        Set(ByVal Value As Double)
            mdLongOptionsPositionsValue = Value
        End Set
        Get
            Return mdLongOptionsPositionsValue
        End Get
    End Property

    Private Property IAccount_ShortOptionsPositionsValue() As Double Implements IAccount.ShortOptionsPositionsValue
        Set(ByVal Value As Double)
            mdShortOptionsPositionsValue = Value
        End Set
        Get
            Return mdShortOptionsPositionsValue
        End Get
    End Property

    Private Property IAccount_LongPositionsValue() As Double Implements IAccount.LongPositionsValue
        Set(ByVal Value As Double)
            mdLongPositionsValue = Value
        End Set
        Get
            Return mdLongPositionsValue
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_ShortPositionsValue() As Double Implements IAccount.ShortPositionsValue
        Set(ByVal Value As Double)
            mdShortPositionsValue = Value
        End Set
        Get
            Return mdShortPositionsValue
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_TotalPositionsValue() As Double Implements IAccount.TotalPositionsValue
        Set(ByVal Value As Double)
            ' Overwrites the derived total. A later FromBinary recomputes it from the long and
            ' short values, replacing anything set here.
            mdTotalPositionsValue = Value
        End Set
        Get
            Return mdTotalPositionsValue
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_CurrentExcess() As Double Implements IAccount.CurrentExcess
        Set(ByVal Value As Double)
            mdCurrentExcess = Value
        End Set
        Get
            Return mdCurrentExcess
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_CustomerInfo() As String Implements IAccount.CustomerInfo
        Set(ByVal Value As String)
            ' Same Nothing-to-empty rule as Bank.
            If Not Value Is Nothing Then
                msCustomerInfo = Value
            Else
                msCustomerInfo = ""
            End If
        End Set
        Get
            Return msCustomerInfo
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_ExchangeRate() As Double Implements IAccount.ExchangeRate
        Set(ByVal Value As Double)
            mdExchangeRate = Value
        End Set
        Get
            Return mdExchangeRate
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_Loaded() As Boolean Implements IAccount.Loaded
        Set(ByVal Value As Boolean)
            mbLoaded = Value
        End Set
        Get
            Return mbLoaded
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_RealizedPL() As Double Implements IAccount.RealizedPL
        Set(ByVal Value As Double)
            mdRealizedPL = Value
        End Set
        Get
            Return mdRealizedPL
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_UnrealizedPL() As Double Implements IAccount.UnrealizedPL
        Set(ByVal Value As Double)
            mdUnrealizedPL = Value
        End Set
        Get
            Return mdUnrealizedPL
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_RequireNotificationConfirmation() As Boolean Implements IAccount.RequireNotificationConfirmation
        Set(ByVal Value As Boolean)
            mbRequireNotificationConfirmation = Value
        End Set
        Get
            Return mbRequireNotificationConfirmation
        End Get
    End Property
    '--------------------------------------------------------------------------
    Public Property TaxType() As IAccount.enuTaxType Implements IAccount.TaxType
        Get
            Const PROCEDURE_NAME As String = "TaxType"
            Dim sNativeStack As String = String.Empty

            Try
                ' Same pattern as OpeningBalance: assigning to the property name sets the return
                ' value inside the filtered Try.
                TaxType = mnTaxType

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
        Set(value As IAccount.enuTaxType)
            mnTaxType = value
        End Set
    End Property

    '--------------------------------------------------------------------------
    Private Property IAccount_Margin() As Double Implements IAccount.Margin
        Set(ByVal Value As Double)
            mdMargin = Value
        End Set
        Get
            Return mdMargin
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MarginBalance() As Double Implements IAccount.MarginBalance
        Set(ByVal Value As Double)
            mdMarginBalance = Value
        End Set
        Get
            Return mdMarginBalance
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MorningBP() As Double Implements IAccount.MorningBP
        Set(ByVal Value As Double)
            mdMorningBP = Value
        End Set
        Get
            Return mdMorningBP
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MorningCash() As Double Implements IAccount.MorningCash
        Set(ByVal Value As Double)
            mdMorningCash = Value
        End Set
        Get
            Return mdMorningCash
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MorningEquity() As Double Implements IAccount.MorningEquity
        Set(ByVal Value As Double)
            mdMorningEquity = Value
        End Set
        Get
            Return mdMorningEquity
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MorningExcess() As Double Implements IAccount.MorningExcess
        Set(ByVal Value As Double)
            mdMorningExcess = Value
        End Set
        Get
            Return mdMorningExcess
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_MorningOvernightBP() As Double Implements IAccount.MorningOvernightBP
        Set(ByVal Value As Double)
            mdMorningOvernightBP = Value
        End Set
        Get
            Return mdMorningOvernightBP
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_AccountName() As String Implements IAccount.AccountName
        Set(ByVal Value As String)
            ' Same Nothing-to-empty rule as Bank, so CompareTo's first key is never Nothing once
            ' it has been set.
            If Not Value Is Nothing Then
                msAccountName = Value
            Else
                msAccountName = ""
            End If
        End Set
        Get
            Return msAccountName
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_AccountNumber() As String Implements IAccount.AccountNumber
        Set(ByVal Value As String)
            ' Same Nothing-to-empty rule as Bank.
            If Not Value Is Nothing Then
                msAccountNumber = Value
            Else
                msAccountNumber = ""
            End If
        End Set
        Get
            Return msAccountNumber
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_QuantityToday() As Single Implements IAccount.QuantityToday
        Set(ByVal Value As Single)
            mfQuantityToday = Value
        End Set
        Get
            Return mfQuantityToday
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_TradesToday() As Integer Implements IAccount.TradesToday
        Set(ByVal Value As Integer)
            mnTradesToday = Value
        End Set
        Get
            Return mnTradesToday
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_PermedForEquities() As Boolean Implements IAccount.PermedForEquities
        Set(ByVal Value As Boolean)
            mbPermedForEquities = Value
        End Set
        Get
            Return mbPermedForEquities
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_PermedForFutures() As Boolean Implements IAccount.PermedForFutures
        Set(ByVal Value As Boolean)
            mbPermedForFutures = Value
        End Set
        Get
            Return mbPermedForFutures
        End Get
    End Property
    '--------------------------------------------------------------------------
    Private Property IAccount_PermedForForex() As Boolean Implements IAccount.PermedForForex
        Set(ByVal Value As Boolean)
            mbPermedForForex = Value
        End Set
        Get
            Return mbPermedForForex
        End Get
    End Property
    '--------------------------------------------------------------------------
    Public Property PermedForOptions() As Boolean Implements IAccount.PermedForOptions
        Get
            Const PROCEDURE_NAME As String = "PermedForOptions"
            Dim sNativeStack As String = String.Empty

            Try
                ' Same filtered-getter pattern as OpeningBalance and TaxType.
                PermedForOptions = mbPermedForOptions

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeStack, False)
            End Try
        End Get
        Set(value As Boolean)
            mbPermedForOptions = value
        End Set
    End Property
    '-----------------------------------------------------------------------
    Private Property IAccount_Commissions() As ICommissions Implements IAccount.Commissions
        Set(ByVal Value As ICommissions)
            ' Stores the caller's object itself, so later changes made through that reference are
            ' seen by this account. A Nothing stored here makes CompareTo, CopyProperties,
            ' ToBinary and FromBinary raise NullReferenceException.
            moCommissions = Value
        End Set
        Get
            Return moCommissions
        End Get
    End Property
    '-----------------------------------------------------------------------
    Private ReadOnly Property IAccount_NumTransactions() As Integer Implements IAccount.NumTransactions
        Get
            ' Reads Length directly, so the array must exist. It returns 0 after
            ' ClearTransactions.
            Return matTransactions.Length
        End Get
    End Property
    '-----------------------------------------------------------------------
    Private ReadOnly Property IAccount_Transactions(ByVal nIndex As Integer) As IAccount.TypeAccountTransaction Implements IAccount.Item
        Get
            ' Zero-based, with the same indexing as EditTransaction and DeleteTransaction. An
            ' out-of-range index throws IndexOutOfRangeException, which has no handler here.
            Return matTransactions(nIndex)
        End Get
    End Property
    '-----------------------------------------------------------------------
    Private ReadOnly Property IAccount_Transactions() As IAccount.TypeAccountTransaction() Implements IAccount.Transactions
        Get
            ' Returns the backing array itself, not a copy. AddTransaction and DeleteTransaction
            ' replace it with new arrays through ReDim Preserve, so a caller keeping this
            ' reference does not see later additions or removals.
            Return matTransactions
        End Get
    End Property
    '-----------------------------------------------------------------------
    Private Property IAccount_EquityDates() As Date() Implements IAccount.EquityDates
        Set(value As Date())
            ' Stores the reference passed in. Clone hands this same array on to the copy.
            madEquityDates = value
        End Set
        Get
            Return madEquityDates
        End Get
    End Property

    Private Property IAccount_EquityValues() As Double() Implements IAccount.EquityValues
        Set(value As Double())
            madEquityValues = value
        End Set
        Get
            Return madEquityValues
        End Get
    End Property

    ''' <summary>
    ''' The performance values from here to the end are plain storage. None of them is derived from
    ''' the transactions or the equity arrays anywhere in this class.
    ''' </summary>
    Private Property IAccount_StartingBalance() As Double Implements IAccount.StartingBalance
        Set(value As Double)
            mdStartingBalance = value
        End Set
        Get
            Return mdStartingBalance
        End Get
    End Property

    Private Property IAccount_EndingBalance() As Double Implements IAccount.EndingBalance
        Set(value As Double)
            mdEndingBalance = value
        End Set
        Get
            Return mdEndingBalance
        End Get
    End Property

    Private Property IAccount_NetProfit() As Double Implements IAccount.NetProfit
        Set(value As Double)
            mdNetProfit = value
        End Set
        Get
            Return mdNetProfit
        End Get
    End Property

    Private Property IAccount_PercentReturn() As Single Implements IAccount.PercentReturn
        Set(value As Single)
            mfPercentReturn = value
        End Set
        Get
            Return mfPercentReturn
        End Get
    End Property

    Private Property IAccount_AnnualPercentReturn() As Single Implements IAccount.AnnualPercentReturn
        Set(value As Single)
            mfAnnualPercentReturn = value
        End Set
        Get
            Return mfAnnualPercentReturn
        End Get
    End Property

    Private Property IAccount_AveragePercentInvested() As Single Implements IAccount.AveragePercentInvested
        Set(value As Single)
            mfAveragePercentInvested = value
        End Set
        Get
            Return mfAveragePercentInvested
        End Get
    End Property

    Private Property IAccount_MaxDrawdown() As Single Implements IAccount.MaxDrawdown
        Set(value As Single)
            mfMaxDrawdown = value
        End Set
        Get
            Return mfMaxDrawdown
        End Get
    End Property

    Private Property IAccount_MaxDrawdownPercent() As Single Implements IAccount.MaxDrawdownPercent
        Set(value As Single)
            mfMaxDrawdownPercent = value
        End Set
        Get
            Return mfMaxDrawdownPercent
        End Get
    End Property

    Private Property IAccount_ReturnvsDrawdown() As Single Implements IAccount.ReturnvsDrawdown
        Set(value As Single)
            mfReturnvsDrawdown = value
        End Set
        Get
            Return mfReturnvsDrawdown
        End Get
    End Property

    Private Property IAccount_NumberOfTrades() As Integer Implements IAccount.NumberOfTrades
        Set(value As Integer)
            mnNumberOfTrades = value
        End Set
        Get
            Return mnNumberOfTrades
        End Get
    End Property

    Private Property IAccount_HitRate() As Single Implements IAccount.HitRate
        Set(value As Single)
            mfHitRate = value
        End Set
        Get
            Return mfHitRate
        End Get
    End Property

    Private Property IAccount_ProfitPerTrade() As Single Implements IAccount.ProfitPerTrade
        Set(value As Single)
            mfProfitPerTrade = value
        End Set
        Get
            Return mfProfitPerTrade
        End Get
    End Property

End Class
