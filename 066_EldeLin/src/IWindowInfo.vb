' Describes a window by its handle, its outer position and size, and a separate scale rectangle.
' It lets callers move, refresh or close the window and read or set its state and ID.
Imports System.Runtime.InteropServices

<Guid("5D175548-03E3-4020-BD87-72FA0073D0C3")> _
Public Interface IWindowInfo
    ReadOnly Property Handle() As Integer
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer
    ReadOnly Property ScaleLeft() As Integer
    ReadOnly Property ScaleTop() As Integer
    ReadOnly Property ScaleWidth() As Integer
    ReadOnly Property ScaleHeight() As Integer
    ''' <summary>
    ''' MoveIt takes the same four values that Left, Top, Width and Height report.
    ''' </summary>
    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()
    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean
End Interface
