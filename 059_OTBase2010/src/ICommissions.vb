' Commission and slippage settings for stocks, funds, options and futures, each an amount paired
' with an enuCalculationMethod. Maximum, minimum and incremental commissions each have an Enabled
' flag. CalculateCommissions takes profit data, symbol type, quantity, price and an entry flag,
' and returns a Double. SetCommissions takes another ICommissions, and ToBinary and FromBinary
' persist the settings.
Option Strict Off
Option Explicit On

Public Interface ICommissions
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference
    Property MaxCommissionEnabled() As Boolean
    Property MaxCommission() As Double
    Property MaxCommissionType() As enuCalculationMethod
    Property MinCommissionEnabled() As Boolean
    Property MinCommission() As Double
    Property IncrementalCommissionEnabled() As Boolean
    Property IncrementalCommission() As Double
    Property IncrementalCommissionType() As enuCalculationMethod
    Property IncrementalCommissionLimit() As Integer
    Property CommissionFunds() As Double
    Property CommissionTypeFunds() As enuCalculationMethod
    Property CommissionOptions() As Double
    Property CommissionTypeOptions() As enuCalculationMethod
    Property CommissionFutures() As Double
    Property CommissionTypeFutures() As enuCalculationMethod
    Property CommissionReferenceFutures() As enuCommissionReference
    Property SlippageStocks() As Double
    Property SlippageTypeStocks() As enuCalculationMethod
    Property SlippageFunds() As Double
    Property SlippageTypeFunds() As enuCalculationMethod
    Property SlippageOptions() As Double
    Property SlippageTypeOptions() As enuCalculationMethod
    Property SlippageFutures() As Double
    Property SlippageTypeFutures() As enuCalculationMethod
    ''' <summary>
    ''' FromBinary must read in the order ToBinary wrote, because the binary stream carries no field
    ''' names.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
    Sub FromBinary(ByVal oReader As System.IO.BinaryReader)
    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double
End Interface
