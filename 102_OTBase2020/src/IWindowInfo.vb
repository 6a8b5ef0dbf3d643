' Defines what a window wrapper exposes: read-only position, size and scale values, MoveIt to set
' all four bounds in one call, Refresh and Close actions, and a flag that reports whether its form
' has closed.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "IWindowInfo"
<Guid("22C47B0A-A7C7-41D4-8F10-80F7553D3409")> Public Interface IWindowInfo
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
    ''' The arguments follow the same left, top, width, height order as the read-only properties
    ''' above.
    ''' </summary>
    Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
    Sub Refresh()
    Sub Close()

    Property WindowState() As Short
    Property WindowID() As Short
    ReadOnly Property IsFormClosed() As Boolean
End Interface
#End Region
