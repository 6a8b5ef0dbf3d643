' The tests drive the engine's tray window, its self-closing message dialog and its COM+ class
' with reflection. Member reads non-public properties such as menu items and controls. SendMessage
' hands a built Message straight to the protected WndProc, so it is handled at once rather than
' queued. Parallel runs are turned off for the assembly because the tests share
' Application.OpenForms. The CStoreEngine test also finds its message box there by title while the
' box is opened from another thread.
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tray window, the self-closing message dialog and the COM+ class, driven as the program's
''' Sub Main, menu and callers drive them.
''' </summary>
Public Class EngineTests

    Private Shared Function Member(ByVal o As Object, ByVal sName As String) As Object
        ' Only properties are looked up; a name with no such property makes GetProperty return
        ' Nothing, and the GetValue call then throws.
        Return o.GetType().GetProperty(sName, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).GetValue(o, Nothing)
    End Function

    Private Shared Sub SendMessage(ByVal oForm As Form, ByVal nMsg As Integer, ByVal nWParam As Integer)
        ' Reading Handle creates the window handle when the form does not have one yet.
        Dim m As Message = Message.Create(oForm.Handle, nMsg, New IntPtr(nWParam), IntPtr.Zero)
        GetType(frmStatus).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(oForm, New Object() {m})
    End Sub

    <Fact>
    Public Sub StatusWindowHidesOnCloseShowsFromTheMenuAndExits()
        Dim oForm As New frmStatus()
        oForm.Show()
        Application.DoEvents()
        Assert.Equal("OSDataStoreEngine", oForm.Text)
        Dim oIcon As NotifyIcon = CType(Member(oForm, "NotifyIcon"), NotifyIcon)
        Assert.Equal("OSDataStoreEngine", oIcon.Text)
        ' Same checks that the icon's menu is the form's own instance, not an equal copy.
        Assert.Same(Member(oForm, "ContextMenuPopup"), oIcon.ContextMenu)

        ' Close leaves the form alive and hidden, so the menu can show it again.
        oForm.Close()
        Assert.False(oForm.IsDisposed)
        Assert.False(oForm.Visible)
        Dim mnuShow As MenuItem = CType(Member(oForm, "mnuShow"), MenuItem)
        Assert.Equal("Show", mnuShow.Text)

        mnuShow.PerformClick()
        Assert.True(oForm.Visible)
        Assert.Equal("Hide", mnuShow.Text)

        CType(Member(oForm, "mnuExit"), MenuItem).PerformClick()
        Assert.True(oForm.IsDisposed)
    End Sub

    <Fact>
    Public Sub EndSessionClosesTheEngineOnlyWhenTheSessionEnds()
        Dim oForm As New frmStatus()
        oForm.Show()
        ' &H16 is WM_ENDSESSION; a wParam of 0 means the session is not ending, and a nonzero
        ' wParam means it is.
        SendMessage(oForm, &H16, 0)
        Assert.False(oForm.IsDisposed)
        SendMessage(oForm, &H16, 1)
        Assert.True(oForm.IsDisposed)
    End Sub

    <Fact>
    Public Sub MessageDialogShowsTheCaptionAndClosesItselfAfterTheTimeout()
        Dim oType As Type = GetType(frmStatus).Assembly.GetType("OSDataStoreEngine.frmMsgBox")
        ' Passing True lets Activator use a non-public constructor.
        Dim oDialog As Form = CType(Activator.CreateInstance(oType, True), Form)
        Dim oWatch As Stopwatch = Stopwatch.StartNew()
        ' The call returns only after the dialog has closed itself, so the elapsed time must be at
        ' least the 1-second timeout, and the dialog is no longer visible afterwards.
        oType.GetMethod("Activate_Form").Invoke(oDialog, New Object() {"Engine", "Data store started", 1S})
        oWatch.Stop()
        Assert.Equal("Engine", oDialog.Text)
        Assert.Equal("Data store started", CType(Member(oDialog, "lblMessage"), Label).Text)
        Assert.False(oDialog.Visible)
        Assert.InRange(oWatch.Elapsed.TotalSeconds, 1.0, 10.0)
    End Sub

    <Fact>
    Public Sub StoreEngineTestOpensAMessageBoxAndDisposesWithoutAChannel()
        Dim oEngine As New CStoreEngine()
        oEngine.Initialize()
        oEngine.Test()
        Dim oBox As Form = Nothing
        ' At most 100 tries 50 ms apart, about five seconds, for the box to appear.
        For i As Integer = 1 To 100
            ' The message box the pool thread opens, titled with the program's name.
            oBox = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not TypeOf f Is frmStatus AndAlso f.Text = "OSDataStoreEngine")
            If oBox IsNot Nothing Then Exit For
            Thread.Sleep(50)
        Next
        Assert.NotNull(oBox)
        ' Invoke runs Close on the thread that owns the box.
        oBox.Invoke(New Action(AddressOf oBox.Close))
        oEngine.Dispose1()
    End Sub

End Class
