' Dialog for a profile's strategy-manager settings: two signal checkboxes plus the ranking and
' voting controls. SetValues loads the checkboxes and GetValues reads them back. GetValues reports
' their current state, so it belongs after the dialog closes with an OK result. OK gives that
' result only when both controls pass ValidateInput; otherwise the form stays open.
Imports EldeLin

''' <summary>
''' Settings of the strategy manager (all strategies of a profile): how the strategies are ranked
''' (ctlBlockSystemRanking1), how their signals are voted (ctlBlockVoting1), and whether reversing
''' signals exit and reinforcing signals are used.
''' </summary>
Friend Class frmStrategyManager
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' These are created in code rather than by the designer; InitializeNSComponents passes each
    ''' one its matching label through SetControlSize.
    ''' </summary>
    Friend ctlBlockSystemRanking1 As New ctlBlockSystemRanking
    Friend ctlBlockVoting1 As New ctlBlockVoting

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub SetValues(ByVal bExitOnReversingSignals As Boolean, ByVal bUseReinforcingSignals As Boolean)
        chkExitOnReversingSignals.Checked = bExitOnReversingSignals
        chkUseReinforcingSignals.Checked = bUseReinforcingSignals
    End Sub

    ''' <summary>
    ''' Reads the boxes as they stand, whether or not the dialog was accepted.
    ''' </summary>
    Public Sub GetValues(ByRef bExitOnReversingSignals As Boolean, ByRef bUseReinforcingSignals As Boolean)
        bExitOnReversingSignals = chkExitOnReversingSignals.Checked
        bUseReinforcingSignals = chkUseReinforcingSignals.Checked
    End Sub

#Region " Private Procedures "
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim gsStackTrace As String = String.Empty
        ' AndAlso stops at the first control that fails, so the voting control is not validated
        ' while the ranking input is invalid.
        Try
            ' If validation fails, no result is set and the form stays open.
            If ctlBlockSystemRanking1.ValidateInput() AndAlso ctlBlockVoting1.ValidateInput() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim gsStackTrace As String = String.Empty
        Try
            ' No DialogResult is set, so a modal ShowDialog returns Cancel.
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), gsStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & gsStackTrace, True)
        End Try
    End Sub
#End Region

    Protected Overrides Sub InitializeNSComponents()
        ctlBlockSystemRanking1.SetControlSize(lblctlBlockSystemRanking1)
        ctlBlockVoting1.SetControlSize(lblctlBlockVoting1)
    End Sub

    ''' <summary>
    ''' Every caption and tooltip is passed through TL before being set.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Strategy Manager")
        fraSignals.Text = TL("Signals")
        chkExitOnReversingSignals.Text = TL("Exit on reversing signals")
        chkUseReinforcingSignals.Text = TL("Use reinforcing signals")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
    End Sub

End Class
