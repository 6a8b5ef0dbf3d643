Option Strict Off
Option Explicit On

'------------------------------------------------------------------------------
'   Commissions used by all triggers
Public Interface ICommissions
    '------------------------------------------------------------------------------
    '   Stock Commissions
    Property CommissionStocks() As Double               ' Stocks: Commission amount (Don't multiply by 100)
    ''' <summary>
    ''' Whether CommissionStocks is a percent, a per-share amount or a fixed fee depends on this
    ''' setting. The amount alone has no unit.
    ''' </summary>
    Property CommissionTypeStocks() As enuCalculationMethod     ' Stocks: Is the commission a percent, per share, or fixed?
    Property CommissionReferenceStocks() As enuCommissionReference  ' Stocks: Does Otherwise the commission apply to either shares or dollar value?

    '------------------------------------------------------------------------------
    '   Limits on Commission
    Property MaxCommissionEnabled() As Boolean          ' Stocks: Are Maximum Commissions used?
    ''' <summary>
    ''' Each limit has its own Enabled flag stored separately from its amount, so setting an amount
    ''' does not switch the limit on.
    ''' </summary>
    Property MaxCommission() As Double                  ' Stocks: Maximum Commission Amount
    Property MaxCommissionType() As enuCalculationMethod        ' Stocks: How is the maximum commission calculated? (for example, percent of share total or fixed dollar cost  
    Property MinCommissionEnabled() As Boolean          ' Stocks: Are Minimum Commissions used?
    Property MinCommission() As Double                  ' Stocks: Minimum Commission Amount
    Property IncrementalCommissionEnabled() As Boolean  ' Stocks: Are Incremental Commissions used?
    Property IncrementalCommission() As Double          ' Stocks: Incremental Commission Amount
    Property IncrementalCommissionType() As enuCalculationMethod    ' Stocks: How is the incremental commission calculated? (for example, percent of share total or fixed dollar cost  
    ''' <summary>
    ''' The incremental threshold is an Integer, while every commission amount is a Double.
    ''' </summary>
    Property IncrementalCommissionLimit() As Integer    ' Stocks: Incremental limit before incremental commission used

    '------------------------------------------------------------------------------
    '   Fund Commission Amount
    '------------------------------------------------------------------------------
    Property CommissionFunds() As Double                ' Funds: Commission amount (Don't multipy by 100)
    ''' <summary>
    ''' Funds have a type but no reference property, unlike stocks and futures.
    ''' </summary>
    Property CommissionTypeFunds() As enuCalculationMethod

    '------------------------------------------------------------------------------
    '   Option Commission Amount
    '------------------------------------------------------------------------------
    Property CommissionOptionsPerTrade() As Double      ' Options: Per trade charge
    ''' <summary>
    ''' Options are charged per trade plus per contract, and no type property selects the
    ''' calculation method.
    ''' </summary>
    Property CommissionOptionsPerContract() As Double   ' Options: Per contract charge

    '------------------------------------------------------------------------------
    '   Futures Commission Amount
    '------------------------------------------------------------------------------
    Property CommissionFutures() As Double              ' Futures: Commission amount
    Property CommissionTypeFutures() As enuCalculationMethod  ' Futures: Is the commission a percent, per unit, or fixed?
    Property CommissionReferenceFutures() As enuCommissionReference    ' Futures:Does Otherwise the commission apply to either units or dollar value?

    '------------------------------------------------------------------------------
    '   Stock Slippage
    '------------------------------------------------------------------------------
    Property SlippageStocks() As Double                 ' Stocks: Slippage amount expressed in dollars
    ''' <summary>
    ''' Slippage units differ by instrument: dollars for stocks and funds, cents for options, ticks
    ''' for futures. A value cannot be copied across instrument types unchanged.
    ''' </summary>
    Property SlippageTypeStocks() As enuCalculationMethod   ' Stocks: Basis by which the slippage amount is calculated

    '------------------------------------------------------------------------------
    '   Fund Slippage
    '------------------------------------------------------------------------------
    Property SlippageFunds() As Double                  ' Funds: Slippage amount expressed in dollars
    Property SlippageTypeFunds() As enuCalculationMethod    ' Funds: Basis by which the slippage amount is calculated

    '------------------------------------------------------------------------------
    '   Option Slippage
    '------------------------------------------------------------------------------
    Property SlippageOptions() As Double                ' Options: Slippage amount expressed in cents
    Property SlippageTypeOptions() As enuCalculationMethod  ' Options: Basis by which the slippage amount is calculated

    '------------------------------------------------------------------------------
    '   Futures Slippage
    '------------------------------------------------------------------------------
    Property SlippageFutures() As Double                ' Futures: Slippage amount expressed in ticks
    Property SlippageTypeFutures() As enuCalculationMethod  ' Futures: Basis by which the slippage amount is calculated

    '------------------------------------------------------------------------------
    '   Read and write to a binary file
    '------------------------------------------------------------------------------
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' FromBinary must read fields in the order ToBinary wrote them. Adding a property means
    ''' changing both methods together, and data written before the change no longer lines up.
    ''' </summary>
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    '------------------------------------------------------------------------------
    ' Update commissions with the values from another commissions object
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    '------------------------------------------------------------------------------
    '   Calculate a simple commission
    '------------------------------------------------------------------------------
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
