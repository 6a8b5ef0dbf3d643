' Runs a modal naming dialog for a save. It lists names already in use, lets the user pick one or
' type a new one, checks the text and reports whether it overwrites an existing name. The caller
' calls Initialize to fill the list, keep the used-name list and set the default text, and calls
' AddValidationSettings to supply the pattern. cmdSave_Click reads both, so both must run before
' Save is pressed. MaxNameLength caps the text through the TextChanged and KeyPress handlers, and
' a valid save sets IsOverriding, raises SaveButtonClick and closes with DialogResult OK.
Option Explicit On

Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices

Public Class frmSaveAs
    Inherits EldeLin.frmBase

#Region " Windows Form Designer generated code "

#End Region

#Region " Member Variables "
    Private moNamedFormulaMgr As CNamedFormulaMgr

    ''' <summary>
    ''' Upper bound on the name's length. txtSaveAs_TextChanged enforces it by truncating, and
    ''' txtSaveAs_KeyPress enforces it by blocking keys.
    ''' </summary>
    Private mnMaxNameLength As Integer
    ''' <summary>
    ''' Regular expression the name must match, tested case-insensitively by IsValidName. An empty
    ''' pattern makes IsValidName return True before any other check.
    ''' </summary>
    Private msValidationPattern As String
    Private msValidationMessage As String

    ''' <summary>
    ''' The same ArrayList instance the caller passed to Initialize, not a copy, so the sort in
    ''' cmdSave_Click also reorders the caller's list.
    ''' </summary>
    Private masUsedNames As ArrayList
    ''' <summary>
    ''' Set on each successful save: True when the chosen name already appears in masUsedNames,
    ''' ignoring case.
    ''' </summary>
    Private mbIsOverriding As Boolean

#End Region

#Region " Public Events "
    ''' <summary>
    ''' Raised from cmdSave_Click only after validation passes and before the dialog closes,
    ''' carrying the final text and the overwrite flag.
    ''' </summary>
    Public Event SaveButtonClick(ByVal sSelectedName As String, ByVal bIsOverRiding As Boolean)
#End Region

#Region " Public Properties "
    Public Property MaxNameLength() As Integer
        Get
            Dim nRetVal As Integer = Nothing
            Dim sProcStack As String = String.Empty

            ' The Catch runs only when FilterNativeException accepts the exception, which also
            ' fills sProcStack for the log; otherwise the exception propagates to the caller. The
            ' other handlers here use the same pattern.
            Try
                nRetVal = mnMaxNameLength
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try
            Return nRetVal
        End Get
        Set(ByVal Value As Integer)
            mnMaxNameLength = Value
        End Set
    End Property

    Private Property ValidationPattern() As String
        Get
            Return msValidationPattern
        End Get
        Set(ByVal Value As String)
            msValidationPattern = Value
        End Set
    End Property

    Private Property ValidationMessage() As String
        Get
            Return msValidationMessage
        End Get
        Set(ByVal Value As String)
            msValidationMessage = Value
        End Set
    End Property

    Public ReadOnly Property SelectedName() As String
        Get
            Dim sRetVal As String = Nothing
            Dim sProcStack As String = String.Empty

            Try
                ' Reads the text box live, so after the dialog closes it holds whatever text Save
                ' accepted.
                sRetVal = txtSaveAs.Text
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try
            Return sRetVal
        End Get
    End Property

    Public Property IsOverriding() As Boolean
        Get
            Dim bRetVal As Boolean = Nothing
            Dim sProcStack As String = String.Empty

            Try
                bRetVal = mbIsOverriding
            Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
                LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
            End Try
            Return bRetVal
        End Get
        Set(ByVal Value As Boolean)
            mbIsOverriding = Value
        End Set
    End Property

#End Region

#Region " Public Methods "
    Public Sub Initialize(ByVal sDefaultName As String, ByVal asUsedNames As ArrayList)
        Dim sProcStack As String = String.Empty

        Try
            ' Fills the list view first, then keeps the reference for the overwrite check. Setting
            ' the text raises TextChanged, which trims the default to MaxNameLength, so
            ' MaxNameLength should be set before this call.
            LoadUsedNames(asUsedNames)
            masUsedNames = asUsedNames
            txtSaveAs.Text = sDefaultName
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try
    End Sub

    Public Sub AddValidationSettings(ByVal sValidationPattern As String, ByVal sValidationMessage As String)
        Dim sProcStack As String = String.Empty

        Try
            ' Both values are read later by IsValidName, and the message is shown only when the
            ' pattern fails to match.
            ValidationPattern = sValidationPattern
            ValidationMessage = sValidationMessage
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, False)
        End Try
    End Sub

#End Region

#Region " Private Methods "

    Private Sub frmSaveToLibrary_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sProcStack As String = String.Empty

        Try
            ' Selects the whole name and focuses the box, so typing replaces the default at once.
            txtSaveAs.SelectionStart = 0
            txtSaveAs.SelectionLength = txtSaveAs.Text.Length
            txtSaveAs.Focus()
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub LoadUsedNames(ByVal colUsedNames As ArrayList)
        Dim sName As String

        ' Adds each name as a list item in the caller's order; no sorting happens here.
        For Each sName In colUsedNames
            lvCurrentNames.Items.Add(sName)
        Next
    End Sub

    Private Function IsValidName(ByVal sNewName As String, ByRef sErrorMsg As String) As Boolean
        ' Checks run in order: an empty pattern accepts everything, then blank text fails, then a
        ' name flagged by CIDE.IsDalrizaKeyword, then the pattern. The first failure sets
        ' sErrorMsg and stops the checks.
        If ValidationPattern.Length = 0 Then
            Return True
        ElseIf sNewName.Trim.Length = 0 Then
            sErrorMsg = "The new name must contain one or more alphanumeric characters."
            Return False
        ElseIf CIDE.IsDalrizaKeyword(sNewName) Then
            sErrorMsg = "This name is a reserved keyword in OmniLanguage"
            Return False
        ElseIf Not Regex.IsMatch(sNewName, ValidationPattern, RegexOptions.IgnoreCase) Then
            sErrorMsg = ValidationMessage
            Return False

        Else
            Return True
        End If
    End Function

    Private Function PassesValidation() As Boolean
        Dim sErrorMessage As String = Nothing

        ' On failure the text is selected so the next keystroke replaces it, and the dialog stays
        ' open because DialogResult is left unchanged.
        If Not IsValidName(txtSaveAs.Text, sErrorMessage) Then
            txtSaveAs.Select(0, txtSaveAs.Text.Length)
            MessageBox.Show(sErrorMessage, "Error Validating Name", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub lvCurrentNames_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCurrentNames.SelectedIndexChanged
        Dim sProcStack As String = String.Empty

        Try
            ' Clearing first means a deselection or a multi-item selection leaves the box empty,
            ' which disables Save through TextChanged. Only a single selection copies its text.
            txtSaveAs.Text = ""
            If lvCurrentNames.SelectedIndices.Count = 1 Then
                txtSaveAs.Text = lvCurrentNames.SelectedItems(0).Text
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click
        Dim sProcStack As String = String.Empty

        Try
            Dim oCompare As New CaseInsensitiveComparer

            If PassesValidation() Then
                ' A hit means the save overwrites, so typing "abc" matches a stored "ABC".
                masUsedNames.Sort(oCompare)
                ' BinarySearch is only reliable on a list sorted by the same comparer, which is
                ' why the sort comes just before it. For {"beta","Alpha"} the sort gives
                ' {"Alpha","beta"}; searching "ALPHA" returns 0, so IsOverriding is True, while
                ' "gamma" returns a negative index and gives False.
                IsOverriding = masUsedNames.BinarySearch(txtSaveAs.Text, oCompare) >= 0

                RaiseEvent SaveButtonClick(SelectedName, IsOverriding)
                ' Setting DialogResult closes a form shown with ShowDialog, and this happens after
                ' the SaveButtonClick handlers have run.
                DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sProcStack As String = String.Empty

        Try
            ' Closes the dialog without raising SaveButtonClick, so IsOverriding keeps its
            ' previous value.
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub lvCurrentNames_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCurrentNames.Resize
        Dim sProcStack As String = String.Empty

        Try
            ' Keeps the first column as wide as the control so long names are not clipped.
            lvCurrentNames.Columns(0).Width = lvCurrentNames.Width
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub txtSaveAs_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSaveAs.TextChanged
        Dim sProcStack As String = String.Empty

        Try
            ' Catches pasted or assigned text that bypasses KeyPress. With MaxNameLength 8,
            ' pasting "LongFormulaName" leaves "LongForm". The assignment raises TextChanged
            ' again, which then finds 8 is not above 8 and stops.
            If txtSaveAs.Text.Length > mnMaxNameLength Then txtSaveAs.Text = txtSaveAs.Text.Substring(0, mnMaxNameLength)
            ' Save stays disabled while the text is empty or whitespace only.
            cmdSave.Enabled = txtSaveAs.Text.Trim.Length > 0
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

    Private Sub txtSaveAs_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSaveAs.KeyPress
        Dim sProcStack As String = String.Empty

        Try
            ' Once the limit is reached, printable keys are blocked. Control characters such as
            ' Backspace still pass, so the user can delete text.
            If txtSaveAs.Text.Length >= mnMaxNameLength AndAlso Not Char.IsControl(e.KeyChar) Then
                e.Handled = True
                Beep()
            End If
        Catch exc As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sProcStack)
            LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sProcStack, True)
        End Try
    End Sub

#End Region
#Region " Protected Methods "
    Protected Overrides Sub TranslateForm()
        ' Overrides the frmBase hook; each caption goes through TL.
        Me.Text = TL("Save To Criteria Library")
        cmdSave.Text = TL("&Save")
        cmdCancel.Text = TL("&Cancel")
        lblSaveAs.Text = TL("Save As")
    End Sub

#End Region

End Class
