' Lets the user choose either the current symbol or a typed one, plus a timeframe offset from -3
' to +3 relative to the current one. The caller fills the form with Initialize before showing it
' and reads the choice back with GetValues after it closes. An empty symbol means the current
' symbol both ways, and each timeframe offset maps to list position as index = 3 - offset.
Imports EldeLin

Friend Class frmSymbolTimeframe
    Inherits EldeLin.frmBase

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Symbol & Timeframe")        'leave as Symbol & Timeframe.

        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        lblHelp.Text = TL("Select symbol and relative timeframe to run on.")
        lblSymbol.Text = TL("Symbol:")
        lblTimeFrame.Text = TL("Timeframe:")

        optCurrent.Text = TL("C&urrent")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbTimeframe, TL("Select the timeframe to run in. Used for advanced confirmation techniques."))
        ToolTip1.SetToolTip(optCurrent, TL("Run on the current symbol"))
        ToolTip1.SetToolTip(optSymbol, TL("Run on the specified symbol. Used for advanced confirmation techniques."))
        ToolTip1.SetToolTip(txtSymbol, TL("Enter the symbol to run on. Used for advanced confirmation techniques."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Try
            ' Only OK sets DialogResult before closing, so the caller can tell an accepted choice
            ' from a cancelled one.
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only optCurrent's change is handled, so this relies on optSymbol flipping whenever
    ''' optCurrent does; the text box is enabled exactly when a specific symbol is chosen.
    ''' </summary>
    Private Sub optCurrent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optCurrent.CheckedChanged
        Dim sNativeInfo As String = String.Empty
        Try
            txtSymbol.Enabled = optSymbol.Checked
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Friend Sub Initialize(ByVal sSymbol As String, ByVal nTimeFrame As Integer)

        ' Trimming first means a symbol made only of spaces counts as empty and selects the
        ' current-symbol option.
        sSymbol = Trim$(sSymbol)
        txtSymbol.Text = sSymbol
        optCurrent.Checked = (Len(sSymbol) = 0)
        optSymbol.Checked = Not optCurrent.Checked
        cmbTimeframe.Items.Clear()
        cmbTimeframe.Items.Add(TL("Current +3"))
        cmbTimeframe.Items.Add(TL("Current +2"))
        cmbTimeframe.Items.Add(TL("Current +1"))
        cmbTimeframe.Items.Add(TL("Current"))
        cmbTimeframe.Items.Add(TL("Current -1"))
        cmbTimeframe.Items.Add(TL("Current -2"))
        cmbTimeframe.Items.Add(TL("Current -3"))
        ' Items run from +3 at index 0 down to -3 at index 6. An offset of 1 gives index 2
        ' ("Current +1"), and 0 gives index 3 ("Current"). Offsets outside -3..3 have no matching
        ' item.
        cmbTimeframe.SelectedIndex = 3 - nTimeFrame

    End Sub
    Friend Sub GetValues(ByRef sSymbol As String, ByRef nTimeFrame As Integer)

        ' Whatever remains in the text box, the current option returns an empty symbol, which
        ' matches what Initialize expects.
        If optCurrent.Checked Then
            sSymbol = ""
        Else
            sSymbol = Trim$(txtSymbol.Text)
        End If

        ' This is the inverse of the mapping in Initialize: index 5 ("Current -2") gives 3 - 5 =
        ' -2.
        nTimeFrame = 3 - cmbTimeframe.SelectedIndex

    End Sub
End Class
