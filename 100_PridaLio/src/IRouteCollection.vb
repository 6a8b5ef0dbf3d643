Imports System.Runtime.InteropServices

''' <summary>
''' Routes are keyed by name, and AddRoute both adds and replaces. DefaultRoute returns the route
''' object itself, while IRoute.DefaultRoute is the Boolean flag on a route.
''' </summary>
<Guid("00844FD1-A956-41E3-A70E-40DAA5CD4EA2")> _
Public Interface IRouteCollection

    ' Clears the Route collection
    Sub ClearRoutes()

    ' Removes the specified Route
    Sub RemoveRoute(ByVal sRouteName As String)

    ' Checks whether the specified Route exists
    Function ContainsRoute(ByVal sRouteName As String) As Boolean

    ' Adds/Modifies a Route
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    ' Provides indexed access to Routes by RouteName
    Default Property Route(ByVal sRouteName As String) As IRoute

    ' Provides access to the default Route
    ReadOnly Property DefaultRoute As IRoute

    ' Provides access to the array of Routes
    ReadOnly Property Routes() As IRoute()

    ' Returns the number of Routes
    ReadOnly Property NumRoutes() As Integer

End Interface
