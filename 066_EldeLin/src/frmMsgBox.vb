' Shows a top-most message dialog with a countdown, keeping one open instance at a time through
' the shared goExistingErrorMsg. Activate has three cases. It disposes itself when the same title
' and text are already showing, shows itself modally as the current instance when none is open, or
' pushes its text into the open instance and restarts that instance's countdown. Each timer tick
' updates the remaining-seconds label and closes the form once the stopwatch reaches the timeout.
' Resize keeps the OK button centred just above that label.
Option Explicit
Option Strict On

Imports System.Windows.Forms

<ComClass("D98DE030-DA23-4EA0-8379-DAA10678570D", "225AAE49-1EAD-4DD4-9C39-474AC64358CF", "B3CD92C1-4B24-4566-9615-C8672C944CD8")> _
Partial Public Class frmMsgBox

    Private mnTimeoutNumSec As Short
    Private moStopWatch As New System.Diagnostics.Stopwatch()

    Public Sub New()
        MyBase.New()
        Try
            InitializeComponent()
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

#Region " ACTIVATE  "
    ''' <summary>
    ''' Title and caption are compared case-insensitively. A match with the open dialog disposes
    ''' this new instance and returns without showing it.
    ''' </summary>
    Public Sub Activate(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)
        Try
            If Not (goExistingErrorMsg Is Nothing) AndAlso String.Compare(goExistingErrorMsg.Text, sTitle, True) = 0 AndAlso _
                String.Compare(goExistingErrorMsg.lblMessage.Text, sCaption, True) = 0 Then
                MyBase.Dispose()
                Exit Sub
            ElseIf (goExistingErrorMsg Is Nothing) Then
                Me.Text = sTitle
                Me.lblMessage.Text = sCaption
                ' The form is sized around the label. For example, a label with Left 10 and Width
                ' 300 gives a form Width of 320.
                Me.Width = (2 * Me.lblMessage.Left + Me.lblMessage.Width)
                Me.Height = (SystemInformation.CaptionHeight + 4 * Me.lblMessage.Top + Me.lblMessage.Height + Me.cmdOK.Height)
                mnTimeoutNumSec = nTimeout
                moStopWatch.Restart()
                tmrElapsed.Enabled = True
                Me.TopMost = True
                goExistingErrorMsg = Me
                ' ShowDialog blocks until the form closes. Meanwhile goExistingErrorMsg points
                ' here, so further Activate calls update this form instead of opening another one.
                Me.ShowDialog()
                goExistingErrorMsg = Nothing
            Else
                With goExistingErrorMsg
                    ' Restarting the open instance's stopwatch gives the new message the full
                    ' timeout. The new instance is then disposed.
                    .moStopWatch.Restart()
                    .Text = sTitle
                    .lblMessage.Text = sCaption
                    .Width = CInt(2 * .lblMessage.Left + .lblMessage.Width)
                    .Height = (SystemInformation.CaptionHeight + 4 * .lblMessage.Top + .lblMessage.Height + .cmdOK.Height)
                    .TopMost = True
                End With
                MyBase.Dispose()
            End If
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region

#Region " RESIZE "
    Private Sub frmMsgBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The OK button is centred by integer division: form Width 320 and button Width 75 give X
        ' = 122. It sits 5 pixels above lblElapsed.
        Me.cmdOK.Location = New System.Drawing.Point((Me.Width - Me.cmdOK.Width) \ 2, (CInt(Me.lblElapsed.Location.Y) - 5))
    End Sub
#End Region

#Region " CMD OK CLICK "
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Me.Close()
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub
#End Region

#Region " TMR ELAPSED TICK "
    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        ' This Static flag persists across ticks and skips a tick that arrives while an earlier
        ' one is still running, for example during Close.
        Static bIsProgrammaticallyClosed As Boolean
        If bIsProgrammaticallyClosed = True Then Exit Sub
        bIsProgrammaticallyClosed = True
        Try
            If mnTimeoutNumSec - moStopWatch.Elapsed.TotalSeconds <= 0 Then
                Me.Close()
            Else
                ' With a timeout of 10 and 3.6 seconds elapsed, CInt rounds the elapsed time to 4,
                ' so the label shows 6.
                Me.lblElapsed.Text = CStr(mnTimeoutNumSec - CInt(moStopWatch.Elapsed.TotalSeconds))
            End If
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            bIsProgrammaticallyClosed = False
        End Try
    End Sub
#End Region

End Class
