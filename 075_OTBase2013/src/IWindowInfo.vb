' Declares a window's handle, its outer position and size, its inner scale area and its window
' state and ID. It also offers calls to move, refresh and close the window, and a flag that
' reports whether its form has already closed.
Imports System.Runtime.InteropServices

''' <exclude />
<Guid("1384533D-6F5D-4EE9-A59C-64956634D293")> _
Public interface IWindowInfo
    ReadOnly Property Handle() As Integer
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer
    ReadOnly Property ScaleLeft() As Integer
    ReadOnly Property ScaleTop() As Integer
    ReadOnly Property ScaleWidth() As Integer
    ReadOnly Property ScaleHeight() As Integer

    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()

    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean
End Interface
