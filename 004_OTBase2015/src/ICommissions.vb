' Holds commission and slippage settings for stocks, mutual funds, options and futures. Each
' amount pairs with an enuCalculationMethod, and stock and futures commissions also pair with an
' enuCommissionReference. CalculateCommissions turns quantity and price into a Double charge, with
' bEntry marking the entry side.
Imports System.IO

Public Interface ICommissions

    ' Stocks
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference

    ''' <summary>
    ''' The maximum, minimum and incremental commissions each have an Enabled flag kept separate
    ''' from the amount, and the minimum has no calculation type.
    ''' </summary>
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod

    Property MinCommissionEnabled As Boolean
    Property MinCommission() As Double

    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer


    ' Mutual Funds
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod

    ' Options - per contract
    Property CommissionOptionsPerTrade() As Double
    ''' <summary>
    ''' Options commissions have a per-trade and a per-contract amount but no calculation method
    ''' property.
    ''' </summary>
    Property CommissionOptionsPerContract() As Double

    ' Futures
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference

    ' Slippage
    ' -----------------------------------------------------------------
    ' Stocks
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod

    ' Mutual Funds
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod

    ' Options
    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod

    ' Futures
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod


    ''' <summary>
    ''' FromBinary must read fields in the order ToBinary writes them, because a BinaryReader stream
    ''' holds no field names.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double
End Interface
