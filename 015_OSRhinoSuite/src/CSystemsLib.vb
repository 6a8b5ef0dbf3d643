' Registers the suite with the host as library 296 named Rhino Method Suite and routes error-log
' setup to modOTError.
Imports EldeLin

Public Class CSystemsLib
	Inherits CLibraryBase
	
	Public Sub New()
		MyBase.New
	End Sub
	
	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		modOTError.InitError(sPath, sLogFile)
	End Sub
	
	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 296
		End Get
	End Property
	
	Public Overrides ReadOnly Property Name() As String
		Get
			Return "Rhino Method Suite"
		End Get
	End Property
	
End Class
