' Describes commission and slippage settings for stocks, funds, options and futures, each amount
' paired with an enuCalculationMethod, with optional maximum, minimum and incremental stock
' limits. Settings are copied in bulk with SetCommissions, persisted with ToBinary and FromBinary,
' and applied by CalculateCommissions, which returns a Double charge for one entry or exit.
Option Explicit On


Public Interface ICommissions

  Property CommissionStocks As Double
  Property CommissionTypeStocks As enuCalculationMethod
  Property CommissionReferenceStocks As enuCommissionReference
  ''' <summary>
  ''' Each limit has its own Enabled flag beside its amount, so a stored amount and whether it
  ''' applies are set independently.
  ''' </summary>
  Property MaxCommissionEnabled As Boolean
  Property MaxCommission As Double
  Property MaxCommissionType As enuCalculationMethod
  Property MinCommissionEnabled As Boolean
  Property MinCommission As Double
  Property IncrementalCommissionEnabled As Boolean
  Property IncrementalCommission As Double
  Property IncrementalCommissionType As enuCalculationMethod
  ''' <summary>
  ''' The limit is an Integer, unlike the Double amounts around it.
  ''' </summary>
  Property IncrementalCommissionLimit As Integer

  Property CommissionFunds As Double
  Property CommissionTypeFunds As enuCalculationMethod

  ''' <summary>
  ''' Options use a per-trade and a per-contract amount with no calculation method.
  ''' </summary>
  Property CommissionOptionsPerTrade As Double
  Property CommissionOptionsPerContract As Double

  Property CommissionFutures As Double
  Property CommissionTypeFutures As enuCalculationMethod
  Property CommissionReferenceFutures As enuCommissionReference

  Property SlippageStocks As Double
  Property SlippageTypeStocks As enuCalculationMethod

  Property SlippageFunds As Double
  Property SlippageTypeFunds As enuCalculationMethod

  Property SlippageOptions As Double
  Property SlippageTypeOptions As enuCalculationMethod

  Property SlippageFutures As Double
  Property SlippageTypeFutures As enuCalculationMethod

  Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
  Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

  Sub SetCommissions(ByVal oCommissions As ICommissions)

  Function CalculateCommissions(ByVal oProfitData As IProfitData,
                                ByVal nSymbolType As enuSymbolType,
                                ByVal dQuantity As Double,
                                ByVal dPrice As Double,
                                ByVal bEntry As Boolean) As Double

End Interface
