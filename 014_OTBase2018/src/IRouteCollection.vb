' Holds IRoute objects keyed by route name. The Default Route property lets callers write
' collection(name), and DefaultRoute, Routes and NumRoutes are read-only views.
Imports System.Runtime.InteropServices

<Guid("79951F63-9500-432C-A32F-1E62CB92C094")> _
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
