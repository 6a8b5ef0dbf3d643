' Declares the figures behind a profit calculation: currency indicator, default margin and
' exchange rate, price factor, leverage, pip, spread and symbol type. Margin, ExchangeRate and
' PriceAdjustment have no setter on this interface, and IsValid and IsMarginValid report validity.
Option Strict On

Imports System.Runtime.InteropServices

''' <summary>
''' Common interfaces for profit
''' </summary>
''' <summary>
''' This file sets only Option Strict, and Option Explicit stays at its default of On.
''' </summary>
<Guid("8E37FE14-6B08-444E-A5ED-61EB802251AB")>
Public Interface IProfitData

#Region "Properties"
    Property CurrencyIndicator As enuGlobalCurrencyIndicator
    Property DefaultMargin As Double
    Property DefaultExchangeRate As Double
    Property PriceFactor As Double
    ReadOnly Property PriceAdjustment As Single
    Property Leverage As Double
    Property Pip As Double
    Property Spread As Double
    Property SymbolType As enuSymbolType
    ReadOnly Property Margin As Double
    ReadOnly Property ExchangeRate As Double

#End Region

#Region "Methods"
    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid As Boolean
    Sub SetCalculatedFields(dMargin As Double, dExchangeRate As Double)
    Sub Calculate(nMarginRecord As Integer, dMarginPrice As Double, nExchangeRateRecord As Integer, dExchangeRatePrice As Double)
    ''' <summary>
    ''' Both SetMargin overloads take a dExchangeRate besides the record or date and return Boolean;
    ''' SetExchangeRate offers the same choice of an Integer record or a Date.
    ''' </summary>
    Function SetMargin(nRecord As Integer, dExchangeRate As Double) As Boolean
    Function SetMargin(dDate As Date, dExchangeRate As Double) As Boolean
    Function SetExchangeRate(nRecord As Integer, dExchangeRate As Double) As Boolean
    Function SetExchangeRate(dDate As Date, dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(fClose As Single)
#End Region

End Interface
