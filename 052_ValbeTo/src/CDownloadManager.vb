' Starts file downloads in the background and reports their start, progress, completion and
' failure to an IDownloadClient. QueueUpdateDownload hands each request to CDownloadQueue, which
' runs UpdateDownloadDelegate on a thread pool thread. That worker creates one WebClient per URL,
' stores it in a dictionary keyed by URL, and starts an asynchronous file download. The WebClient
' events are forwarded to the client, with BaseAddress identifying the download. A single lock
' guards the dictionary and the client reference, and Dispose cancels and disposes every WebClient
' before clearing both.
Imports System.Net
Imports System.Runtime.InteropServices
Imports ValbeTo.CDownloadQueue

Friend Class CDownloadManager : Implements IDisposable
	Private moClient As IDownloadClient

	Private moQueue As CDownloadQueue
	''' <summary>
	''' A URL stays in this map while its download runs and after it succeeds, so a repeat request
	''' for it is ignored; only failed or cancelled downloads are removed.
	''' </summary>
	Private mcolWebClients As Dictionary(Of String, WebClient)
	Private ReadOnly moLock As New Object()

	Friend Sub New(ByVal oClient As IDownloadClient)
		moClient = oClient

		moQueue = New CDownloadQueue()

		mcolWebClients = New Dictionary(Of String, WebClient)()

	End Sub

	Friend Sub Dispose() Implements IDisposable.Dispose

		SyncLock moLock
			If (mcolWebClients IsNot Nothing) Then
				For Each oWebClient As System.Net.WebClient In mcolWebClients.Values
					oWebClient.CancelAsync()
					oWebClient.Dispose()
				Next
				' Leaving the map as Nothing makes any worker that runs later skip starting a
				' download.
				mcolWebClients = Nothing
			End If
			moQueue = Nothing
			moClient = Nothing
		End SyncLock

		GC.SuppressFinalize(Me)
	End Sub

	Friend Sub QueueUpdateDownload(ByVal sProduct As String, ByVal sURL As String, ByVal sFileName As String)
		moQueue.QueueEvent(New CDownloadData(sProduct, sURL, sFileName), AddressOf UpdateDownloadDelegate)
	End Sub

	Private Sub UpdateDownloadDelegate(ByVal oData As Object)
		Dim oDownloadData As CDownloadData

		oDownloadData = CType(oData, CDownloadData)

		Dim oClient As IDownloadClient = Nothing
		SyncLock moLock
			' A URL that is already in the map is skipped silently, and no DownloadStarted is
			' raised for it.
			If (mcolWebClients IsNot Nothing AndAlso Not mcolWebClients.ContainsKey(oDownloadData.URL)) Then
				Dim oWebClient As System.Net.WebClient

				oWebClient = New System.Net.WebClient()
				oWebClient.BaseAddress = oDownloadData.URL
				' BaseAddress is both the map key and the URL reported in every later event for
				' this download.
				mcolWebClients.Add(oWebClient.BaseAddress, oWebClient)
				AddHandler oWebClient.DownloadFileCompleted, AddressOf DownloadFileCompleted
				AddHandler oWebClient.DownloadProgressChanged, AddressOf DownloadProgressChanged
				oWebClient.DownloadFileAsync(New Uri(oDownloadData.URL), oDownloadData.FileName)
				' The client reference is copied while the lock is held, so a Dispose that clears
				' it cannot race the callback below.
				oClient = moClient
			End If
		End SyncLock

		' Outside the lock: the client marshals to its window, which may be waiting in Dispose.
		If (oClient IsNot Nothing) Then oClient.DownloadStarted(oDownloadData.URL, oDownloadData.FileName)
	End Sub

	Private Sub DownloadProgressChanged(ByVal oSender As Object, ByVal oEventData As System.Net.DownloadProgressChangedEventArgs)
		Dim oWebClient As WebClient
		Dim sError As String = String.Empty

		Try
			oWebClient = CType(oSender, WebClient)

			' ProgressPercentage runs from 0 to 100 for this WebClient's file.
			moClient.DownloadProgressChanged(oWebClient.BaseAddress, oEventData.ProgressPercentage)
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
		End Try
	End Sub

	Private Sub DownloadFileCompleted(ByVal oSender As Object, ByVal oEventData As System.ComponentModel.AsyncCompletedEventArgs)
		Dim oWebClient As WebClient
		Dim sError As String = String.Empty

		Try
			oWebClient = CType(oSender, WebClient)

			If (moClient IsNot Nothing) Then
				' A cancelled download with no exception is reported with the text "Cancelled"
				' instead of an error message.
				If (oEventData.Error IsNot Nothing) OrElse oEventData.Cancelled Then
					' A failed or cancelled download is an error, and the same URL may be queued again.
					SyncLock moLock
						If (mcolWebClients IsNot Nothing) Then mcolWebClients.Remove(oWebClient.BaseAddress)
					End SyncLock
					moClient.DownloadError(oWebClient.BaseAddress, If(oEventData.Error Is Nothing, "Cancelled", oEventData.Error.Message))
				Else
					' A successful download keeps its map entry, so the same URL will not be
					' downloaded again by this manager.
					moClient.DownloadComplete(oWebClient.BaseAddress)
				End If
			End If
		Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sError)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sError, True)
		End Try
	End Sub
End Class
