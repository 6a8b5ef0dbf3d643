' Library class that passes error-log setup on to modOTError and reports a fixed numeric ID and
' modMain's PROJECT_NAME.
Imports EldeLin

Public Class CSystemsLib : Inherits CLibraryBase
	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		modOTError.InitError(sPath, sLogFile)
	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 268
		End Get
	End Property
	Public Overrides ReadOnly Property Name() As String
		Get
			Return PROJECT_NAME
		End Get
	End Property
End Class
