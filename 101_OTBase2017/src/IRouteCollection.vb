' Declares a collection of IRoute keyed by route name. It has add, remove and contains by name, a
' DefaultRoute property, and all routes returned as an array.
Imports System.Runtime.InteropServices
<Guid("FEC05ABB-CF6C-4A31-A17C-E255809ACBFD")> _
Public Interface IRouteCollection

    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Default Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Integer


End Interface
