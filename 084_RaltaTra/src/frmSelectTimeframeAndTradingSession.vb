' Enables the current-session-only checkbox only while the regular-trading-hours option is
' checked, re-evaluating whenever any of the three session options changes.
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class frmSelectTimeframeAndTradingSession

    Private Sub optSession_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPreMarket.CheckedChanged, optRTH.CheckedChanged, optPostMarket.CheckedChanged
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            chkCurrentSessionOnly.Enabled = (optRTH.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, True)
        End Try
    End Sub

End Class
