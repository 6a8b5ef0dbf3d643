' Declares COM-visible contracts for a seasonality module and for order routes. IRoute holds
' Boolean permissions for order types, time-in-force values and instrument kinds, plus two query
' functions. IRouteCollection stores routes under a route name and exposes a default route, an
' array of all routes and a count.
#If COMPILED Then
	Imports OTInterfaces2015
#End If

Imports System
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("871240F2-87C2-4AAC-9EC4-6FEC8FE8B0FE")> _
Public Interface ISeasonalityModuleBase
	''' <summary>
	''' Takes only a parent handle; settings are loaded through the separate LoadSettings call
	''' rather than a flag.
	''' </summary>
	Sub Initialize(ByVal nParentHandle As Integer)
	Sub LoadSettings()
	''' <summary>
	''' ShowUI takes the symbol, country, exchange and symbol type, unlike the parameterless ShowUI
	''' of the other module contracts.
	''' </summary>
	Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
	Sub Dispose()
	Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean)

	Property MarketRelative() As Boolean
	Property ReferenceSymbol() As String
End Interface

''' <summary>IRoute</summary>
<Guid("9AF45886-B144-408B-A4E4-DF152FD5F455")> _
Public Interface IRoute
	''' <summary>
	''' The two query functions take enum values, while the Allow* properties are one Boolean switch
	''' per feature.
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
	''' Here DefaultRoute is a Boolean flag on a route, whereas IRouteCollection.DefaultRoute
	''' returns an IRoute.
	''' </summary>
	Property DefaultRoute() As Boolean
	Property Name() As String
End Interface

''' <summary>IRouteCollection</summary>
<Guid("5C849D2F-B450-4E45-8216-6AB1DD018801")> _
Public Interface IRouteCollection
	Sub ClearRoutes()
	Sub RemoveRoute(ByVal sRouteName As String)
	Function ContainsRoute(ByVal sRouteName As String) As Boolean
	''' <summary>
	''' Takes the route name as a separate argument from the IRoute, which also has its own Name
	''' property.
	''' </summary>
	Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)
	''' <summary>
	''' Default property, so a collection can be indexed directly by route name.
	''' </summary>
	Default Property Route(ByVal sRouteName As String) As IRoute

	ReadOnly Property DefaultRoute() As IRoute
	ReadOnly Property Routes() As IRoute()
	ReadOnly Property NumRoutes() As Integer
End Interface
