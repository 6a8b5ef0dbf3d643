' Declares a COM-visible contract for a symbol's profit settings: currency, default margin and
' exchange rate, price factor, leverage, pip, spread and symbol type. Margin and ExchangeRate are
' read-only here. The methods beside them take margin and exchange-rate values directly, by record
' number or by date.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

<Guid("8C14EA8D-C4D7-4E7A-A866-AA5713E885A2")> _
Public Interface IProfitData
	Property CurrencyIndicator() As enuGlobalCurrencyIndicator
	Property DefaultMargin() As Double
	Property DefaultExchangeRate() As Double
	Property PriceFactor() As Double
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
	''' <summary>
	''' SetMargin and SetExchangeRate each have two overloads that pick the point either by record
	''' number or by Date, and each returns a Boolean.
	''' </summary>
	Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
	Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
	Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
	Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
	''' <summary>
	''' Takes the close as a Single, the same type as PriceAdjustment.
	''' </summary>
	Sub CalculateAdjustments(ByVal fClose As Single)
End Interface
