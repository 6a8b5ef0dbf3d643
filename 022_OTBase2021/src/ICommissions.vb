''' <summary>
''' Holds commission and slippage settings for stocks, funds, options and futures, with most amounts
''' paired with an enuCalculationMethod. It adds max, min and incremental rules, each gated by an
''' Enabled flag. ToBinary and FromBinary persist the settings, and SetCommissions takes another
''' instance's values. CalculateCommissions prices one trade from profit data, symbol type,
''' quantity, price and an entry flag.
''' </summary>
Public Interface ICommissions

    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks As enuCommissionReference
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer
    Property CommissionFunds() As Double 'splitting commissions between funds and stocks
    Property CommissionTypeFunds() As enuCalculationMethod
    Property CommissionOptionsPerTrade() As Double
    ''' <summary>
    ''' Options use a per-trade and a per-contract amount, neither with a calculation type.
    ''' </summary>
    Property CommissionOptionsPerContract() As Double
    Property CommissionFutures() As Double 'perc of notional
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures As enuCommissionReference

    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod
    Property SlippageOptions() As Double 'bid/ask spread
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

    ''' <summary>
    ''' ToBinary and FromBinary must write and read the same fields in the same order, or saved
    ''' settings will load into the wrong properties.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
