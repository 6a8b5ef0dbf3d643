''' <summary>
''' What CDownloadManager reports to the one who queued a download: its start, its progress, its end and its failure.
''' </summary>
Friend Interface IDownloadClient
	Sub DownloadStarted(ByVal sURL As String, ByVal sFileName As String)
	Sub DownloadProgressChanged(ByVal sURL As String, ByVal nProgress As Integer)
	Sub DownloadComplete(ByVal sURL As String)
	Sub DownloadError(ByVal sURL As String, ByVal sError As String)
End Interface
