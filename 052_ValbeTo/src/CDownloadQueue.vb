''' <summary>
''' Runs each queued piece of work on a thread pool thread. QueueEvent wraps the data and delegate
''' in the private CDownloadData holder, and ExecuteThread unpacks it and invokes the delegate with
''' that data. The thread pool sets no order between items, so several can run at once.
''' </summary>
Friend Class CDownloadQueue
	Public Sub New()
	End Sub


	Public Sub QueueEvent(ByVal oData As Object, ByVal oExecuteDelegate As ExecuteDelegate)
		System.Threading.ThreadPool.QueueUserWorkItem(AddressOf ExecuteThread, New CDownloadData(oData, oExecuteDelegate))
	End Sub

	Public Sub ExecuteThread(ByVal oState As Object)
		Dim oDownloadData As CDownloadData

		oDownloadData = CType(oState, CDownloadData)

		oDownloadData.ExecuteDelegate.Invoke(oDownloadData.Data)
	End Sub

	Public Delegate Sub ExecuteDelegate(ByVal oData As Object)

	Private Class CDownloadData
		Public Sub New(ByVal oData As Object, ByVal oExecuteDelegate As ExecuteDelegate)
			Me.Data = oData
			Me.ExecuteDelegate = oExecuteDelegate
		End Sub

		Public Data As Object
		Public ExecuteDelegate As ExecuteDelegate

	End Class
End Class
