''' <summary>
''' Error logging with its message box, and the base form's pointer sync with the host's mouse (modOTError,
''' frmMsgBox and frmBase, built in EldeLin).
''' </summary>
Public Class ErrorAndFormTests

    ''' <summary>The host's mouse as the forms see it: it records what they register.</summary>
    Private Class CRecordingMouse
        Implements INSMouse
        Public ReadOnly Registered As New Dictionary(Of String, INSMouseCB)
        Public ReadOnly Removed As New List(Of String)
        Public Sub Busy() Implements INSMouse.Busy
        End Sub
        Public Sub Done() Implements INSMouse.Done
        End Sub
        Public Sub Reset() Implements INSMouse.Reset
        End Sub
        Public Sub HourGlass() Implements INSMouse.HourGlass
        End Sub
        Public Sub AddNotify(ByVal oMouseCB As INSMouseCB, ByVal sKey As String) Implements INSMouse.AddNotify
            Registered.Add(sKey, oMouseCB)
        End Sub
        Public Sub RemoveNotify(ByVal sKey As String) Implements INSMouse.RemoveNotify
            Removed.Add(sKey)
        End Sub
        Public Property DefaultMousePointer() As enuMousePointers Implements INSMouse.DefaultMousePointer
        Public Property MouseIcon() As Cursor Implements INSMouse.MouseIcon
        Public Property Pointer() As enuMousePointers Implements INSMouse.Pointer
        Public Property Dragging() As Boolean Implements INSMouse.Dragging
        Public Property DropSupported() As Boolean Implements INSMouse.DropSupported
        Public Property Locked() As Boolean Implements INSMouse.Locked
    End Class

    ''' <summary>
    ''' Each call makes a new folder under the temp path named with a GUID in "N" form (32 hex
    ''' digits, no hyphens), so no two runs share a log file.
    ''' </summary>
    Private Shared Function NewLogFolder() As String
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "dorbetor_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Return sDir
    End Function

    <Fact>
    Public Sub AnErrorInATopRoutineIsLoggedAndShownInABoxThatClosesItself()
        Dim sDir As String = NewLogFolder()
        ' The log goes to vt.log in the new folder; the test later reads it from sDir & "\" &
        ' "vt.log", so the path is joined with a backslash.
        InitError(sDir, "vt.log")
        ' SilentReport False lets LogError show the box, and gbAutoTesting True lets it close by
        ' itself; gbAutoTesting is set back in the Finally so later tests do not inherit it.
        modOTError.SilentReport = False
        modMain.gbAutoTesting = True
        Dim sSeen As String = Nothing
        ' The box is modal; a timer on this thread reads it while it is open.
        Dim oTimer As New Timer() With {.Interval = 200}
        ' A Tick-based Timer fires on this thread inside the modal box's message loop; the sSeen
        ' Is Nothing check keeps only the first text read.
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In Application.OpenForms
                                        If TypeOf oForm Is frmMsgBox AndAlso sSeen Is Nothing Then
                                            sSeen = oForm.Controls("lblMessage").Text
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        ' The stopwatch starts before the throw, so it measures how long LogError blocks while the
        ' box is open.
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        Try
            Throw New InvalidOperationException("no quotes for IBM")
        Catch ex As Exception
            ' Error number 13 and the message end up in the log as "Error 13: no quotes for IBM.",
            ' which the last assertion checks.
            LogError(ex, 13, "no quotes for IBM", True)
        Finally
            oTimer.Stop()
            modMain.gbAutoTesting = False
        End Try

        Assert.Equal("no quotes for IBM", sSeen)
        ' Under automated testing the box gives one second and then closes on its own.
        Assert.InRange(oWatch.Elapsed.TotalSeconds, 0.9, 10)
        ' By the time LogError returns, the box must be gone from Application.OpenForms.
        Assert.Empty(Application.OpenForms.OfType(Of frmMsgBox)())
        Assert.Contains("Error 13: no quotes for IBM.", File.ReadAllText(sDir & "\" & "vt.log"))
    End Sub

    <Fact>
    Public Sub NativeExceptionInfoFallsBackToFixedTextsWithoutTheNativeHelper()
        Dim sInfo As String = Nothing
        ' With IntPtr.Zero the call still returns True and fills sInfo with two fixed texts joined
        ' by CRLF.
        Assert.True(FilterNativeException(IntPtr.Zero, sInfo))
        Assert.Equal("Description N/A" & vbCrLf & "Call Stack N/A", sInfo)
    End Sub

    <Fact>
    Public Sub ABaseFormRegistersWithTheHostMouseFollowsItsPointerAndLeavesOnClose()
        Dim oMouse As New CRecordingMouse
        ' The shared goMouse is swapped for the recorder and restored in the Finally, so other
        ' tests keep the original host mouse.
        Dim oOld As INSMouse = modMain.goMouse
        modMain.goMouse = oMouse
        Try
            Using oForm As New frmBase
                oForm.Name = "frmChart"
                oForm.Show()
                ' DoEvents processes pending window messages, so the form's registration has
                ' happened before the recorder is checked.
                Application.DoEvents()
                ' Single fails unless exactly one key was registered; the key starts with the
                ' form's Name plus an underscore, so Name must be set before Show.
                Dim sKey As String = oMouse.Registered.Keys.Single()
                Assert.StartsWith("frmChart_", sKey)
                Assert.Same(oForm, oMouse.Registered(sKey))

                ' The host turns the pointer into an hourglass and back.
                oMouse.Registered(sKey).UpdatePointer(enuMousePointers.enuHourGlass)
                ' The host's hourglass pointer becomes WaitCursor on the form, and enuSizeWE
                ' becomes SizeWE.
                Assert.Equal(Cursors.WaitCursor, oForm.Cursor)
                oMouse.Registered(sKey).UpdatePointer(enuMousePointers.enuSizeWE)
                Assert.Equal(Cursors.SizeWE, oForm.Cursor)

                oForm.Close()
                ' Closing removes exactly the registered key, once, before Using disposes the
                ' form.
                Assert.Equal({sKey}, oMouse.Removed.ToArray())
            End Using
        Finally
            modMain.goMouse = oOld
        End Try
    End Sub

    <Fact>
    Public Sub TheDefaultCursorMapsBackToTheDefaultPointer()
        Assert.Equal(enuMousePointers.enuDefault, frmBase.ConvertCursorToMousePointer(Cursors.Default))
        Assert.Equal(enuMousePointers.enuCrossHair, frmBase.ConvertCursorToMousePointer(Cursors.Cross))
        ' Converting hourglass to a cursor and back gives enuHourGlass again.
        Assert.Equal(enuMousePointers.enuHourGlass, frmBase.ConvertCursorToMousePointer(frmBase.ConvertMousePointerToCursor(enuMousePointers.enuHourGlass)))
    End Sub

End Class
