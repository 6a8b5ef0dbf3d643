' Supplies the base class's overridable identity members with fixed values, a numeric library ID
' and a display name, and passes error setup straight to modOTError.
Imports EldeLin

Public Class CSystemsLib

 Inherits CLibraryBase

 Public Const gnLibraryID As Integer = 202

#Region "Interface"
  Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
    modOTError.InitError(sPath, sLogFile)
  End Sub

  Public Overrides ReadOnly Property LibraryID() As Integer
    Get
      LibraryID = gnLibraryID
    End Get
  End Property

  Public Overrides ReadOnly Property Name() As String
    Get
      Name = "Ultimate Indicator Suite"
    End Get
  End Property

#End Region

End Class
