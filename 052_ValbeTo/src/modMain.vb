' Runs the updater's main form only when at most one process carries the product executable name.
' Otherwise it picks another process of that name and brings its main window back to the front
' instead of opening a second form. The other constants hold INI section names, item names and a
' relative path.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Module modMain

    Friend Const PROJECT_NAME = "Client Updater"
    Friend Const PRODUCT_EXE = "ValbeTo"
    Friend Const INI_SECTION_VERSION = "Version"
    Friend Const WEB_INI = "\Database\MSWeb.INI"
    Friend Const INI_SECTION_URLS = "CysaTro_URLs"

    Friend Const INI_ITEM_VERSION = "Current"
    Friend Const INI_ITEM_RELEASE = "Release"
    Friend Const INI_ITEM_BUILD_NUMBER = "BuildNumber"

    Private Const SW_SHOW = 5 'Activates the window and displays it in its current size and position.
    Private Const SW_RESTORE = 9

    <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")> _
    Private Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
    End Function

    Private Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hwnd As IntPtr) As Long

    <STAThread()> _
    Friend Sub Main()

        Dim processes() As Process = Process.GetProcessesByName(modMain.PRODUCT_EXE)

        ' This process is in the list when it runs under that name, so a length of 1 means no
        ' other copy. With two, the other one is activated.
        If processes.Length <= 1 Then
            Application.Run(New frmMain)
        Else

            Dim currentId As Integer = Process.GetCurrentProcess().Id
            ' Matching by Id skips the current process and returns the first other match.
            Dim running As Process = Array.Find(processes, Function(p) p.Id <> currentId)

            'Move window to front
            ShowWindowAsync(running.MainWindowHandle, SW_RESTORE)
            ' Restoring first brings a minimized window back before it is shown.
            ShowWindowAsync(running.MainWindowHandle, SW_SHOW)

            'Bring window to front
            SetForegroundWindow(running.MainWindowHandle)
        End If

    End Sub

End Module
