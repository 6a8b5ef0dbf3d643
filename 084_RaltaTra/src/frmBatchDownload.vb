' Drives a progress dialog for a batch download, showing major and minor status text, an overall
' and a per-file progress bar, a Cancel button and an optional auto-close countdown. Each public
' setter checks InvokeRequired and re-enters itself on the UI thread through a delegate that
' Initialize stores, so Initialize has to run before a worker thread calls any setter. In silent
' mode the setters leave the controls alone, and status text goes to goProcess.ProcessMajor
' instead. The caller learns of a cancel through the DelegateCancel callback, and mbUserCancel
' keeps the Closing handler from reporting a cancel a second time.
Option Strict Off
Option Explicit On
Imports EldeLin

Partial Friend Class frmBatchDownload
    Inherits EldeLin.frmBase
    '**************************************************************************
    'Delegates
    '**************************************************************************
    Friend Delegate Sub DelegateStatusMessage(ByVal sStatus As String)
    Friend Delegate Sub DelegateStatusMessageMinor(ByVal sStatus As String)
    Friend Delegate Sub DelegateProgressOverall(ByVal nProgress As Integer)
    Friend Delegate Sub DelegateProgressFile(ByVal nProgress As Integer)
    Friend Delegate Sub DelegateCancelable(ByVal bCancelable As Boolean)
    Friend Delegate Sub DelegateCancelVisible(ByVal bCancelVisible As Boolean)
    Friend Delegate Sub DelegateEnableAutoCloseTimer(ByVal bEnable As Boolean)
    Private mnStatus As CBatchDownload.enuTransferStatus
    ''' <summary>
    ''' These are bound in Initialize to this form's own setters, so a call from another thread can
    ''' be marshalled onto the UI thread with Invoke. They stay Nothing until Initialize runs.
    ''' </summary>
    Private mdelStatusMessage As DelegateStatusMessage
    Private mdelStatusMessageMinor As DelegateStatusMessage
    Private mdelProgressOverall As DelegateProgressOverall
    Private mdelProgressFile As DelegateProgressFile
    Private mdelCancelable As DelegateCancelable
    Private mdelCancelVisible As DelegateCancelVisible
    Private mdelEnableAutoCloseTimer As DelegateEnableAutoCloseTimer

    '**************************************************************************
    'Constants
    '**************************************************************************
    Private Const mnMARGIN As Integer = 10

    '**************************************************************************
    'Callbacks
    '**************************************************************************
    Friend Delegate Sub DelegateCancel(ByVal bFormClosed As Boolean)
    ''' <summary>
    ''' Caller-supplied cancel callback. It receives False from the Cancel button and True when the
    ''' form closes without a cancel already recorded.
    ''' </summary>
    Private mdelCancel As DelegateCancel

    '**************************************************************************
    ''Local variables
    '**************************************************************************
    Private mbSilent As Boolean
    ''' <summary>
    ''' Set by the Cancel button, by Terminate, or by the Closing handler after it fires the
    ''' callback. Once set, Closing no longer calls mdelCancel. It is exposed as Cancelled.
    ''' </summary>
    Private mbUserCancel As Boolean
    ''' <summary>
    ''' These are the designer sizes, used as the baseline by ResizeFormToFitStatusMinor. ResizeForm
    ''' rebaselines mnFormInitialHeight whenever it changes the client height.
    ''' </summary>
    Private mnFormInitialHeight As Integer
    Private mnStatusMinorInitialHeight As Integer
    Private mbCancelable As Boolean = True
    Private mbCancelVisible As Boolean = True
    Private mbProgressFileEnabled As Boolean = True    'By default, show both progress bars
    ''' <summary>
    ''' Load sets mnTimeoutNumSec to 30. mfTimer holds the Timer value (seconds since midnight) at
    ''' which the countdown was armed, and 0 makes the tick handler do nothing.
    ''' </summary>
    Private mnTimeoutNumSec As Short
    Private mfTimer As Double

    Public Sub New()
        MyBase.New()

        'This call is required by the  Windows Form Designer.
        InitializeComponent()

        ' These are read after InitializeComponent, so they capture the designer layout before any
        ' resizing.
        mnFormInitialHeight = Height
        mnStatusMinorInitialHeight = lblStatusMinor.Height
    End Sub

    Public Sub Initialize(ByVal sTitle As String, ByVal delCancel As DelegateCancel)
        mdelCancel = delCancel
        mdelStatusMessage = New DelegateStatusMessage(AddressOf SetStatusMessage)
        mdelStatusMessageMinor = New DelegateStatusMessage(AddressOf SetStatusMessageMinor)
        mdelProgressOverall = New DelegateProgressOverall(AddressOf SetProgressOverall)
        mdelProgressFile = New DelegateProgressFile(AddressOf SetProgressFile)
        mdelCancelable = New DelegateCancelable(AddressOf SetCancelable)
        mdelCancelVisible = New DelegateCancelVisible(AddressOf SetCancelVisible)
        mdelEnableAutoCloseTimer = New DelegateEnableAutoCloseTimer(AddressOf EnableAutoCloseTimer)
        Text = sTitle
    End Sub

    Public Sub SetTitle(ByVal sTitle As String)
        Text = sTitle
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' mbUserCancel is set before closing so that the Closing handler does not report a cancel
    ''' through mdelCancel.
    ''' </summary>
    Public Sub Terminate()
        mbUserCancel = True
        Me.Close()
        Me.Dispose()
    End Sub

    Public Property Silent() As Boolean
        Get
            Return mbSilent
        End Get
        Set(ByVal Value As Boolean)
            mbSilent = Value
        End Set
    End Property

    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mbUserCancel
        End Get
    End Property

    Public ReadOnly Property ProgressOverall() As Integer
        Get
            Return pbProgressOverall.Value
        End Get
    End Property

    Public ReadOnly Property ProgressFile() As Integer
        Get
            Return pbProgressFile.Value
        End Get
    End Property

    Public Property ProgressFileEnabled() As Boolean
        Get
            Return mbProgressFileEnabled
        End Get
        Set(ByVal value As Boolean)
            ' With the file bar hidden, the single remaining bar is labelled "Progress:".
            ' ResizeForm then hides the file row and shrinks the form.
            mbProgressFileEnabled = value
            If value Then
                Me.lblOverallProgress.Text = TL("Overall progress:")
            Else
                Me.lblOverallProgress.Text = TL("Progress:")
            End If
            ResizeForm()
        End Set
    End Property

    Public Sub SetStatusMessage(ByVal sMessage As String)
        ' In silent mode the text goes to goProcess only when the call is already on the UI
        ' thread, so a silent call from a worker thread is dropped.
        If mbSilent Then
            If goProcess IsNot Nothing AndAlso Me.InvokeRequired = False Then
                goProcess.ProcessMajor = sMessage
            End If
        Else
            If Me.InvokeRequired Then
                ' Invoke runs this same method synchronously on the UI thread, where
                ' InvokeRequired is False. Refresh repaints at once because the UI thread may be
                ' busy and not painting.
                Me.Invoke(mdelStatusMessage, New Object() {sMessage})
            Else
                Me.lblStatus.Text = sMessage
                Me.lblStatus.Refresh()
            End If
        End If
    End Sub

    Public Sub SetStatusMessageMinor(ByVal sMessage As String)
        ' The silent path also writes to ProcessMajor, so minor messages replace the major text
        ' there.
        If mbSilent Then
            If goProcess IsNot Nothing AndAlso Me.InvokeRequired = False Then
                goProcess.ProcessMajor = sMessage
            End If
        Else
            If Me.InvokeRequired Then
                Me.Invoke(mdelStatusMessageMinor, New Object() {sMessage})
            Else
                Dim nWidth As Integer
                Dim nHeight As Integer
                Dim g As Graphics
                Dim f As StringFormat
                g = Drawing.Graphics.FromHwnd(Me.lblStatusMinor.Handle)
                f = New StringFormat
                ' With this overload the last two ByRef arguments receive the characters fitted
                ' and the lines filled. That makes nHeight a line count rather than pixels,
                ' limited by the label's current size.
                g.MeasureString(sMessage, Me.Font, Me.lblStatusMinor.Size, f, nWidth, nHeight)
                g.Dispose()
                f.Dispose()
                ResizeFormToFitStatusMinor(nHeight)
                Me.lblStatusMinor.Text = sMessage
                Me.lblStatusMinor.Refresh()
            End If
        End If
    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick
        Dim sNativeCallStack As String = String.Empty
        Dim fTimer As Double

        Try
            If mfTimer = 0 Then Exit Try
            ' Timer wraps at midnight, so a negative difference gets 86400 added. For example,
            ' armed at 86390 and read at 5 gives -86385 + 86400 = 15 seconds elapsed. The label
            ' shows the seconds left, such as 30 - Fix(12.7) = 18.
            fTimer = Microsoft.VisualBasic.DateAndTime.Timer - mfTimer
            If fTimer < 0 Then fTimer = fTimer + 86400
            If fTimer > mnTimeoutNumSec Then
                ' Closing here runs the Closing handler, which fires the cancel callback with True
                ' unless a cancel was already recorded.
                Me.Close()
            Else
                lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fTimer))
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub


    Public Sub SetProgressOverall(ByVal nValue As Integer)


        If mbSilent = False Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelProgressOverall, New Object() {nValue})
            Else
                ' The value is clamped because assigning a value outside Minimum..Maximum to
                ' ProgressBar.Value throws. For example, with Maximum 100 a value of 130 becomes
                ' 100.
                If nValue > pbProgressOverall.Maximum Then
                    nValue = pbProgressOverall.Maximum
                ElseIf nValue < pbProgressOverall.Minimum Then
                    nValue = pbProgressOverall.Minimum
                End If
                ' The bar is repainted and the percentage mirrored to goProcess only on a real
                ' change. In silent mode goProcess receives no progress at all.
                If Me.pbProgressOverall.Value <> nValue Then
                    Me.pbProgressOverall.Value = nValue
                    Me.pbProgressOverall.Refresh()
                    If goProcess IsNot Nothing Then
                        goProcess.ProcessPercent = CSng(nValue)
                    End If
                End If
            End If
        End If
    End Sub

    Public Sub SetProgressFile(ByVal nValue As Integer)

        If mbSilent = False Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelProgressFile, New Object() {nValue})
            Else
                ' Same clamping as the overall bar, but nothing is forwarded to goProcess.
                If nValue > pbProgressFile.Maximum Then
                    nValue = pbProgressFile.Maximum
                ElseIf nValue < pbProgressFile.Minimum Then
                    nValue = pbProgressFile.Minimum
                End If

                If Me.pbProgressFile.Value <> nValue Then
                    Me.pbProgressFile.Value = nValue
                    Me.pbProgressFile.Refresh()
                End If
            End If

        End If
    End Sub

    Public Sub EnableAutoCloseTimer(ByVal bEnable As Boolean)

        If mbSilent = False Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelEnableAutoCloseTimer, New Object() {bEnable})
            Else
                ' The start time is reset whether the timer is being enabled or disabled, and the
                ' countdown label is shown only while the timer runs.
                Me.mfTimer = Microsoft.VisualBasic.DateAndTime.Timer
                Me.tmrElapsed.Enabled = bEnable
                Me.lblElapsed.Visible = bEnable
            End If
        End If
    End Sub

    Public Sub SetCancelable(ByVal bCancelable As Boolean)

        If mbSilent = False Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelCancelable, New Object() {bCancelable})
            Else
                mbCancelable = bCancelable
                ' ControlBox follows cancelable alone here, while SetCancelVisible combines both
                ' flags, so whichever of the two ran last decides ControlBox. ResizeForm enables
                ' or disables the button.
                ControlBox = bCancelable
                ResizeForm()
            End If
        End If
    End Sub

    Public Sub SetCancelVisible(ByVal bCancelVisible As Boolean)

        If mbSilent = False Then
            If Me.InvokeRequired Then
                Me.Invoke(mdelCancelVisible, New Object() {bCancelVisible})
            Else
                mbCancelVisible = bCancelVisible
                ControlBox = mbCancelable And bCancelVisible
                ResizeForm()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The value is only stored for the caller and is not read anywhere in this form.
    ''' </summary>
    Public Property Status() As CBatchDownload.enuTransferStatus
        Get
            Return mnStatus
        End Get
        Set(ByVal value As CBatchDownload.enuTransferStatus)
            mnStatus = value
        End Set
    End Property

    Private Sub frmBatchDownload_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sNativeCallStack As String = String.Empty

        Try

            TranslateForm()

            Me.lblStatus.Text = ""
            Me.lblStatusMinor.Text = ""

            ' In silent mode EnableAutoCloseTimer returns without touching the timer, so the form
            ' keeps its designer timer state.
            Me.mnTimeoutNumSec = 30
            Me.EnableAutoCloseTimer(False)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    Private Sub frmBatchDownload_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sNativeCallStack As String = String.Empty

        Try
            ' This path reports closes that were not started by the Cancel button or Terminate,
            ' such as the auto-close timer or the window's close box. Setting the flag afterwards
            ' stops a repeated Closing from calling back again.
            If mbUserCancel = False And mdelCancel IsNot Nothing Then
                If Me.InvokeRequired Then
                    Me.Invoke(mdelCancel, New Object() {True})
                Else
                    mdelCancel.Invoke(True)
                End If
                mbUserCancel = True
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    Private Sub frmBatchDownload_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim sNativeCallStack As String = String.Empty

        Try
            Dim sizeText As SizeF
            Using gText As Graphics = Me.CreateGraphics()
                ' "000" reserves room for a countdown of up to three digits, and the label is
                ' pinned to the bottom-right corner of the client area.
                sizeText = gText.MeasureString("000", Me.Font)
            End Using

            lblElapsed.Left = ClientRectangle.Width - sizeText.Width
            lblElapsed.Top = ClientRectangle.Height - sizeText.Height

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeCallStack As String = String.Empty

        Try
            ' The flag is set first so that the Closing handler will not call the callback again.
            mbUserCancel = True
            Dim ar As IAsyncResult

            ' BeginInvoke posts the callback to this form's own message queue. DoEvents then pumps
            ' messages until it completes, keeping the dialog responsive while the callback runs
            ' on the UI thread. After 60 seconds the loop throws, and EndInvoke rethrows any
            ' exception from the callback.
            ar = Me.BeginInvoke(mdelCancel, New Object() {False})
            Dim dtTimeout As Date = Now
            While Not ar.IsCompleted
                Application.DoEvents()
                If (Now.Subtract(dtTimeout) > TimeSpan.FromSeconds(60)) Then
                    Throw New ApplicationException("User abort timeout.")
                End If
            End While
            Me.EndInvoke(ar)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeCallStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeCallStack, True)
        End Try
    End Sub

    Private Sub ResizeFormToFitStatusMinor(ByVal nRowCount As Integer)
        ' Each extra line adds one initial label height. For example, with a 13 px label on a 150
        ' px form, 3 lines gives a delta of 26, a 39 px label and a 176 px form. One line restores
        ' the initial sizes, and 0 lines would give a negative delta.
        Dim nDelta As Integer = (nRowCount - 1) * mnStatusMinorInitialHeight

        If Me.lblStatusMinor.Height <> nDelta + mnStatusMinorInitialHeight Then
            Me.lblStatusMinor.Height = nDelta + mnStatusMinorInitialHeight
            Me.Height = mnFormInitialHeight + nDelta
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' This recomputes the layout from the visibility flags. The height starts at 20 plus the
    ''' status and overall-label heights, and adds the cancel row and the file row when each is
    ''' shown. Controls start right of the overall label, or right of lblFile when the file row is
    ''' hidden, and stretch to a 10 px right margin.
    ''' </summary>
    Private Sub ResizeForm()
        Dim nHeight As Integer
        Dim nWidth As Integer
        Dim nColPos As Integer

        'Set the height to whatever is needed
        nHeight = 20 + lblStatus.Height + lblOverallProgress.Height

        'First, toggle whether or not the Cancel button is visible
        cmdCancel.Enabled = mbCancelable
        cmdCancel.Visible = mbCancelVisible
        If mbCancelVisible Then
            nHeight += cmdCancel.Height + mnMARGIN
        End If

        'Second, toggle whether or not the pbProgressFile ProgressBar and all the labels are visible
        lblFile.Visible = mbProgressFileEnabled
        pbProgressFile.Visible = mbProgressFileEnabled
        lblStatusMinor.Visible = mbProgressFileEnabled
        If mbProgressFileEnabled Then
            nColPos = lblOverallProgress.Left + lblOverallProgress.Width
            nHeight += lblFile.Height + lblStatusMinor.Height + mnMARGIN
        Else
            ' With the file row hidden, the overall label takes lblFile's width so the column
            ' lines up with lblFile's right edge.
            lblOverallProgress.Width = lblFile.Width
            nColPos = lblFile.Left + lblFile.Width
        End If
        nWidth = ClientSize.Width - nColPos - mnMARGIN
        lblStatus.Left = nColPos
        lblStatus.Width = nWidth
        pbProgressOverall.Left = nColPos
        pbProgressOverall.Width = nWidth
        pbProgressFile.Left = nColPos
        pbProgressFile.Width = nWidth
        lblStatusMinor.Left = nColPos
        lblStatusMinor.Width = nWidth

        ' The client size changes only when it differs. The new outer height then becomes the
        ' baseline for later minor-status resizing.
        If Me.ClientSize.Height <> nHeight Then
            Me.ClientSize = New Size(Me.ClientSize.Width, nHeight)
            mnFormInitialHeight = Height
        End If

        ' DoEvents lets queued layout and paint messages run, and it can also run other pending
        ' handlers.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Load calls this method, and each caption and tooltip passes through TL.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        cmdCancel.Text = TL("&Cancel")
        lblStatusCaption.Text = TL("Status:")
        lblOverallProgress.Text = TL("Overall progress:")
        lblFile.Text = TL("Progress:")
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel the process."))
        ToolTip1.SetToolTip(pbProgressOverall, TL("Displays total progress made."))
        ToolTip1.SetToolTip(pbProgressFile, TL("Displays individual progress made."))
    End Sub

End Class
