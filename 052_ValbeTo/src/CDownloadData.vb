''' <summary>
''' Carries one download request (product, source URL and destination file) from the manager's queue
''' call to its worker.
''' </summary>
Friend Class CDownloadData
	Friend Product As String
	Friend URL As String
	Friend FileName As String

	Friend Sub New(ByVal sProduct As String, ByVal sURL As String, ByVal sFileName As String)
		Me.Product = sProduct
		Me.URL = sURL
		Me.FileName = sFileName
	End Sub

End Class
