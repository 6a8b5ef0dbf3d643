''' <summary>
''' The host's answer to the message boxes plug-ins show while it runs them. A console host has no one at the screen,
''' so each modal message box (Mono's MessageBox form, which MsgBox shows too) is written to the output, caption and
''' text, and its default button is pressed, as a user pressing Enter would. The box itself is the plug-in's and is shown.
''' </summary>
Friend Module CHostMessageBoxes

    ''' <summary>A timer ticks in the message loop of the thread that started it: one for each thread that runs plug-ins.</summary>
    <ThreadStatic> Private moTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' From now on, answers the message boxes shown on this thread (a timer of its message loop, which runs inside the box).
    ''' </summary>
    Friend Sub Answer()
        If moTimer IsNot Nothing Then Return
        moTimer = New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler moTimer.Tick, AddressOf AnswerOpen
        moTimer.Start()
    End Sub

    Private Sub AnswerOpen(ByVal oSender As Object, ByVal e As EventArgs)
        For Each oForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToArray()
            If Not oForm.Modal OrElse oForm.GetType().FullName <> "System.Windows.Forms.MessageBox+MessageBoxForm" Then Continue For
            Dim oText As FieldInfo = oForm.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim sText As String = If(oText Is Nothing, "", CStr(oText.GetValue(oForm)))
            Console.WriteLine("message box ""{0}"": {1}", oForm.Text, String.Join(" ", sText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)))
            If oForm.AcceptButton IsNot Nothing Then oForm.AcceptButton.PerformClick() Else oForm.Close()
        Next
    End Sub

End Module
