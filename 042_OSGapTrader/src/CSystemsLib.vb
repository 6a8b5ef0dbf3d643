' Describes the library to its host: it forwards error-log setup to modOTError and reports ID 0, a
' display name and a menu category.
Imports EldeLin

Public Class CSystemsLib
	Inherits CLibraryBase

	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		modOTError.InitError(sPath, sLogFile)
	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 0
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "Gap Trader Systems & Indicators"
		End Get
	End Property

	Public Overrides ReadOnly Property MenuCategory() As String
		Get
			Return "Gap Trader"
		End Get
	End Property

End Class
