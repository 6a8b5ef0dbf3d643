' Declares commission and slippage settings for stocks, funds, options and futures, with optional
' maximum, minimum and incremental commission rules. It also declares binary persistence and a
' calculation method. CalculateCommissions takes the profit data, symbol type, quantity, price and
' the bEntry flag, and returns the amount as a Double.
Imports System.IO
Public Interface ICommissions
#Region " Properties "
    Property CommissionStocks() As Double
    Property CommissionTypeStocks() As enuCalculationMethod
    Property CommissionReferenceStocks() As enuCommissionReference
    ''' <summary>
    ''' Each optional rule pairs an Enabled flag with its amount. The maximum and incremental rules
    ''' also carry a calculation method, and the incremental rule adds an Integer limit.
    ''' </summary>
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
    ''' <summary>
    ''' Unlike stocks, funds and futures, options use two fixed figures, one per trade and one per
    ''' contract, and have no commission calculation-method property.
    ''' </summary>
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
#End Region

#Region " Public Methods "
    Sub ToBinary(ByVal oWriter As BinaryWriter)
    Sub FromBinary(ByVal oReader As BinaryReader)
    Sub SetCommissions(ByVal oCommissions As ICommissions)
    Function CalculateCommissions(ByVal oProfitData As IProfitData, ByVal nSymbolType As enuSymbolType, ByVal dQuantity As Double, ByVal dPrice As Double, ByVal bEntry As Boolean) As Double
#End Region
End Interface
