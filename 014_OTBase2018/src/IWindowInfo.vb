' Sets a GUID-tagged contract for a window: its handle, outer and scale bounds, a state and ID, a
' closed flag, and calls to move, refresh and close it.
#Region " Imports"

Imports System.Runtime.InteropServices

#End Region

<Guid("25A0DB6C-F2B8-4A67-BAE5-8247A414CAB4")> _
Public Interface IWindowInfo

#Region " Methods"

    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()

#End Region

#Region " Properties"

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
    ''' WindowState and WindowID are the only settable properties; every other property here is
    ''' read-only.
    ''' </summary>
    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean

#End Region

End Interface
