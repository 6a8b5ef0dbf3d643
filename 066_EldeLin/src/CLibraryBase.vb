' Base for libraries. Subclasses supply the ID and name, and the menu category defaults to the
' name. AppPath falls back to the file location of the executing assembly until a path is set.
Imports System.Reflection
Public MustInherit Class CLibraryBase
 Private msAppPath As String

 Public MustOverride ReadOnly Property LibraryID() As Integer
 Public MustOverride ReadOnly Property Name() As String
 Public Overridable ReadOnly Property Proprietary() As Boolean
  Get
   Proprietary = False
  End Get
 End Property
 Public Overridable ReadOnly Property MenuCategory() As String
  Get
   MenuCategory = Me.Name
  End Get
 End Property

 Public Property AppPath() As String
  Get
   ' In VB, Nothing compares equal to "", so setting an empty string or Nothing brings back the
   ' assembly location.
   If msAppPath = "" Then
    AppPath = Assembly.GetExecutingAssembly.Location
   Else
    AppPath = msAppPath
   End If
  End Get
  Set(ByVal Value As String)
   msAppPath = Value
  End Set
 End Property
 Public Overridable Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
 End Sub
End Class
