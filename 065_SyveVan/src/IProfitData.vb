' Holds the figures for valuing one instrument, currency, margin, exchange rate, price factor,
' leverage, pip and spread, with setters that compute margin and exchange rate from data records
' or dates.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("A929E3BA-01AB-4419-9968-08E6AE517331")> _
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

    ''' <summary>
    ''' Margin and ExchangeRate have no setter here; SetCalculatedFields, Calculate, SetMargin and
    ''' SetExchangeRate are the members that take values for them.
    ''' </summary>
    ReadOnly Property Margin() As Double
    ReadOnly Property ExchangeRate() As Double

    ' Parameter access functions
    Function IsValid() As Boolean
    ReadOnly Property IsMarginValid() As Boolean

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    ''' <summary>
    ''' Takes a record number and a price separately for margin and for exchange rate.
    ''' </summary>
    Sub Calculate(ByVal nMarginRecord As Int32, ByVal dMarginPrice As Double, _
                  ByVal nExchangeRateRecord As Int32, ByVal dExchangeRatePrice As Double)
    ''' <summary>
    ''' Each setter comes in two overloads, one choosing a data record by Int32 number and one by
    ''' Date, and each returns a Boolean result.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Int32, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Int32, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface
