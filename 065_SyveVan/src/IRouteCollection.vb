' Holds routes under their names, with add, remove, lookup and clear, plus the default route, all
' routes as an array and their count.
Option Strict On
Option Explicit On 

Imports System.Runtime.InteropServices

<Guid("CBE55BCE-94F7-43BC-8CF9-94CBFE577C5F")> _
Public Interface IRouteCollection

    Sub ClearRoutes()
    Sub RemoveRoute(ByVal sRouteName As String)
    Function ContainsRoute(ByVal sRouteName As String) As Boolean
    Sub AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute)

    Property Route(ByVal sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute() As IRoute
    ReadOnly Property Routes() As IRoute()
    ReadOnly Property NumRoutes() As Int32

End Interface
