' Declares a collection of IRoute objects added, removed, tested and read by route name, with a
' separate read-only default route and all routes returned as an array.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("9276CDD3-D2D4-45EF-965E-0F8EFF2D76FE")>
Public Interface IRouteCollection
    Sub ClearRoutes()
    Sub RemoveRoute(sRouteName As String)
    Function ContainsRoute(sRouteName As String) As Boolean
    Sub AddRoute(sRouteName As String, oRoute As IRoute)
    Default Property Route(sRouteName As String) As IRoute
    ReadOnly Property DefaultRoute As IRoute
    ReadOnly Property Routes As IRoute()
    ReadOnly Property NumRoutes As Integer
End Interface
