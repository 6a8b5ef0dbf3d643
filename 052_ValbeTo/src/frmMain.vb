''' <summary>
''' Runs a single-window updater. Loading reads the current and required versions and the update
''' URLs from an INI file under the application path, and closes the form when the offered version
''' is not newer than the hard-coded installed one. Download hands the URL and target file to a
''' download manager, which reports back through the IDownloadClient methods; each marshals to the
''' UI thread through a stored delegate. Completion swaps in the Install button, which launches the
''' file once the product process has exited. Closing sets mbExit and clears the delegates so late
''' worker callbacks are dropped.
''' </summary>
Friend Class frmMain
    Inherits EldeLin.frmBase
    Implements IDownloadClient

    ''' <summary>
    ''' These delegate types mirror the four IDownloadClient callbacks, so each callback can
    ''' re-enter itself through Control.Invoke when it is called off the UI thread.
    ''' </summary>
    Private Delegate Sub del_DownloadStarted(ByVal sURL As String, ByVal sFileName As String)
    Private Delegate Sub del_DownloadComplete(ByVal sURL As String)
    Private Delegate Sub del_DownloadProgressChanged(ByVal sURL As String, ByVal nProgress As Integer)
    Private Delegate Sub del_DownloadError(ByVal sURL As String, ByVal sError As String)

    ''' <summary>
    ''' Subfolder of the application path that holds the downloaded update; both msLocalFolder and
    ''' msLocalFile are built from it.
    ''' </summary>
    Private Const UPDATES_FOLDER As String = "Updates"

    ''' <summary>
    ''' Assigned only in InitGlobals and cleared in FormClosing; while Nothing, a callback arriving
    ''' on a worker thread is silently dropped rather than marshalled.
    ''' </summary>
    Private mdelDownloadStarted As del_DownloadStarted
    Private mdelDownloadComplete As del_DownloadComplete
    Private mdelDownloadProgressChanged As del_DownloadProgressChanged
    Private mdelDownloadError As del_DownloadError

    Private msProduct As String
    Private msUpdateURL As String
    Private msReleaseNotesURL As String
    Private msLocalFolder As String
    Private msLocalFile As String
    ''' <summary>
    ''' Set first thing in FormClosing; the progress and error callbacks check it so they stop
    ''' updating controls once the form is closing.
    ''' </summary>
    Private mbExit As Boolean
    ''' <summary>
    ''' Created with the form itself as its IDownloadClient, so the manager exists before Load runs;
    ''' it is disposed and cleared in FormClosing.
    ''' </summary>
    Private moDownloadManager As New CDownloadManager(Me)

    Protected Overrides Sub TranslateForm()
        MyBase.Text = "CysaTro" & EldeLin.modLocalize.TL(" Updater")

        lblUpdateVersionHeader.Text = EldeLin.modLocalize.TL("Version that can be updated to:")
        lblLocalVersionHeader.Text = EldeLin.modLocalize.TL("Version that you have installed:")
        ' The installed version shown here is the same literal that InitGlobals compares against,
        ' so the two must be changed together.
        lblLocalVersion.Text = "1.1.65.0"
        lblReleaseNotes.Text = EldeLin.modLocalize.TL("Release Notes")
        cmdCancel.Text = EldeLin.modLocalize.TL("&Cancel")
        cmdDownload.Text = EldeLin.modLocalize.TL("&Download")
        cmdInstall.Text = EldeLin.modLocalize.TL("&Install")

        ttMain.SetToolTip(lblUpdateVersion, EldeLin.modLocalize.TL("The version of the update."))
        ttMain.SetToolTip(lblLocalVersion, EldeLin.modLocalize.TL("The version you currently have installed on your computer."))
        ttMain.SetToolTip(lblReleaseNotes, EldeLin.modLocalize.TL("Click here to view the release notes for the current update."))
        ttMain.SetToolTip(cmdCancel, EldeLin.modLocalize.TL("Cancel the update and close the updater."))
        ttMain.SetToolTip(cmdDownload, EldeLin.modLocalize.TL("Download the update to your computer."))
        ttMain.SetToolTip(cmdInstall, EldeLin.modLocalize.TL("Install the update."))
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sProcName As String = String.Empty

        Try
            ' SetAppPath has to run before InitGlobals, because every INI and update path there is
            ' built from the application path it sets.
            SetAppPath()

            If (InitGlobals() = True) Then
                ' Setup notification icon
                notifyUpdate.Icon = Me.Icon
                slProgress.Text = EldeLin.modLocalize.TL("Awaiting user response.")
            Else
                ' InitGlobals returns False when no newer version is offered, so the updater
                ' closes without being used.
                Me.Close()
            End If
        Catch ex As System.Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub frmMain_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim sProcName As String = String.Empty

        Try
            cmdDownload.Focus()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim sProcName As String = String.Empty

        Try
            ' Set before the manager is disposed, so progress and error callbacks that race with
            ' closing see it and skip the UI.
            mbExit = True

            If (moDownloadManager Is Nothing = False) Then
                moDownloadManager.Dispose()
                moDownloadManager = Nothing
            End If

            ' Clearing the delegates stops worker-thread callbacks from calling Me.Invoke on a
            ' form being torn down; the started and complete callbacks rely on this alone, since
            ' they do not check mbExit.
            mdelDownloadStarted = Nothing
            mdelDownloadComplete = Nothing
            mdelDownloadProgressChanged = Nothing
            mdelDownloadError = Nothing

            ' Undoes the AddNotify registration made in InitGlobals under the same form name.
            If (EldeLin.modMain.goMouse Is Nothing = False) Then
                EldeLin.modMain.goMouse.RemoveNotify(MyBase.Name)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub frmMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        Dim sProcName As String = String.Empty

        Try
            ' Minimizing or maximizing hides the taskbar button, leaving the tray icon as the way
            ' back; notifyUpdate_Click restores Normal, which raises SizeChanged again and shows
            ' the button.
            Me.ShowInTaskbar = (Me.WindowState = FormWindowState.Normal)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub lblReleaseNotes_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblReleaseNotes.LinkClicked
        Dim sProcName As String = String.Empty

        Try
            ' msReleaseNotesURL is read from the INI in InitGlobals, so it is only filled after a
            ' successful load.
            CWebUtility.JumpToWeb(msReleaseNotesURL)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub notifyUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles notifyUpdate.Click
        Dim sProcName As String = String.Empty

        Try
            ' Restoring the window raises SizeChanged, which brings the taskbar button back.
            Me.WindowState = FormWindowState.Normal
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sProcName As String = String.Empty

        Try
            ' Perform cleanup
            Me.Close()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub cmdDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDownload.Click
        Dim sProcName As String = String.Empty

        Try
            Dim oLocalFolder As New System.IO.DirectoryInfo(msLocalFolder)
            Dim oLocalFile As New System.IO.FileInfo(msLocalFile)

            ' A missing folder is created, and then no old file can exist in it, hence the ElseIf;
            ' an existing folder may still hold a previous download, which is removed first.
            If (oLocalFolder.Exists = False) Then
                oLocalFolder.Create()
            ElseIf (oLocalFile.Exists = True) Then
                Try
                    oLocalFile.Delete()
                Catch ex As Exception
                    MsgBox(EldeLin.modLocalize.TL("There is a prior instance of the updater running, please end it first."), MsgBoxStyle.Information, EldeLin.modLocalize.TL("Prior Instance Detected"))
                    Return
                End Try
            End If

            ' The button stays disabled until DownloadError re-enables it or DownloadComplete
            ' hides it, so a second download cannot be queued meanwhile.
            cmdDownload.Enabled = False
            EldeLin.modMain.goMouse.Busy()
            moDownloadManager.QueueUpdateDownload("CysaTro", msUpdateURL, msLocalFile)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub cmdInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdInstall.Click
        Dim sProcName As String = String.Empty

        Try
            ' The configured product name is compared against every running process name, ignoring
            ' case.
            If (IsProductRunning(msProduct) = True) Then
                MsgBox(EldeLin.modLocalize.TL("Please close %1 before launching update install.", "CysaTro"), MsgBoxStyle.Information, EldeLin.modLocalize.TL("%1 is running.", "CysaTro"))
                Return
            End If

            ' Close runs FormClosing, which disposes the download manager, and then returns, so
            ' the launch below still happens.
            Me.Close()

            ' Opening the setup (or zip file)
            OpenWebInstall(msLocalFile)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sProcName, True)
        End Try
    End Sub

    Private Sub DownloadStarted(ByVal sURL As String, ByVal sFileName As String) Implements IDownloadClient.DownloadStarted
        ' Called by the download manager, possibly from another thread; off the UI thread it
        ' re-invokes itself synchronously through the stored delegate, which blocks the caller
        ' until the UI thread has run it.
        If (Me.InvokeRequired = True) Then
            If (mdelDownloadStarted Is Nothing = False) Then
                Me.Invoke(mdelDownloadStarted, New Object() {sURL, sFileName})
            End If
        Else
            ' Only the file name part of the target path is shown; for example, a target ending in
            ' Updates\setup.exe shows setup.exe.
            slProgress.Text = EldeLin.modLocalize.TL("Downloading '%1'.", System.IO.Path.GetFileName(sFileName))
            notifyUpdate.Text = slProgress.Text
        End If
    End Sub

    Private Sub DownloadComplete(ByVal sURL As String) Implements IDownloadClient.DownloadComplete
        If (Me.InvokeRequired = True) Then
            If (mdelDownloadComplete Is Nothing = False) Then
                Me.Invoke(mdelDownloadComplete, New Object() {sURL})
            End If
        Else
            slProgress.Text = EldeLin.modLocalize.TL("Download is complete.")
            notifyUpdate.Text = "Download complete, ready to install."
            notifyUpdate.BalloonTipText = notifyUpdate.Text
            ' The ShowBalloonTip argument is a timeout in milliseconds.
            notifyUpdate.ShowBalloonTip(5)
            EldeLin.modMain.goMouse.Done()

            ' From here only Install is offered; Download and Cancel are hidden rather than
            ' disabled.
            cmdDownload.Visible = False
            cmdCancel.Visible = False
            cmdInstall.Visible = True
        End If
    End Sub

    Private Sub DownloadProgressChanged(ByVal sURL As String, ByVal nProgress As Integer) Implements IDownloadClient.DownloadProgressChanged
        ' Checking mbExit first drops progress reports once closing has begun, even when already
        ' on the UI thread.
        If (mbExit = False) Then
            If (Me.InvokeRequired = True) Then
                If (mdelDownloadProgressChanged Is Nothing = False) Then
                    Me.Invoke(mdelDownloadProgressChanged, New Object() {sURL, nProgress})
                End If
            Else
                ' The value goes straight to the progress bar, so the manager's percent must lie
                ' inside the bar's range; for example, 42 sets the bar to 42 and the tray text to
                ' "Download Progress: 42%".
                sbProgress.Value = nProgress
                notifyUpdate.Text = "Download Progress: " & nProgress & "%"
            End If
        End If
    End Sub

    Private Sub DownloadError(ByVal sURL As String, ByVal sError As String) Implements IDownloadClient.DownloadError
        If (mbExit = False) Then
            If (Me.InvokeRequired = True) Then
                If (mdelDownloadError Is Nothing = False) Then
                    Me.Invoke(mdelDownloadError, New Object() {sURL, sError})
                End If
            Else
                slProgress.Text = EldeLin.modLocalize.TL("Download has errored, please try again.")
                notifyUpdate.Text = "Download has errored, please try again."
                EldeLin.modMain.goMouse.Done()
                ' Re-enabling Download is the only recovery path; clicking it again deletes the
                ' target file if it exists and queues a new download.
                cmdDownload.Enabled = True
            End If
        End If
    End Sub

    Private Sub SetAppPath()
        ' Every path in InitGlobals is built from this value, so it must be set before InitGlobals
        ' runs.
        OSUtility.modAppUtils.AppPath = System.Windows.Forms.Application.StartupPath
    End Sub

    Private Function InitGlobals() As Boolean
        Dim ver As System.Version
        Dim verRequired As System.Version
        Dim sFile As String = OSUtility.modAppUtils.AppPath & "\\Database\MSWeb.INI"
        ' Missing keys default to "0.0"; a value that is not a valid version makes the Version
        ' constructor throw, and the exception escapes to frmMain_Load's handler.
        ver = New System.Version(OSUtility.CIni.LoadStringFromIni(sFile, "Version", "Current", "0.0"))
        verRequired = New System.Version(OSUtility.CIni.LoadStringFromIni(sFile, "Version", "Required", "0.0"))
        If ver <= New System.Version("1.1.65.0") Then
            Me.Close()
            Return False
        Else
            ' The outdated notice is shown only when the required version itself is newer than the
            ' installed one; otherwise the label keeps its designer text.
            Dim bUpdateRequired As Boolean = (verRequired > New System.Version("1.1.65.0"))
            Dim iHotFixMinor As Integer = ver.Build

            msProduct = OSUtility.CAppConfig.GetString("UpdaterSettings", "Product", "")
            ' The local file name comes from the app config and goes under the Updates folder, the
            ' same folder cmdDownload_Click creates.
            msLocalFile = OSUtility.modAppUtils.AppPath & "\" & UPDATES_FOLDER & "\" & OSUtility.CAppConfig.GetString("UpdaterSettings", "LocalFile", "")
            msReleaseNotesURL = OSUtility.CIni.LoadStringFromIni(OSUtility.modAppUtils.AppPath & "\\Database\MSWeb.INI", "CysaTro_URLs", "ReleaseNotesURL", "")
            msLocalFolder = OSUtility.modAppUtils.AppPath & "\" & UPDATES_FOLDER

            msUpdateURL = OSUtility.CIni.LoadStringFromIni(OSUtility.modAppUtils.AppPath & "\\Database\MSWeb.INI", "CysaTro_URLs", "UpdateURL", "")
            ' The URL template's placeholders are filled here: %ReleaseType% always becomes
            ' "Release" and %BuildNumber% becomes the build number from Current.
            msUpdateURL = Replace(msUpdateURL, "%ReleaseType%", "Release")
            msUpdateURL = Replace(msUpdateURL, "%BuildNumber%", iHotFixMinor.ToString)

            If (bUpdateRequired = True) Then
                lblUpdateNotice.Text = EldeLin.modLocalize.TL("Your version of %1 is outdated.  Click the 'Download' button below to begin the update process.", msProduct)
            End If

            ' This reads the same key as ver above but with default "0"; the raw string is only
            ' displayed.
            Dim sUpdateVersion = OSUtility.CIni.LoadStringFromIni(OSUtility.modAppUtils.AppPath & "\\Database\MSWeb.INI", "Version", "Current", "0")
            lblUpdateVersion.Text = sUpdateVersion

            ' The delegates are created only after all checks pass, so callbacks arriving from a
            ' worker thread before this point are dropped.
            mdelDownloadStarted = AddressOf DownloadStarted
            mdelDownloadComplete = AddressOf DownloadComplete
            mdelDownloadProgressChanged = AddressOf DownloadProgressChanged
            mdelDownloadError = AddressOf DownloadError

            ' Replaces the shared busy-cursor object and registers this form with it;
            ' cmdDownload_Click, the download callbacks and FormClosing all use this instance, so
            ' they depend on InitGlobals having returned True.
            EldeLin.modMain.goMouse = New OSUtility.CBusy
            EldeLin.modMain.goMouse.AddNotify(Me, MyBase.Name)

            Return True
        End If
    End Function

    Private Function IsProductRunning(ByVal sProductName As String) As Boolean
        ' ProcessName carries no .exe extension, so the configured product name must equal the
        ' bare executable name to be found.
        Dim ps As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcesses()

        If (ps Is Nothing = False) Then
            For Each p As System.Diagnostics.Process In ps
                ' Returns on the first matching process; if no process matches, it returns False.
                If (StrComp(p.ProcessName, sProductName, CompareMethod.Text) = 0) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Friend Sub OpenWebInstall(ByVal sFileName As String)
        ' Opening the setup (or zip file)

        Dim p As New System.Diagnostics.Process
        p.StartInfo.FileName = sFileName
        ' The launched file starts with the Updates folder holding it as its working directory.
        p.StartInfo.WorkingDirectory = System.IO.Path.GetDirectoryName(sFileName)
        p.StartInfo.CreateNoWindow = True
        ' The started process is not waited on, and the updater does not track the launched file
        ' afterwards.
        p.Start()
    End Sub
End Class
