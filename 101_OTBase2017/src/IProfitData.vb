' Declares the settings used in profit calculation for a symbol: currency, default margin and
' exchange rate, price factor, lot size, leverage, pip and spread. Margin, ExchangeRate and
' PriceAdjustment have no setter here. The methods that take margin or exchange-rate inputs are
' SetCalculatedFields, Calculate and the SetMargin and SetExchangeRate overloads, each of which
' accepts either a record number or a date.
Imports System.Runtime.InteropServices
<Guid("418F2AF2-2550-4623-A955-14A8ADDED107")> _
Public Interface IProfitData

    Property CurrencyIndicator() As enuGlobalCurrencyIndicator
    Property DefaultMargin() As Double
    Property DefaultExchangeRate() As Double
    Property PriceFactor() As Double
    Property LotSize() As Double
    ReadOnly Property PriceAdjustment() As Single
    Property Leverage() As Double
    Property Pip() As Double
    Property Spread() As Double
    Property SymbolType() As enuSymbolType
    ReadOnly Property Margin() As Double
    ReadOnly Property ExchangeRate() As Double
    ReadOnly Property ExchangeRateUSDBase() As Boolean
    Function IsValid() As Boolean

    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(ByVal fClose As Single)
    Function UseMargin() As Boolean

End Interface
