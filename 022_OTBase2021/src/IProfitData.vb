' Holds per-symbol money settings: currency, default margin and exchange rate, price factor, lot
' size, leverage, pip and spread. Margin, ExchangeRate and PriceAdjustment have no setter here.
' Through this interface they can change only as a side effect of SetCalculatedFields, Calculate,
' SetMargin, SetExchangeRate or CalculateAdjustments. IsValid and IsMarginValid report on the
' current state.
Imports System.Runtime.InteropServices
<Guid("4EB26779-87F5-4A85-BB33-1A1168416513")> _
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
    Sub Calculate(ByVal nMarginRecord As Int32, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Int32, ByVal dExchangeRatePrice As Double)
    ''' <summary>
    ''' SetMargin and SetExchangeRate each have two overloads: one locates the value by record
    ''' number and the other by date.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Int32, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Int32, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(ByVal fClose As Single)
    Function UseMargin() As Boolean
End Interface
