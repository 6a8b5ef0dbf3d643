Option Explicit On



''' <summary>
''' Each asset class pairs an amount with an enuCalculationMethod, and the amount is applied through
''' that method, so change both together.
''' </summary>
Public Interface ICommissions

    '
    '   Commission Properties
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference

    '
    '   Maximum Commission Values
    Property MaxCommissionEnabled() As Boolean
    ''' <summary>
    ''' The maximum has its own calculation method, while MinCommission has none.
    ''' </summary>
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod

    '
    '   Minimum Commission Values
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double

    '
    '   Incremental Commission Values
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer

    '
    '   Commission Properties
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod

    '
    '   Commission Properties
    Property CommissionOptionsPerTrade() As Double
    ''' <summary>
    ''' Options have no calculation-method property. Instead, a per-trade amount and a per-contract
    ''' amount are held separately.
    ''' </summary>
    Property CommissionOptionsPerContract() As Double

    '
    '   Commission Properties
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference

    '
    '   Slippage Properties
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod

    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod

    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod

    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod

    '
    '   Binary serialzation methods
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    ''' <summary>
    ''' This must read fields in exactly the order ToBinary writes them, because BinaryReader has no
    ''' field markers.
    ''' </summary>
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

    '
    '   CopyProperties Method to handle settting all the properties of THIS object to all the properties on another
    Sub SetCommissions(ByVal oCommissions As ICommissions)

    '
    '   Method to calculate a commission from the properties of this object and the details of the requested trade
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double

End Interface
