' Runs a modal dialog that collects a symbol and a display name for a new custom group. The caller
' must pass a CCustomGroupManager to Initialize before the user can press OK, because the OK
' handler asks that manager whether the symbol is already taken. The OK handler checks both fields
' and sets DialogResult to OK only when every check passes. After the dialog closes, the caller
' reads GroupSymbol and GroupName. Each handler sends exceptions through FilterNativeException and
' LogError, so the native details gathered by the filter end up in the log.
Imports EldeLin
Imports OSUtility

Public Class frmCustomGroupSettings

    ''' <summary>
    ''' Assigned only by Initialize and read only by the duplicate-symbol check in cmdOK_Click.
    ''' </summary>
    Private moGroupsManager As CCustomGroupManager

    Protected Overrides Sub TranslateForm()
        lblSymbol.Text = TL("Enter the group symbol:")
        lblName.Text = TL("Enter the group name:")
    End Sub

    Private Sub frmCustomGroupSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strNativeInfo As String = String.Empty

        Try
            ' Seeds the box with the leading dot that the OK check requires, so the user only has
            ' to type after it.
            txtSymbol.Text = "."
            txtSymbol.SelectionLength = 0
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, True)
        End Try
    End Sub

    Public Sub Initialize(ByVal oGroupsManager As CCustomGroupManager)
        Dim strNativeInfo As String = String.Empty

        Try
            moGroupsManager = oGroupsManager
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
        End Try
    End Sub

    Public ReadOnly Property GroupSymbol() As String
        Get
            Dim strNativeInfo As String = String.Empty

            Try
                Dim strSymbol As String = txtSymbol.Text

                ' De default al symbool met een punt als het niet met een punt begint
                If strSymbol.Length <> 0 Then
                    ' Prepends a missing dot, so "abc" becomes ".abc" while ".abc" is unchanged;
                    ' an empty box stays empty because the length check skips it. The text is not
                    ' trimmed here.
                    If strSymbol.Substring(0, 1) <> "." Then
                        strSymbol = "." & strSymbol
                    End If
                End If

                ' Assigning to the property name sets the getter's return value. If an exception
                ' is caught before this line, the getter returns Nothing.
                GroupSymbol = strSymbol
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
    End Property

    Public ReadOnly Property GroupName() As String
        Get
            Dim strNativeInfo As String = String.Empty

            Try
                GroupName = txtName.Text
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, False)
            End Try
        End Get
    End Property

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim strNativeInfo As String = String.Empty

        Try
            'First, set the dialog result to None
            DialogResult = Windows.Forms.DialogResult.None

            'Validate the data entered
            If txtSymbol.Text.Trim.Length = 0 OrElse txtSymbol.Text.Trim = "." Then
                MsgBox(TL("Please enter a group symbol."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Invalid Group Symbol"))
                txtSymbol.Focus()
                Exit Sub
            ElseIf Not ValidFileName(txtSymbol.Text.Trim, "", Nothing) OrElse txtSymbol.Text.IndexOf("'"c) >= 0 Then
                MsgBox(TL("Please enter a valid group symbol. Group symbols cannot contain the following characters: \/:?*""<>|'"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Invalid Group Symbol"))
                txtSymbol.Focus()
                Exit Sub
            ElseIf txtSymbol.Text(0) <> "."c Then
                ' This test uses the untrimmed text while the earlier tests trim it. So " .abc"
                ' passes the earlier checks but fails here, because its first character is a
                ' space.
                MsgBox(TL("The group symbol must start with a dot (.) character."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Invalid Group Symbol"))
                txtSymbol.Focus()
                Exit Sub
            End If

            ' The trimmed symbol is checked against the manager's existing groups, and the manager
            ' decides what counts as a match.
            If moGroupsManager.GroupExists(txtSymbol.Text.Trim) Then
                MsgBox(TL("Group symbol already exists. Please enter a different symbol."), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Group Symbol Exists"))
                txtSymbol.Focus()
                Exit Sub
            End If

            ' The name is checked only after every symbol check has passed, so symbol errors are
            ' always reported first.
            If txtName.Text.Trim.Length = 0 Then
                MsgBox(TL("Please enter a group name"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Invalid Group Name"))
                txtName.Focus()
                Exit Sub
            ElseIf Not ValidFileName(txtName.Text.Trim, "", Nothing) Then
                MsgBox(TL("Please enter a valid group name. Group names cannot contain the following characters: \/:?*""<>|"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, TL("Invalid Group Name"))
                txtName.Focus()
                Exit Sub
            End If

            ' This line is reached only when no check exited early. Setting DialogResult on a
            ' modal form closes it with OK, while the earlier reset to None kept it open on each
            ' failed check.
            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, True)
        End Try
    End Sub

    Private Sub frmCustomGroupSettings_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Dim strNativeInfo As String = String.Empty

        Try
            With txtSymbol
                .SelectionLength = 0
                ' Puts the caret after the existing text with nothing selected, so for the seeded
                ' "." the caret sits at position 1 and typing appends after the dot.
                .SelectionStart = .Text.Length
            End With
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, True)
        End Try
    End Sub

    Private Sub txtSymbol_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSymbol.KeyPress
        Dim strNativeInfo As String = String.Empty

        Try
            ' Setting Handled to True discards the character, which happens when IsKeyPressValid
            ' returns False.
            e.Handled = Not IsKeyPressValid(e.KeyChar)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeInfo, True)
        End Try
    End Sub

    Private Function IsKeyPressValid(ByVal chrKeyPressed As Char) As Boolean
        ' Despite its name, True here means the key is allowed.
        Dim blnCancelKey As Boolean

        ' The forbidden characters match those listed in the OK handler's symbol message; each one
        ' triggers a beep and returns False so the keypress is suppressed.
        If Array.IndexOf(New Char() {"\"c, "/"c, ":"c, "?"c, "*"c, """"c, "<"c, ">"c, "|"c, "'"c}, chrKeyPressed) >= 0 Then
            Beep()
            blnCancelKey = False
        Else
            blnCancelKey = True
        End If

        Return blnCancelKey
    End Function

End Class
