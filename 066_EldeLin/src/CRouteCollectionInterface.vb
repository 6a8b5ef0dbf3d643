' Declares the COM-visible contracts for an order route, a collection of routes looked up by name,
' and per-symbol profit data. IRoute pairs a row of Boolean Allow flags with IsAllowableOrderType
' and IsAllowableTIF, which answer the same kind of question for a given order type or
' time-in-force value. IRouteCollection stores IRoute objects under a string name, can hand all of
' them back as an array, and exposes one of them as DefaultRoute. IProfitData keeps settable
' defaults (margin, exchange rate, lot size, leverage) beside read-only Margin, ExchangeRate and
' PriceAdjustment values, and offers setters that locate their input either by record index or by
' date.
Imports System.Runtime.InteropServices

''' <summary>
''' The fixed Guid gives the interface a stable COM identity, so changing it breaks clients built
''' against the old value.
''' </summary>
<Guid("BE8E8A78-21C6-4412-A0E7-BAC4C5E56176")>
Public Interface IRoute
    ''' <summary>
    ''' Takes the IOrder.enuOrderType value itself, so callers can ask about a type directly instead
    ''' of picking the matching Allow flag.
    ''' </summary>
    Function IsAllowableOrderType(ByVal nOrderType As IOrder.enuOrderType) As Boolean
    Function IsAllowableTIF(ByVal nTimeInForce As IOrder.enuTimeInForce) As Boolean

    Property AllowDay() As Boolean
    Property AllowDayPlus() As Boolean
    Property AllowGTC() As Boolean
    Property AllowIOC() As Boolean
    Property AllowMarket() As Boolean
    Property AllowMOC() As Boolean
    Property AllowMOO() As Boolean
    Property AllowOptions() As Boolean
    Property AllowFutures() As Boolean
    Property AllowPref() As Boolean
    Property AllowReplace() As Boolean
    Property AllowStop() As Boolean
    Property AllowStopLimit() As Boolean
    Property AllowTimeTriggered() As Boolean
    Property AllowTrailingStop() As Boolean
    ''' <summary>
    ''' This is a per-route Boolean flag, not the IRouteCollection.DefaultRoute property, which
    ''' returns a route object.
    ''' </summary>
    Property DefaultRoute() As Boolean
    Property Name() As String

End Interface

<Guid("B484D60C-709F-4782-85A6-C3E1F3CD5525")>
Public Interface IRouteCollection
    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    ''' <summary>
    ''' The key is passed separately from oRoute, so nothing in this signature ties it to
    ''' oRoute.Name.
    ''' </summary>
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    ''' <summary>
    ''' Being the Default property, it lets a collection be indexed directly by name, as in
    ''' colRoutes(sRouteName).
    ''' </summary>
    Default Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer

End Interface

<Guid("0AD512BD-67CE-424B-988B-3875CB4370D8")>
Public Interface IProfitData

    Property CurrencyIndicator() As enuGlobalCurrencyIndicator
    Property DefaultMargin() As Double
    Property DefaultExchangeRate() As Double
    Property PriceFactor() As Double
    Property LotSize() As Double
    ''' <summary>
    ''' PriceAdjustment is a read-only Single, the same precision as the fClose argument of
    ''' CalculateAdjustments.
    ''' </summary>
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

    ''' <summary>
    ''' Takes margin and exchange rate together, matching the two read-only values Margin and
    ''' ExchangeRate.
    ''' </summary>
    Sub SetCalculatedFields(ByVal dMargin As Double, ByVal dExchangeRate As Double)

    ''' <summary>
    ''' Margin and exchange rate each get their own record index and price, so the two can come from
    ''' different records.
    ''' </summary>
    Sub Calculate(ByVal nMarginRecord As Integer, ByVal dMarginPrice As Double, ByVal nExchangeRateRecord As Integer, ByVal dExchangeRatePrice As Double)

    ''' <summary>
    ''' Both setters are overloaded to locate their data either by Integer record index or by Date,
    ''' and each returns a Boolean.
    ''' </summary>
    Function SetMargin(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetMargin(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal nRecord As Integer, ByVal dExchangeRate As Double) As Boolean
    Function SetExchangeRate(ByVal dDate As Date, ByVal dExchangeRate As Double) As Boolean
    Sub CalculateAdjustments(ByVal fClose As Single)
    Function UseMargin() As Boolean

End Interface
