' Declares per-symbol-type settings: currency, default margin and exchange rate, price factor, lot
' size, leverage, pip and spread. Margin and ExchangeRate are read-only here, so callers using the
' interface can change them only through SetCalculatedFields, Calculate, SetMargin or
' SetExchangeRate.
Imports System
Imports System.Runtime.InteropServices

<Guid("E85AF868-9B8D-4FAB-8964-37740C67B1D4")>
Public Interface IProfitData
#Region " Properties "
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
#End Region

#Region " Methods "

    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ''' <summary>
    ''' SetMargin and SetExchangeRate each overload on either an Integer record or a Date to locate
    ''' the value, and both return a Boolean.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    Sub CalculateAdjustments(ByVal fClose As Single)
    Function UseMargin() As Boolean
#End Region
End Interface
