' A modal message dialog that sizes its label and window to the caption text, stays topmost and
' closes when OK is clicked or when a countdown passes the given number of seconds. Activate_Form
' does the layout, stores the timeout and the start time in mfTimer and enables the timer before
' showing the dialog, and tmrElapsed_Tick later reads those two fields to update the countdown
' label or close the form.
#Region "Imports"
Imports VB = Microsoft.VisualBasic
#End Region

Friend Class frmMsgBox
    Inherits System.Windows.Forms.Form

    #Region "Enums"
    #End Region

    #Region "Structures"
    #End Region

    #Region "Win32 API"
    #End Region

    #Region "Member Variables"
    Private mnTimeoutNumSec As Short
    ''' <summary>
    ''' Holds the value of Timer, in seconds since midnight, at the moment the dialog is shown.
    ''' </summary>
    Private mfTimer As Double
    #End Region

    #Region "Constructor"

    Public Sub New()
        MyBase.New()
        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    #End Region

    #Region "Public Methods"

    ''' <summary>
    ''' Blocks until the dialog closes, because it finishes with ShowDialog.
    ''' </summary>
    Public Sub Activate_Form(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)
        Dim oGraphics As Graphics = Nothing
        Try
            oGraphics = CreateGraphics()
            Dim fLineHeight As Single
            Dim fCaptionHeight As Single
            Dim nNumLines As Integer
            Dim nLastSpace As Integer
            Dim i As Integer

            'Set the window title
            Text = sTitle

            'Determine width (in approx pixels) of message caption
            Dim msgWidth As SizeF = oGraphics.MeasureString(sCaption, Font)

            'Determine height (in approx pixels) of a line of text
            fLineHeight = oGraphics.MeasureString("A", Font).Height
            fCaptionHeight = System.Windows.Forms.SystemInformation.CaptionHeight

            'Determine how many vertical lines needed
            nNumLines = 2
            ' The count starts at 2; each carriage return, and each point where the text since the
            ' last break grows wider than the label, adds a line and moves the break position to
            ' that character.
            nLastSpace = 0
            For i = 1 To Len(sCaption)
                If Asc(Mid(sCaption, i, 1)) = 13 Then
                    nNumLines = nNumLines + 1
                    nLastSpace = i
                ElseIf oGraphics.MeasureString(Mid(sCaption, nLastSpace + 1, i - nLastSpace), Font).Width > lblMessage.Width Then
                    nNumLines = nNumLines + 1
                    nLastSpace = i
                End If
            Next i
            ' One more line is added if any break was found; a caption with a single carriage
            ' return ends at 2 + 1 + 1 = 4 lines.
            If nLastSpace > 0 Then nNumLines = nNumLines + 1

            'Add the message caption to label
            lblMessage.Text = sCaption
            lblMessage.Height = nNumLines * fLineHeight

            'Make the dialog wide enough to show one-line
            If msgWidth.Width < lblMessage.Width Then
                If msgWidth.Width < (cmdOK.Width * 2) Then lblMessage.Width = cmdOK.Width * 2 _
                Else lblMessage.Width = msgWidth.Width
            End If
            Width = lblMessage.Left + lblMessage.Width
            cmdOK.Left = ((ClientRectangle.Width - cmdOK.Width) / 2)
            cmdOK.Top = lblMessage.Top + lblMessage.Height + cmdOK.Height

            'Make the dialog tall enough
            Height = (fCaptionHeight + cmdOK.Top + cmdOK.Height) * 1.2

            'Put the elapsed time in the bottom corner
            msgWidth = oGraphics.MeasureString("000", Font)
            ' Measuring "000" leaves room for a three-digit countdown in the bottom-right corner.
            lblElapsed.Left = ClientRectangle.Width - msgWidth.Width
            lblElapsed.Top = ClientRectangle.Height - msgWidth.Height
            mnTimeoutNumSec = nTimeout
            mfTimer = VB.DateAndTime.Timer
            tmrElapsed.Enabled = True
            TopMost = True
            ShowDialog()

        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            ' Runs after ShowDialog returns, so the Graphics object is kept for the whole time the
            ' dialog is open.
            If oGraphics IsNot Nothing Then oGraphics.Dispose()
        End Try
    End Sub

    #End Region

    #Region "Private Methods"
    #End Region

    #Region "Event Handling"

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click

        Try
            Try

                Close()

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try


        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try

    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tmrElapsed.Tick
        Dim fElapsed As Double


        Try
            Try

                fElapsed = VB.DateAndTime.Timer - mfTimer
                ' Timer resets at midnight; starting at 86390 and reading 5 gives -86385, and
                ' adding 86400 makes it 15 seconds.
                If fElapsed < 0 Then fElapsed = fElapsed + 86400
                ' The form closes only once elapsed time is strictly greater than the timeout;
                ' otherwise the label shows whole seconds left, so a 10 s timeout at 3.7 s elapsed
                ' shows 10 - 3 = 7.
                If fElapsed > mnTimeoutNumSec Then
                    Close()
                Else
                    lblElapsed.Text = mnTimeoutNumSec - VB.Fix(fElapsed)
                End If

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try


        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try

    End Sub

    #End Region

End Class
