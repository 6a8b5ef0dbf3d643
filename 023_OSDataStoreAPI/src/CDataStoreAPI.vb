Option Explicit On
Option Strict On

''' <summary>
''' The data store that CDataStoreLib starts for its host and ends again: Initialize and Dispose.
''' </summary>
Public Class CDataStoreAPI
	Implements IDisposable

	Public Sub Initialize()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		GC.SuppressFinalize(Me)
	End Sub

End Class
