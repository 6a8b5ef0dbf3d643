' Declares a COM-visible collection of IRoute objects keyed by route name, with add, remove,
' lookup, clear, a default route, and whole-array and count reads.
Imports System.Runtime.InteropServices

<Guid("32570B7E-B773-413D-9A3B-6D83BAE18AF0")> Public Interface IRouteCollection

    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)
    ReadOnly Property DefaultRoute As IRoute
	Default Property Route(ByVal sRouteName As String) As IRoute
	ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer

End Interface
