' Lets the user pick an indicator and give it a unique description. Initialize must be called
' before the dialog is shown: it sets the title and caption, keeps the table of existing names and
' fills the combo. Choosing an indicator copies its name into the description box. OK closes with
' an OK result only when ValidateInput passes, and the caller then reads both values back with
' GetValues.
Imports EldeLin
Imports EldeLin.modLocalize

<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Friend Class frmIndicatorSelection
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Table of names already in use, looked up by primary key in ValidateInput; when Nothing, the
    ''' duplicate check is skipped.
    ''' </summary>
    Private mdtExistingIndicators As DataTable
    Protected Overrides Sub TranslateForm()
        lblIndicator.Text = TL("Indicator:")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")

        ' Tool Tips
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmbIndicators, TL("Select an indicator."))
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sSourceCodeStack As String = String.Empty

        Try

            If Me.ValidateInput Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sSourceCodeStack As String = String.Empty

        Try

            Me.Close()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces whatever the user typed with the chosen indicator's name, so the description
    ''' defaults to that name until it is edited.
    ''' </summary>
    Private Sub cmbIndicators_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbIndicators.SelectedValueChanged
        Dim sSourceCodeStack As String = String.Empty

        Try
            Me.txtDescription.Text = Me.cmbIndicators.Text
        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceCodeStack)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSourceCodeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Call before showing the form; the caption and tooltip for the description box come from the
    ''' caller.
    ''' </summary>
    Public Sub Initialize(ByVal dtExistingIndicators As DataTable, ByVal bIncludePriceIndicators As Boolean, ByVal sTitle As String, ByVal sDescriptionCaption As String, ByVal sDescriptionToolTip As String)
        Me.Text = sTitle
        Me.mdtExistingIndicators = dtExistingIndicators
        Me.lblDescription.Text = sDescriptionCaption
        Me.ToolTip1.SetToolTip(Me.txtDescription, sDescriptionToolTip)
        InitializeIndicators(bIncludePriceIndicators)
    End Sub
    Private Sub InitializeIndicators(ByVal bIncludePriceIndicators As Boolean)
        Me.cmbIndicators.Items.Clear()

        Dim lIndex As Integer

        ' Lists the keys of the global indicator collection in index order;
        ' bIncludePriceIndicators is not consulted here.
        For lIndex = 0 To OSVotingEngine.modSDK.gcolAllIndicators.Count - 1
            Me.cmbIndicators.Items.Add(OSVotingEngine.modSDK.gcolAllIndicators.GetKey(lIndex))
        Next lIndex

        If Me.cmbIndicators.Items.Count > 0 Then
            ' Selecting the first entry raises SelectedValueChanged, which also seeds the
            ' description with that key; with an empty collection nothing is selected and the
            ' description stays as it was.
            Me.cmbIndicators.SelectedIndex = 0
        End If

    End Sub
    Public Sub GetValues(ByRef sIndicator As String, ByRef sDescription As String)
        ' Returns the raw control text, so spaces around the description are kept even though
        ' validation checked the trimmed value.
        sIndicator = Me.cmbIndicators.Text
        sDescription = Me.txtDescription.Text
    End Sub
    Private Function ValidateInput() As Boolean
        Dim sDescription As String
        sDescription = Trim(Me.txtDescription.Text)

        If Len(Trim(sDescription)) = 0 Then
            MsgBox(TL("Enter a description for the selected indicator!"), MsgBoxStyle.Exclamation)
            Return False
        End If

        If Me.mdtExistingIndicators IsNot Nothing Then
            ' Rows.Contains searches on the table's primary key. For example, if a row keyed "RSI"
            ' exists and the user enters " RSI ", the trimmed "RSI" is found and the name is
            ' rejected.
            If Me.mdtExistingIndicators.Rows.Contains(sDescription) Then
                MsgBox(TL("The indicator name '%1' already exists. Enter a unique name!", sDescription), MsgBoxStyle.Exclamation)
                Return False
            End If
        End If
        Return True
    End Function


End Class
