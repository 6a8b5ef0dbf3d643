''' <summary>
''' A user control that pairs a main button (cmdButton) with a dropdown button (cmdDropDown) and
''' re-raises their clicks as its own Click and DropdownClick events. ButtonText and TextAlign read
''' and write cmdButton directly. ShowContextMenu pops the control's ContextMenu just below it; a
''' host can call it from a DropdownClick handler. Each getter, handler and ShowContextMenu logs any
''' exception that passes FilterNativeException instead of rethrowing it.
''' </summary>
<System.Runtime.InteropServices.Guid("2DB2942B-BC5D-4BD1-B147-49DF4D4B0A65")> _
Public Class ctlDropDownButton
    Public Event Click(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event DropdownClick(sender As Object, e As System.EventArgs)

    Public Property ButtonText() As String
        Get
            Dim strExceptionInfo As String = String.Empty
            Try
                ButtonText = cmdButton.Text
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strExceptionInfo)
                ' After a logged failure the getter returns Nothing, because ButtonText was never
                ' assigned.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' The setter has no Try, so failures reach the caller unlogged.
            cmdButton.Text = Value
        End Set
    End Property

    Public Property TextAlign() As System.Drawing.ContentAlignment
        Get
            Dim strExceptionInfo As String = String.Empty
            Try
                TextAlign = cmdButton.TextAlign
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strExceptionInfo)
                ' A logged failure leaves TextAlign at the enum's zero value, which no
                ' ContentAlignment member uses.
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strExceptionInfo, False)
            End Try
        End Get
        Set(ByVal Value As System.Drawing.ContentAlignment)
            cmdButton.TextAlign = Value
        End Set
    End Property

    Public Sub ShowContextMenu()
        Dim strExceptionInfo As String = String.Empty
        Try
            If Not (ContextMenu Is Nothing) Then
                ' The point is in this control's coordinates, so a Height of 23 gives (0, 23), the
                ' bottom-left corner, which opens the menu just under the control.
                ContextMenu.Show(Me, New System.Drawing.Point(0, Height))
                EldeLin.modMain.goProcess.DoEvents(False)
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strExceptionInfo, False)
        End Try
    End Sub

    Private Sub cmdDropDown_Click(sender As Object, e As System.EventArgs) Handles cmdDropDown.Click
        Dim strExceptionInfo As String = String.Empty
        Try
            ' Focus moves to the main button before handlers run.
            cmdButton.Focus()
            ' The forwarded sender is cmdDropDown, not this control.
            RaiseEvent DropdownClick(sender, e)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strExceptionInfo, True)
        End Try
    End Sub

    Private Sub cmdButton_Click(sender As Object, e As System.EventArgs) Handles cmdButton.Click
        Dim strExceptionInfo As String = String.Empty
        Try
            ' As with DropdownClick, handlers receive cmdButton as sender.
            RaiseEvent Click(sender, e)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strExceptionInfo)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strExceptionInfo, True)
        End Try
    End Sub

End Class
