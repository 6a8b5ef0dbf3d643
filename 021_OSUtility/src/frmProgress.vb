''' <summary>
''' Progress window for a long task: a message, a progress bar between the given limits and, when
''' asked for, a Cancel button that sets ProcessCanceled (the caller polls it).
''' </summary>
Public Class frmProgress
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblMessage As New Label
    Private ReadOnly pbProgress As New ProgressBar
    Private WithEvents cmdCancel As New Button
    Private mbCanceled As Boolean

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.ControlBox = False
        Me.ShowInTaskbar = False
        Me.ClientSize = New Size(360, 96)
        lblMessage.SetBounds(8, 8, 344, 20)
        pbProgress.SetBounds(8, 32, 344, 20)
        cmdCancel.SetBounds(140, 62, 80, 26)
        cmdCancel.Text = "Cancel"
        cmdCancel.Visible = False
        Me.Controls.AddRange(New Control() {lblMessage, pbProgress, cmdCancel})
    End Sub

    ''' <summary>hWndOwner is the caller's main window (the form is placed by StartPosition).</summary>
    Public Sub Initialize(ByVal nMin As Integer, ByVal nMax As Integer, ByVal hWndOwner As IntPtr, ByVal sMessage As String, ByVal bAllowCancel As Boolean)
        pbProgress.Minimum = nMin
        pbProgress.Maximum = nMax
        pbProgress.Value = nMin
        lblMessage.Text = sMessage
        Me.Text = sMessage
        cmdCancel.Visible = bAllowCancel
        mbCanceled = False
    End Sub

    Public Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
        End Set
    End Property

    Public ReadOnly Property CurrentProgress() As Integer
        Get
            Return pbProgress.Value
        End Get
    End Property

    ''' <summary>Values outside the bar's limits are held at the nearer limit.</summary>
    Public Sub UpdateProgress(ByVal nValue As Integer)
        pbProgress.Value = Math.Max(pbProgress.Minimum, Math.Min(pbProgress.Maximum, nValue))
    End Sub

    Public ReadOnly Property ProcessCanceled() As Boolean
        Get
            Return mbCanceled
        End Get
    End Property

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbCanceled = True
    End Sub

End Class
