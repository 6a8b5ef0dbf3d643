' Declares a COM-visible view of one window: its handle, outer position and size, a separate scale
' rectangle, its state and ID, and calls to move, refresh and close it.
Imports System.Runtime.InteropServices

<Guid("7E85B553-2D50-4445-BD72-2292AC23CF5E")> Public Interface IWindowInfo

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
