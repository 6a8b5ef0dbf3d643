Imports System.Runtime.InteropServices
Imports System.ComponentModel


''' <summary>
''' Pricing inputs for one symbol type: currency, default margin, price factor, leverage, pip and
''' spread. Margin, ExchangeRate and PriceAdjustment are read-only here and are set through
''' SetCalculatedFields, Calculate, SetMargin, SetExchangeRate and CalculateAdjustments.
''' DefaultExchangeRate covers dates with no rate available.
''' </summary>
<Guid("69BBF8F3-BB78-4D31-BF56-5060C6E0B7E0")> _
Public Interface IProfitData

    ' This property keeps track of the default currency for quotes
    Property CurrencyIndicator() As enuGlobalCurrencyIndicator

    ' This property retains the default futures margin
    Property DefaultMargin() As Double

    ' This property retains the exchange rate used by the system to compare currencies if no exchange rate is available for that date
    Property DefaultExchangeRate() As Double

    ' This property retains the price factor
    Property PriceFactor() As Double

    ' This property keeps track of the last price adjustment factor
    ReadOnly Property PriceAdjustment() As Single

    ' This property retains the leverage factor
    Property Leverage() As Double

    ' This property contains the pip value 
    Property Pip() As Double

    ' This property contains the spread value for the instrument
    Property Spread() As Double

    ' This property retains the Symbol type for these profit characteristics
    Property SymbolType() As enuSymbolType

    ' These properties track the latest margin for futures, forex, etc.
    ReadOnly Property Margin() As Double

    ' This property tracks the latest exchange rate
    ReadOnly Property ExchangeRate() As Double

    ' This property is set to True if the ExchangeRate is representative of #USD/XXX
    ReadOnly Property ExchangeRateUSDBase() As Boolean

    ' This function returns true if this profit data is valid
    Function IsValid() As Boolean

    ' This function returns true if the calculated margin is valid
    ReadOnly Property IsMarginValid() As Boolean

    ' This method is used to set calculated values
    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)

    ' This method is used to recalculate margin.. 
    ' the record numbers and prices are the ones that were used when the profit data was saved
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ' This method is used to set the margin for a specific date
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean

    ' This method is used to set the margin for a specific date
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ' These methods are used to manually set/override the exchange rate
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    ''' <summary>
    ''' Date-based form of the record-number overload above. Both return a Boolean the caller can
    ''' check.
    ''' </summary>
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ' This method calculates the price adjustment factor
    Sub CalculateAdjustments(ByVal fClose As Single)

End Interface
