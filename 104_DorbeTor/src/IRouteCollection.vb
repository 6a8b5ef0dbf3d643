' A keyed store of routes by name: add, remove, test and clear, index by name, read the default
' route, and get the whole set as an array with its count.
Imports System.Runtime.InteropServices

<Guid("6CE7A7ED-6ADE-47AE-8102-E770D55259F9")> _
Public Interface IRouteCollection
    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Default Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute As IRoute
    ReadOnly Property Routes As IRoute()
    ReadOnly Property NumRoutes As Integer
End Interface
