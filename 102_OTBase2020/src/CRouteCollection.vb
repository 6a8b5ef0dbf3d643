' Stores routes in the Hashtable behind DictionaryBase, keyed by the name string passed to
' AddRoute, and exposes them only through private IRouteCollection implementations. RemoveRoute
' and the Item accessors log errors and return instead of throwing, while AddRoute lets exceptions
' reach the caller.
Option Strict On
Option Explicit On
Partial Public Class CRouteCollection
	Inherits System.Collections.DictionaryBase
	Implements IRouteCollection

	''' <summary>
	''' The empty hooks let inserts, replacements and removals go through without extra checks or
	''' side effects.
	''' </summary>
	Protected Overrides Sub OnInsert(oKey As Object, oValue As Object)
	End Sub

	Protected Overrides Sub OnSet(oKey As Object, oOldValue As Object, oNewValue As Object)
	End Sub

	Protected Overrides Sub OnRemove(oKey As Object, oValue As Object)
	End Sub

	Protected Overrides Function OnGet(oKey As Object, oCurrentValue As Object) As Object
		Return oCurrentValue
	End Function

	Private Sub IRouteCollection_AddRoute(ByVal sRouteName As String, ByVal oRoute As OTBase2020.IRoute) Implements OTBase2020.IRouteCollection.AddRoute
		' Hashtable.Add throws ArgumentException on a duplicate name and ArgumentNullException on
		' Nothing. Keys compare case-sensitively, so "A" and "a" are stored as two routes.
		Dictionary.Add(sRouteName, oRoute)
	End Sub

	Private Sub IRouteCollection_ClearRoutes() Implements OTBase2020.IRouteCollection.ClearRoutes
		Clear()
	End Sub

	Private Function IRouteCollection_ContainsRoute(ByVal sRouteName As String) As Boolean Implements OTBase2020.IRouteCollection.ContainsRoute
		IRouteCollection_ContainsRoute = Dictionary.Contains(sRouteName)
	End Function

	Private Sub IRouteCollection_RemoveRoute(ByVal sRouteName As String) Implements OTBase2020.IRouteCollection.RemoveRoute
		On Error GoTo ErrorHandler

		If ContainsRoute(sRouteName) Then
			Dictionary.Remove(sRouteName)
		End If

		Exit Sub
ErrorHandler:
		LogError(Err, "OTBase2020.CRouteCollection.IRouteCollection_RemoveRoute()")
	End Sub

	Private Property IRouteCollection_Item(ByVal sRouteName As String) As OTBase2020.IRoute Implements OTBase2020.IRouteCollection.Item
		Get
			' On error the getter logs and returns Nothing, the same result as for an unknown
			' name.
			On Error GoTo ErrorHandler

			If ContainsRoute(sRouteName) Then
				IRouteCollection_Item = CType(Dictionary(sRouteName), OTBase2020.IRoute)
			Else : IRouteCollection_Item = Nothing
			End If

			Exit Property
ErrorHandler:
			LogError(Err, "OTBase2020.CRouteCollection.IRouteCollection_Item.get")
		End Get
		Set(value As OTBase2020.IRoute)
			On Error GoTo ErrorHandler

			' Only a name already present is replaced; an unknown name is silently ignored, so new
			' routes must be added through AddRoute.
			If ContainsRoute(sRouteName) Then
				Dictionary(sRouteName) = value
			End If

			Exit Property
ErrorHandler:
			LogError(Err, "OTBase2020.CRouteCollection.IRouteCollection_Item.set")
		End Set
	End Property

	Private ReadOnly Property IRouteCollection_DefaultRoute() As OTBase2020.IRoute Implements OTBase2020.IRouteCollection.DefaultRoute
		Get
			' Enumeration follows Hashtable order, not insertion order. The property returns
			' Nothing when no route is marked as default.
			For Each oRoute As OTBase2020.IRoute In Dictionary.Values
				If oRoute.DefaultRoute Then
					IRouteCollection_DefaultRoute = oRoute
					Exit Property
				End If
			Next

			IRouteCollection_DefaultRoute = Nothing
		End Get
	End Property

	Private ReadOnly Property IRouteCollection_Routes() As OTBase2020.IRoute() Implements OTBase2020.IRouteCollection.Routes
		Get
			' With zero routes this is ReDim (-1), which gives a zero-length array rather than
			' Nothing. A new array is built on each call, so changing its slots leaves the
			' collection untouched.
			ReDim IRouteCollection_Routes(Dictionary.Count - 1)

			Dictionary.Values.CopyTo(IRouteCollection_Routes, 0)
		End Get
	End Property

	Private ReadOnly Property IRouteCollection_NumRoutes() As Integer Implements OTBase2020.IRouteCollection.NumRoutes
		Get
			IRouteCollection_NumRoutes = Count
		End Get
	End Property
End Class
