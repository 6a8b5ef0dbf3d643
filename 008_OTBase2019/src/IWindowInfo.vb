' Declares a COM contract, fixed by its Guid, through which callers read a window's handle, bounds
' and scale extents, and move, refresh or close it.
Imports System.Runtime.InteropServices

<Guid("98438D14-3B43-4CA6-98DF-234E2FF63083")> _
Public Interface IWindowInfo
    ' properties for SDI Windows
    ReadOnly Property Handle() As Integer
    ReadOnly Property Left() As Integer
    ReadOnly Property Top() As Integer
    ReadOnly Property Width() As Integer
    ReadOnly Property Height() As Integer

    ReadOnly Property ScaleLeft() As Integer
    ReadOnly Property ScaleTop() As Integer
    ReadOnly Property ScaleWidth() As Integer
    ReadOnly Property ScaleHeight() As Integer

    ' methods
    Overloads Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, Optional ByVal nHeight As Integer = 0)
    Sub Refresh()
    Overloads Sub Close()

    Property WindowState() As Short
    Property WindowID() As Short

    ReadOnly Property IsFormClosed() As Boolean

End Interface
