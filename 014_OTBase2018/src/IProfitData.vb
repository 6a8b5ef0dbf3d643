Imports System.Runtime.InteropServices

''' <summary>
''' The Guid pins the COM identity; changing it breaks COM clients bound to it.
''' </summary>
<Guid("11140551-80EE-4CA2-9852-4D8B36FD1737")> Public Interface IProfitData
    '==========================================================================================================
    '= Properties
    '==========================================================================================================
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

    '==========================================================================================================
    '= Returns Sql Margin value for reqd d-o-e, if not found returns default margin
    '==========================================================================================================
    ReadOnly Property Margin() As Double

    '==========================================================================================================
    '= Return Exchange rate value for the reqd d-o-e from the PM table
    '==========================================================================================================
    ReadOnly Property ExchangeRate() As Double
    ReadOnly Property ExchangeRateUSDBase() As Boolean

    Function IsValid() As Boolean
    ''' <summary>
    ''' Distinguishes up-to-date margin data from a fallback value, as the Margin header above
    ''' describes.
    ''' </summary>
    ReadOnly Property IsMarginValid() As Boolean '.Margin reflects latest Margin data

    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)
    'Sets margin and exchange rate to use directly without performing calculations
    'Used by Covered low and high value data

    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, _
            ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ''' <summary>
    ''' An Integer argument selects the record overload and a Date selects the date overload. The
    ''' same holds for SetExchangeRate.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean

    ''' <summary>
    ''' Takes the close as Single, so prices with more significant digits than Single holds are
    ''' rounded on the way in.
    ''' </summary>
    Sub CalculateAdjustments(ByVal fClose As Single)

    Function UseMargin() As Boolean
End Interface
