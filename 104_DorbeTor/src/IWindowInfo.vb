' Describes one window: its outer bounds, its inner scale area, moving, refreshing and closing it,
' its state, ID and native handle.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

<Guid("4AE74EFC-4D58-46E7-9CC6-60F75C8EA111")> Public Interface IWindowInfo
  ReadOnly Property Left() As Integer
  ReadOnly Property Top() As Integer
  ReadOnly Property Width() As Integer
  ReadOnly Property Height() As Integer

  ReadOnly Property ScaleLeft() As Integer
  ReadOnly Property ScaleTop() As Integer
  ReadOnly Property ScaleWidth() As Integer
  ReadOnly Property ScaleHeight() As Integer

  ''' <summary>
  ''' All four bounds are set in a single call.
  ''' </summary>
  Sub MoveIt(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)

  Sub Refresh()
  Sub Close()

  Property WindowState() As Short

  ''' <summary>
  ''' This is the Short ID that IVTMDIMain's form events carry to name the window.
  ''' </summary>
  Property WindowID() As Short
  ReadOnly Property IsFormClosed() As Boolean

  ReadOnly Property Handle() As Integer

End Interface
