' Shows a modal dialog where the user picks a system from the global gcolAllSystems collection and
' enters a description for it. The caller must call Initialize before showing the dialog, then
' read the results with GetValues. Each time the selected system changes, the description is reset
' to that system's name. OK closes the dialog only when the trimmed description is non-empty and
' is not already a key in the table passed to Initialize.
Imports EldeLin

Partial Friend Class frmSystemSelection
	Inherits EldeLin.frmBase

    ''' <summary>
    ''' Rows of systems that already exist, set by Initialize; ValidateInput looks up descriptions
    ''' by this table's primary key, and Nothing skips that check.
    ''' </summary>
    Private mdtExistingSystems As DataTable

	Protected Overrides Sub TranslateForm()
        lblSystem.Text = TL("System:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbSystems, TL("Select a system."))
	End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const sPROCEDURE_NAME As String = "cmdOK_Click"
        Dim sExceptionInfo As String = String.Empty
        Try

            ' If validation fails, the dialog stays open after the message box so the user can
            ' correct the description.
            If Me.ValidateInput Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sExceptionInfo)
            ' The When filter runs before the stack unwinds, so it can still read the native
            ' exception pointers; only exceptions it accepts are caught and logged with
            ' sExceptionInfo appended.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Const sPROCEDURE_NAME As String = "cmdCancel_Click"
        Dim sExceptionInfo As String = String.Empty
        Try
            ' With ShowDialog, closing without setting DialogResult gives Cancel, which tells the
            ' caller the values were not accepted.
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, True)
        End Try

    End Sub

    Private Sub cmbSystems_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSystems.SelectedValueChanged
        Const sPROCEDURE_NAME As String = "cmbSystems_SelectedValueChanged"
        Dim sExceptionInfo As String = String.Empty
        ' Any description the user has typed is replaced whenever the selection changes.
        Try
            'base the description on the system selected
            txtDescription.Text = cmbSystems.Text
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sExceptionInfo, True)
        End Try
    End Sub

    Public Sub Initialize(ByVal dtExistingSystems As DataTable, ByVal bIncludePriceSystems As Boolean, ByVal sTitle As String, ByVal sDescriptionCaption As String, ByVal sDescriptionToolTip As String)

        mdtExistingSystems = dtExistingSystems
        Me.Text = sTitle

        'caption and tooltip for the description
        lblDescription.Text = sDescriptionCaption
        ToolTip1.SetToolTip(Me.txtDescription, sDescriptionToolTip)

        Me.InitializeSystems(bIncludePriceSystems)
    End Sub

    Private Sub InitializeSystems(ByVal bIncludePriceSystems As Boolean)
        cmbSystems.Items.Clear()
        For i As Integer = 0 To gcolAllSystems.Count - 1
            ' The combo lists the collection's keys in index order.
            Me.cmbSystems.Items.Add(gcolAllSystems.GetKey(i))
        Next

        If cmbSystems.Items.Count > 0 Then
            ' Selecting the first item raises SelectedValueChanged, so the description starts out
            ' as the first system's name.
            cmbSystems.SelectedIndex = 0
        End If

    End Sub
    Public Sub GetValues(ByRef sSystem As String, ByRef sDescription As String)
        ' The description is returned untrimmed, even though validation checked its trimmed form.
        sSystem = cmbSystems.Text
        sDescription = txtDescription.Text
    End Sub
    Private Function ValidateInput() As Boolean
        Dim sName As String
        Dim sMsg As String

        'get the input
        sName = Trim(Me.txtDescription.Text)

        ' A description of only spaces, such as "   ", trims to length 0 and is rejected.
        If Len(Trim(sName)) = 0 Then
            sMsg = TL("Enter a description for the selected system!")
            MsgBox(sMsg, MsgBoxStyle.Exclamation)
            ValidateInput = False
            Exit Function
        End If

        'make sure the description doesn't already exist
        If Me.mdtExistingSystems IsNot Nothing AndAlso Me.mdtExistingSystems.Rows.Contains(sName) Then
            ' Rows.Contains needs the table to have a primary key; the trimmed name is looked up,
            ' so " Alpha " matches an existing "Alpha" key.
            sMsg = TL("The system name '%1' already exists. Enter a unique name!", sName)
            MsgBox(sMsg, MsgBoxStyle.Exclamation)
            ValidateInput = False
            Exit Function
        End If

        ValidateInput = True

    End Function
End Class
