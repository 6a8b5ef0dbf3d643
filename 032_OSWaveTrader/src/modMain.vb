' Declares project-wide name and log-file constants, and the library class that reports this
' assembly's ID 218 and the name "WaveTrader". That is the same ID the system and indicator
' classes pass to InitializeDescription.
Imports EldeLin

Module modMain
	Friend Const PROJECT_NAME As String = "WaveTrader"
	Friend Const PROJECT_NAME_SHORT As String = "WaveTrader"
	Friend Const PROJECT_NAMESPACE As String = "OSWaveTrader"
	Friend Const LOGFILE As String = "OT.log"

End Module

Public Class CSystemsLib
	Inherits CLibraryBase

	Public Overrides Sub InitError(ByVal sPath As String, ByVal sLogFile As String)
		' Hands log setup to the shared EldeLin routine.
		EldeLin.modOTError.InitError(sPath, sLogFile)
	End Sub

	Public Overrides ReadOnly Property LibraryID() As Integer
		Get
			Return 218
		End Get
	End Property

	Public Overrides ReadOnly Property Name() As String
		Get
			Return "WaveTrader"
		End Get
	End Property
End Class
