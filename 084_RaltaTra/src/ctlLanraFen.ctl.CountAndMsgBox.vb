' Records a list's new count in the shared symbol list manager, then refreshes the tree view's
' count. Message-box requests are raised as an event for the host to answer.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class ctlLanraFen
	Inherits EldeLin.ctlVB6UserControlBase
	
	Public Sub UpdateListCount(ByVal sListId As String, ByVal nNewCount As Integer)
		Dim sTrace As String = String.Empty
		Try
			modPrilaVikMain.goSymbolListManager.UpdateListCount(sListId, nNewCount)
			' The count is stored even when the refresh is skipped, so a later refresh still shows
			' it.
			If IsInitialized AndAlso Not Me.ctlNSTreeview.LoadingTreeview Then
				Me.ctlNSTreeview.RefreshSymbolCount(False)
			End If
		Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sTrace)
			EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTrace, False)
		End Try
	End Sub
	
	Friend Function MsgBox(ByVal sMessage As String, ByVal nStyle As MsgBoxStyle, ByVal sTitle As String) As MsgBoxResult
		Dim nResult As Integer
		' If no handler sets nResult, it stays 0 and that is what the function returns.
		RaiseEvent MessageBox(sMessage, nStyle, sTitle, nResult)
		MsgBox = nResult
	End Function
	
End Class
