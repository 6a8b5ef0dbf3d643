' Extends the Windows Forms list view so that header and scroll activity, which the base control
' does not expose as events, reaches callers as .NET events. WndProc lets the base control process
' every message first, then inspects scroll and notification messages, reading the header
' notification data from the message's lParam through the private NMHDR and NMHEADER structures.
' Each recognised notification builds an event-args object and raises the matching event through
' an overridable On method. For the cancellable ones it writes a nonzero result back into the
' message when a handler set Cancel. IsScrollbarVisible is separate from this path and queries the
' window style directly.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

<GuidAttribute("E3E8B969-ADD9-4304-9193-4D10451BAD5F")> Public Class ctlNSListViewExtended
   Inherits ListView

   ''' <summary>
   ''' Resize and drag events carry ColumnSizeEventArgs, which derives from CancelEventArgs; a
   ''' handler that sets Cancel makes WndProc return a nonzero result to the header.
   ''' </summary>
   Public Event ColumnResizeBegin As ColumnSizeEventHandler
   Public Event ColumnResizing As ColumnSizeEventHandler
   Public Event ColumnResized As ColumnSizeEventHandler
   Public Event ColumnDragging As ColumnSizeEventHandler
   Public Event ColumnDragged As ColumnSizeEventHandler
   ''' <summary>
   ''' The two double-click events only inform: WndProc raises them but never reads anything back
   ''' from their arguments.
   ''' </summary>
   Public Event ColumnDoubleClick As ColumnClickEventHandler
   Public Event DividerDoubleClick As ColumnClickEventHandler
   Public Event ScrollClick As ScrollbarEventHandler

   ''' <summary>
   ''' Reads a window's long value; used here only with GWL_STYLE to fetch the style bits.
   ''' </summary>
   Private Declare Function GetWindowLong Lib "user32" _
       Alias "GetWindowLongA" (ByVal hwnd As IntPtr, _
                               ByVal nIndex As Int32) As Long


   ''' <summary>
   ''' Written to Message.Result to report a cancelled header action; a nonzero result is how the
   ''' header control is told to prevent the action, for notifications that honour it.
   ''' </summary>
   Private Shared pTRUE As IntPtr = 1

   Private Const HDN_FIRST As Integer = -300
   Private Const HDN_BEGINDRAG As Integer = -310
   Private Const HDN_ENDDRAG As Integer = -311

   ''' <summary>
   ''' Header notifications that carry text come in an ANSI (A) and a wide (W) form, and WndProc
   ''' accepts both where both are listed.
   ''' </summary>
   Private Const HDN_BEGINTRACKA As Integer = -306
   Private Const HDN_BEGINTRACKW As Integer = -326
   Private Const HDN_ENDTRACKA As Integer = -307
   Private Const HDN_ENDTRACKW As Integer = -327

   Private Const HDN_DIVIDERDBLCLICKA As Integer = -305
   Private Const HDN_DIVIDERDBLCLICKW As Integer = -325

   Private Const HDN_ITEMCHANGING As Integer = -320

   Private Const HDN_ITEMDBLCLICKA As Integer = -303
   Private Const HDN_ITEMDBLCLICKW As Integer = -323


   Private Const GWL_STYLE As Integer = (-16)
   Private Const WS_HSCROLL As Integer = &H100000
   Private Const WS_VSCROLL As Integer = &H200000


   Private Const WM_USER As Int32 = &H400
   Private Const WM_NOTIFY As Int32 = &H4E
   Private Const WM_HSCROLL As Int32 = &H114
   Private Const WM_VSCROLL As Int32 = &H115
   Private Const OCM_BASE As Int32 = &H2000

   ''' <summary>
   ''' Reflected notification: &amp;H2000 + &amp;H4E = &amp;H204E, the code a notification carries
   ''' when the parent sends it back to the control that raised it; WndProc treats it the same as a
   ''' direct WM_NOTIFY.
   ''' </summary>
   Private Const OCM_NOTIFY As Int32 = OCM_BASE + WM_NOTIFY

   ''' <summary>
   ''' Each On method only raises its event, so a subclass can override it to inspect or change the
   ''' arguments before raising, or to suppress the event.
   ''' </summary>
   Protected Overridable Sub OnColumnResizeBegin(ByVal e As ColumnSizeEventArgs)
       RaiseEvent ColumnResizeBegin(Me, e)
   End Sub

   Protected Overridable Sub OnColumnResizing(ByVal e As ColumnSizeEventArgs)
       RaiseEvent ColumnResizing(Me, e)
   End Sub

   Protected Overridable Sub OnColumnResized(ByVal e As ColumnSizeEventArgs)
       RaiseEvent ColumnResized(Me, e)
   End Sub

   Protected Overridable Sub OnColumnDragging(ByVal e As ColumnSizeEventArgs)
       RaiseEvent ColumnDragging(Me, e)
   End Sub

   Protected Overridable Sub OnColumnDragged(ByVal e As ColumnSizeEventArgs)
       RaiseEvent ColumnDragged(Me, e)
   End Sub

   Protected Overridable Sub OnColumnDoubleClick(ByVal e As ColumnClickEventArgs)
       RaiseEvent ColumnDoubleClick(Me, e)
   End Sub

   Protected Overridable Sub OnDividerDoubleClick(ByVal e As ColumnClickEventArgs)
       RaiseEvent DividerDoubleClick(Me, e)
   End Sub

   Protected Overridable Sub OnScroll(ByVal e As ScrollbarEventArgs)
       RaiseEvent ScrollClick(Me, e)
   End Sub

   ''' <summary>
   ''' The base control handles the message first, so default list view behaviour and any result it
   ''' stores happen before the events; a later Result assignment replaces that stored result.
   ''' </summary>
   Protected Overrides Sub WndProc(ByRef oMessage As Message)
       Try
           MyBase.WndProc(oMessage)
       Catch
           Return
       End Try

       Select Case oMessage.Msg
           ' Raised once the base has handled the scroll message; the args carry only the
           ' direction, not the scroll code or position.
           Case WM_HSCROLL
               OnScroll(New ScrollbarEventArgs(ScrollDirection.Horizontal))

           Case WM_VSCROLL
               OnScroll(New ScrollbarEventArgs(ScrollDirection.Vertical))

           Case OCM_NOTIFY, WM_NOTIFY
               ' Only the common header is read first to get the notification code; the larger
               ' NMHEADER is marshalled only for the header codes below, and any other code falls
               ' through untouched.
               Dim hdr As NMHDR = NMHDR.GetNotificationHeader(oMessage)

               Select Case hdr.code
                   Case HDN_BEGINTRACKA, HDN_BEGINTRACKW
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       ' iItem is the zero-based column index and iButton the native mouse button
                       ' code, which ColumnSizeEventArgs maps to a MouseButtons value.
                       Dim col_args As New ColumnSizeEventArgs(hdr_hdr.iItem, hdr_hdr.iButton)
                       OnColumnResizeBegin(col_args)

                       ' Cancel starts as False, so the base's result is only overwritten when a
                       ' handler asks for cancellation.
                       If col_args.Cancel Then
                           oMessage.Result = pTRUE
                       End If

                   ' Raised for each item-changing notification, giving handlers a chance to veto
                   ' the change before it is applied.
                   Case HDN_ITEMCHANGING
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       Dim col_args As New ColumnSizeEventArgs(hdr_hdr.iItem, hdr_hdr.iButton)
                       OnColumnResizing(col_args)

                       If col_args.Cancel Then
                           oMessage.Result = pTRUE
                       End If

                   Case HDN_ENDTRACKA, HDN_ENDTRACKW
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       Dim col_args As New ColumnSizeEventArgs(hdr_hdr.iItem, hdr_hdr.iButton)
                       OnColumnResized(col_args)

                       If col_args.Cancel Then
                           oMessage.Result = pTRUE
                       End If

                   ' Column reordering by dragging the header; cancelling at either the begin or
                   ' the end notification writes the same nonzero result.
                   Case HDN_BEGINDRAG
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       Dim col_args As New ColumnSizeEventArgs(hdr_hdr.iItem, hdr_hdr.iButton)
                       OnColumnDragging(col_args)

                       If col_args.Cancel Then
                           oMessage.Result = pTRUE
                       End If

                   Case HDN_ENDDRAG
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       Dim col_args As New ColumnSizeEventArgs(hdr_hdr.iItem, hdr_hdr.iButton)
                       OnColumnDragged(col_args)

                       If col_args.Cancel Then
                           oMessage.Result = pTRUE
                       End If

                   Case HDN_ITEMDBLCLICKA, HDN_ITEMDBLCLICKW
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       ' Only the column index is passed on; ColumnClickEventArgs has no cancel
                       ' flag, so the message result is left as the base set it.
                       Dim col_args As New ColumnClickEventArgs(hdr_hdr.iItem)
                       OnColumnDoubleClick(col_args)

                   ' Double-click on the divider to the right of a header item; iItem names the
                   ' column whose divider was clicked.
                   Case HDN_DIVIDERDBLCLICKA, HDN_DIVIDERDBLCLICKW
                       Dim hdr_hdr As NMHEADER = NMHEADER.GetNotificationHeader(oMessage)
                       Dim col_args As New ColumnClickEventArgs(hdr_hdr.iItem)
                       OnDividerDoubleClick(col_args)

               End Select
       End Select
   End Sub

   ''' <summary>
   ''' Mirrors the start of the native notification header (sender window, sender id, notification
   ''' code, in that order) so GetLParam can copy it from the pointer in lParam.
   ''' </summary>
   Private Structure NMHDR
       Public hwndFrom As IntPtr
       Public idFrom As IntPtr
       Public code As Integer

       Public Shared Function GetNotificationHeader(ByVal m As Message) As NMHDR
           ' For any other message lParam is not a notification pointer, so a zeroed structure is
           ' returned instead of reading memory; its code of 0 matches none of the cases in
           ' WndProc.
           If OCM_NOTIFY <> m.Msg AndAlso _
               WM_NOTIFY <> m.Msg Then
               Return Nothing
           End If

           Return DirectCast(m.GetLParam(GetType(NMHDR)), NMHDR)
       End Function
   End Structure

   ''' <summary>
   ''' Starts with the same three fields as NMHDR and continues with the item index and button, so
   ''' the same lParam pointer can be read either way.
   ''' </summary>
   Private Structure NMHEADER
       Public hwndFrom As IntPtr
       Public idFrom As IntPtr
       Public code As Integer
       Public iItem As Integer
       Public iButton As Integer

       Public Shared Function GetNotificationHeader(ByVal m As Message) As NMHEADER
           If OCM_NOTIFY <> m.Msg AndAlso _
               WM_NOTIFY <> m.Msg Then
               Return Nothing
           End If

           Return DirectCast(m.GetLParam(GetType(NMHEADER)), NMHEADER)
       End Function
   End Structure

   ''' <summary>
   ''' Tests the window's style bits rather than the control's scrolling properties. Example: asking
   ''' for the vertical bar selects &amp;H200000; a style of &amp;H50200000 And &amp;H200000 gives
   ''' &amp;H200000, equal to the mask, so the result is True.
   ''' </summary>
   Public Function IsScrollbarVisible(ByVal bVertical As Boolean) As Boolean
       Dim lStyle As Long
       Dim lState As Integer

       lState = IIf(bVertical, WS_VSCROLL, WS_HSCROLL)

       lStyle = GetWindowLong(Me.Handle, GWL_STYLE)

       Return ((lStyle And lState) = lState)
   End Function

End Class

Public Class ColumnSizeEventArgs
   Inherits System.ComponentModel.CancelEventArgs
   Private mnColumnIndex As Integer
   Private moButton As MouseButtons

   ''' <summary>
   ''' button is the native button code: 0 becomes Left, 1 Right, 2 Middle, and any other value
   ''' None. Example: a drag with iButton = 1 gives Button = MouseButtons.Right.
   ''' </summary>
   Public Sub New(ByVal index As Integer, ByVal button As Integer)
       mnColumnIndex = index

       Select Case button
           Case 0
               moButton = MouseButtons.Left
           Case 1
               moButton = MouseButtons.Right
           Case 2
               moButton = MouseButtons.Middle
           Case Else
               moButton = MouseButtons.None
       End Select
   End Sub

   Public ReadOnly Property Column() As Integer
       Get
           Return mnColumnIndex
       End Get
   End Property

   Public ReadOnly Property Button() As MouseButtons
       Get
           Return moButton
       End Get
   End Property
End Class
''' <summary>
''' Carries only which scroll bar produced the message; the setter is public, so a handler can
''' change the value that later handlers of the same event see.
''' </summary>
Public Class ScrollbarEventArgs
   Private m_Direction As ScrollDirection

   Public Sub New(ByVal Direction As ScrollDirection)
       Me.Direction = Direction
   End Sub

   Public Property Direction() As ScrollDirection
       Get
           Return Me.m_Direction
       End Get
       Set(ByVal Value As ScrollDirection)
           Me.m_Direction = Value
       End Set
   End Property
End Class
