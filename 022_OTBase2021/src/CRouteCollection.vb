''' <summary>
''' Holds routes by name on top of DictionaryBase and exposes them through IRouteCollection. The
''' overridden insert, set and remove hooks do nothing, and OnGet returns the stored value, so
''' entries reach the underlying hashtable unchanged. Lookup, replacement and removal check
''' ContainsRoute first, so a missing name reads as Nothing or is ignored. Adding a name that
''' already exists is left to the base dictionary to reject.
''' </summary>
Public Class CRouteCollection
  Inherits DictionaryBase
  Implements IRouteCollection

  Private msErrorMessage As String = String.Empty

  Protected Overrides Sub OnInsert(ByVal oKey As Object, ByVal oValue As Object)
    Const sPROCEDURE_NAME As String = "OnInsert"

  End Sub

  Protected Overrides Sub OnSet(ByVal oKey As Object, ByVal oOldValue As Object, ByVal oNewValue As Object)
    Const sPROCEDURE_NAME As String = "OnSet"


  End Sub

  Protected Overrides Sub OnRemove(ByVal oKey As Object, ByVal oValue As Object)
    Const sPROCEDURE_NAME As String = "OnRemove"
  End Sub

  Protected Overrides Function OnGet(ByVal oKey As Object, ByVal oCurrentValue As Object) As Object
    Const sPROCEDURE_NAME As String = "OnGet"

    Return oCurrentValue

  End Function

#Region "IRouteCollection Implementation"

  Private Sub IRouteCollection_AddRoute(ByVal sRouteName As String, ByVal oRoute As IRoute) Implements IRouteCollection.AddRoute

    Const sPROCEDURE_NAME As String = "IRouteCollection_AddRoute"
    Const sPARAM_NAME As String = "sRouteName, oRoute"

    ' The underlying hashtable rejects a name that is already present by throwing an
    ' ArgumentException.
    Me.Dictionary.Add(sRouteName, oRoute)

  End Sub

  Private Sub IRouteCollection_ClearRoutes() Implements IRouteCollection.ClearRoutes
    Const sPROCEDURE_NAME As String = "IRouteCollection_ClearRoutes"

    Me.Clear()

  End Sub

  Private Function IRouteCollection_ContainsRoute(ByVal sRouteName As String) As Boolean Implements IRouteCollection.ContainsRoute
    Const sPROCEDURE_NAME As String = "IRouteCollection_ContainsRoute"
    Const sPARAM_NAME As String = "sRouteName"

    Return Me.Dictionary.Contains(sRouteName)

  End Function

  Private Sub IRouteCollection_RemoveRoute(ByVal sRouteName As String) Implements IRouteCollection.RemoveRoute
    Const sPROCEDURE_NAME As String = "IRouteCollection_RemoveRoute"
    Const sPARAM_NAME As String = "sRouteName"
    Dim sERR_MESSAGE As String = String.Empty


    Try

      ' The check makes removing an unknown name a no-op.
      If Me.IRouteCollection_ContainsRoute(sRouteName) Then
        Me.Dictionary.Remove(sRouteName)
      End If

    Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sERR_MESSAGE)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sERR_MESSAGE, False)
    End Try

  End Sub

  Private Property IRouteCollection_Item(ByVal sRouteName As String) As IRoute Implements IRouteCollection.Route
    Get
      If Me.IRouteCollection_ContainsRoute(sRouteName) Then
        Return DirectCast(MyBase.Dictionary(sRouteName), IRoute)
      Else
        Return Nothing
      End If
    End Get
    Set(ByVal Value As IRoute)
      ' Setting only replaces a route already stored under that name; an unknown name is ignored
      ' rather than added.
      If Me.IRouteCollection_ContainsRoute(sRouteName) Then
        MyBase.Dictionary(sRouteName) = Value
      End If
    End Set
  End Property

  Private ReadOnly Property IRouteCollection_DefaultRoute() As IRoute Implements IRouteCollection.DefaultRoute
    Get
      ' Returns the first route flagged as default in the hashtable's enumeration order. If
      ' several are flagged, which one comes back is not fixed here, and none flagged gives
      ' Nothing.
      For Each oRoute As IRoute In Dictionary.Values
        If oRoute.DefaultRoute Then
          Return oRoute
        End If
      Next

      Return Nothing
    End Get
  End Property

  Private ReadOnly Property IRouteCollection_Routes() As IRoute() Implements IRouteCollection.Routes
    Get
      ' With no routes the upper bound is −1, which gives an empty array; the order follows the
      ' hashtable's values.
      Dim arrRoutes(Dictionary.Count - 1) As IRoute
      Dictionary.Values.CopyTo(arrRoutes, 0)

      Return arrRoutes
    End Get
  End Property

  Private ReadOnly Property IRouteCollection_NumRoutes() As Integer Implements IRouteCollection.NumRoutes
    Get
      Return Count
    End Get
  End Property

#End Region

End Class
