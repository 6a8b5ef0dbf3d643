''' <summary>
''' A hidden form whose window handle lives on the thread that created it (see InitError).
''' Other threads marshal reads and writes of UI state through it.
''' </summary>
Public Class frmThreadSynch
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs oMethod on the form's thread and waits up to nTimeout milliseconds for its result.
    ''' On a timeout, or when the call throws, oDefault comes back instead.
    ''' </summary>
    Public Function InvokeSafe(ByVal oMethod As [Delegate], ByVal aoArgs() As Object, ByVal nTimeout As Integer, ByVal oDefault As Object) As Object
        Try
            Dim oResult As IAsyncResult = BeginInvoke(oMethod, aoArgs)
            If Not oResult.AsyncWaitHandle.WaitOne(nTimeout) Then Return oDefault
            Return EndInvoke(oResult)
        Catch ex As Exception
            Return oDefault
        End Try
    End Function

End Class
