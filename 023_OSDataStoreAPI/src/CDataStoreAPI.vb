Option Explicit On
Option Strict On

''' <summary>
''' The data store that CDataStoreLib starts for its host and ends again: Initialize and Dispose.
''' Initialize reaches the data store engine (OSDataStoreEngine) where one runs: the engine publishes its
''' CStoreEngine over its remoting channel on a port the system picks, and records that URL in the file
''' CStoreEngine.ENGINE_URL_FILE of the temp folder, where it is looked up here. Where no engine runs the store
''' works in this process alone.
''' </summary>
Public Class CDataStoreAPI
	Implements IDisposable

	''' <summary>
	''' The engine process's CStoreEngine (a remoting proxy), or Nothing where no engine runs.
	''' </summary>
	Private moEngine As CStoreEngine

	Public Sub Initialize()
		Dim sUrlFile As String = Path.Combine(Path.GetTempPath(), CStoreEngine.ENGINE_URL_FILE)

		If File.Exists(sUrlFile) Then
			moEngine = CType(Activator.GetObject(GetType(CStoreEngine), File.ReadAllText(sUrlFile)), CStoreEngine)
			Try
				moEngine.Initialize()
			Catch ex As Exception When TypeOf ex Is System.Net.Sockets.SocketException OrElse TypeOf ex Is System.Runtime.Remoting.RemotingException
				' The file was left by an engine that has gone (the connection is refused): no engine runs.
				moEngine = Nothing
			End Try
		End If
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		' Lets the engine go; the engine itself runs on for its other clients.
		moEngine = Nothing
		GC.SuppressFinalize(Me)
	End Sub

End Class
