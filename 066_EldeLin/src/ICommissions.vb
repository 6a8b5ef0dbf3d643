' Contract for a commission and slippage model: per-asset-class amounts paired with an
' enuCalculationMethod, optional minimum, maximum and incremental commission rules, binary
' persistence, copying from another instance, and a calculation from symbol type, quantity, price
' and an entry flag.
Imports System.IO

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
    Property CommissionOptionsPerTrade() As Double
    Property CommissionOptionsPerContract() As Double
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
    ''' ToBinary and FromBinary work on a BinaryWriter and BinaryReader, which carry no field tags,
    ''' so the read order must match the write order field for field or values shift.
    ''' </summary>
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double
End Interface
