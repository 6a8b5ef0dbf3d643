' Shows a modal message box that closes itself after a given number of seconds. Activate_Form
' measures the caption to size the label, places the OK button and countdown label, and records
' the start time in a shared field. It then starts the timer and blocks in ShowDialog. Each timer
' tick compares the elapsed time with the timeout and either closes the form or updates the
' countdown. The OK button closes the form early.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports EldeLin

Friend Class frmMsgBox
    Inherits System.Windows.Forms.Form

    ' Class global variables
    Dim mnTimeoutNumSec As Short
    ''' <summary>
    ''' Value of DateAndTime.Timer (seconds since midnight) when the dialog was shown;
    ''' tmrElapsed_Tick subtracts it from the current time.
    ''' </summary>
    Dim mfTimer As Double

    Public Sub New()
        MyBase.New()
        Try
            'This call is required by the Windows Form designer.
            InitializeComponent()
        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        End Try
    End Sub

    '*************************************************************************************
    '   Component : Activate_Form Method
    '   Inputs    : Message Box Parameters
    '   Outputs   : None
    '
    '   Comments  : Calculate sizes and coordinates of all controls. Then,
    '       wait for command button to be clicked.
    '*************************************************************************************
    Public Sub Activate_Form(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)
        Dim lLeft As Integer
        Dim lTop As Integer
        Dim lHeight As Integer
        Dim lRow As Integer
        Dim lIndex As Integer
        Dim lCR As Integer
        Dim sChar As String
        Dim sngFormHeight As Single
        Dim sngRowHeight As Single

        Dim objGraphics As System.Drawing.Graphics
        Dim objFontSize As System.Drawing.SizeF

        Try

            objGraphics = Me.CreateGraphics

            ' Initialize message dialog variables
            Me.Text = sTitle
            objFontSize = objGraphics.MeasureString(sCaption, Me.Font)
            sngRowHeight = objGraphics.MeasureString("A", Me.Font).Height
            sngFormHeight = System.Windows.Forms.SystemInformation.CaptionHeight

            ' Calculate number of lines required for text
            lRow = 2
            lCR = 0
            ' Counts label rows starting from 2. A row is added at each carriage return, or when
            ' the text since the last break (lCR) becomes wider than the label. One more row is
            ' added if any break happened. Example: "Ab", CR, "cd" with no wrapping gives a CR at
            ' index 3, so lRow is 3, then 4 after the loop.
            For lIndex = 1 To Len(sCaption)
                sChar = Mid(sCaption, lIndex, 1)
                If Asc(sChar) = 13 Then
                    lRow = lRow + 1
                    lCR = lIndex
                ElseIf (objGraphics.MeasureString(Mid(sCaption, lCR + 1, lIndex - lCR), Me.Font).Width > lblMessage.Width) Then
                    lRow = lRow + 1
                    lCR = lIndex
                End If
            Next lIndex
            If lCR > 0 Then
                lRow = lRow + 1
            End If

            ' Set up the label with the message
            lblMessage.Text = sCaption
            ' The label height is the row count times the height of one measured character.
            lblMessage.Height = lRow * sngRowHeight
            ' When the whole caption fits on one line, the label shrinks to the text width but
            ' never below twice the OK button width. Example: with a 75-wide button and 100-wide
            ' text, the label becomes 150.
            If objFontSize.Width < lblMessage.Width Then
                If objFontSize.Width < cmdOK.Width * 2 Then
                    lblMessage.Width = cmdOK.Width * 2
                Else
                    lblMessage.Width = objFontSize.Width
                End If
            End If
            Me.Width = lblMessage.Left + lblMessage.Width

            ' Place the OK button nicely.
            cmdOK.Left = (Me.ClientRectangle.Width - cmdOK.Width) / 2
            ' The button sits one button height below the bottom of the label.
            cmdOK.Top = (lblMessage.Top + lblMessage.Height) + cmdOK.Height
            ' The form height is the caption bar height plus the button's bottom edge, enlarged by
            ' a fifth.
            Me.Height = (sngFormHeight + cmdOK.Top + cmdOK.Height) * 1.2

            ' postion the Elapsed Timer
            objFontSize = objGraphics.MeasureString("000", Me.Font)
            ' The countdown label is pinned to the bottom-right corner and sized for three digits.
            lblElapsed.Left = Me.ClientRectangle.Width - objFontSize.Width
            lblElapsed.Top = Me.ClientRectangle.Height - objFontSize.Height

            ' Initialize the tmrElapsed control to tick after one second.
            mnTimeoutNumSec = nTimeout
            mfTimer = DateAndTime.Timer
            tmrElapsed.Enabled = True
            If Not goMouse Is Nothing Then goMouse.Pointer = enuMousePointers.enuDefault
            Me.TopMost = True
            ' ShowDialog blocks until OK or the timer closes the form, so goMouse.Done runs only
            ' afterwards.
            Me.ShowDialog()
            If Not goMouse Is Nothing Then goMouse.Done()

        Catch ex As Exception
            LogError(ex, Err.Number, Err.Description, True)
        Finally
            ' Runs even when layout fails, so the Graphics object is always released.
            If Not objGraphics Is Nothing Then objGraphics.Dispose()
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        'This function will close the dialog box
        Const sPROC As String = "cmdOK_Click"
        Dim sNativeStack As String
        sNativeStack = String.Empty

        Try
            Try
                ' The outer filter, which records the native stack, is evaluated only for
                ' exceptions that escape the inner handler.
                Me.Close()
            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub


    Private Sub tmrElapsed_Tick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles tmrElapsed.Tick
        Dim lTimer As Double
        Const sPROC As String = "tmrElapsed_Tick"
        Dim sNativeStack As String
        sNativeStack = String.Empty

        Try
            Try
                lTimer = DateAndTime.Timer - mfTimer
                ' Timer restarts at midnight, so a negative difference is corrected by one day.
                ' Example: a start of 86390 and a now of 5 give -86385, which becomes 15.
                If lTimer < 0 Then lTimer = lTimer + 86400
                'This is used to check whether the elapsed time to close the form has crossed or not
                If (lTimer > mnTimeoutNumSec) Then
                    Me.Close()
                Else
                    ' Shows the whole seconds remaining. Example: with a timeout of 10 and 3.7
                    ' elapsed, Fix gives 3, so 7 is displayed.
                    lblElapsed.Text = mnTimeoutNumSec - Fix(lTimer)
                End If
            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub
End Class
