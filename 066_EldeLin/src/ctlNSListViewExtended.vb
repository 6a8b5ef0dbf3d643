' Extends the list view so that column-header and scrollbar activity arrives as events. WndProc
' lets the base control process each message first. It then checks scroll messages and header
' notifications, whether sent directly or reflected back, reads the notification data through the
' two private structures, and raises the matching event through an overridable On method. For the
' resize and drag notifications a handler may set Cancel, and WndProc reports that back by setting
' the message result to 1. IsScrollbarVisible reads the window style bits on its own and shares no
' state with the event path.
Imports System.Windows.Forms

<System.Runtime.InteropServices.Guid("EF4B150C-BB69-455C-8ABF-C37E4E3B85A6"), _
  System.Security.SecuritySafeCritical(), _
  System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
   Public Class ctlNSListViewExtended
   Inherits System.Windows.Forms.ListView

   ''' <summary>
   ''' Header notification codes count down from HDN_FIRST; for example HDN_BEGINTRACKW is -300 - 26
   ''' = -326. Both the A and W variants are listed, so either character-set form of a notification
   ''' is recognized.
   ''' </summary>
   Private Const HDN_FIRST As Integer = -300
   Private Const HDN_BEGINDRAG As Integer = HDN_FIRST - 10
   Private Const HDN_ENDDRAG As Integer = HDN_FIRST - 11
   Private Const HDN_BEGINTRACKA As Integer = HDN_FIRST - 6
   Private Const HDN_BEGINTRACKW As Integer = HDN_FIRST - 26
   Private Const HDN_ENDTRACKA As Integer = HDN_FIRST - 7
   Private Const HDN_ENDTRACKW As Integer = HDN_FIRST - 27
   Private Const HDN_DIVIDERDBLCLICKA As Integer = HDN_FIRST - 5
   Private Const HDN_DIVIDERDBLCLICKW As Integer = HDN_FIRST - 25
   Private Const HDN_ITEMCHANGING As Integer = HDN_FIRST - 20
   Private Const HDN_ITEMDBLCLICKA As Integer = HDN_FIRST - 3
   Private Const HDN_ITEMDBLCLICKW As Integer = HDN_FIRST - 23

   Private Const GWL_STYLE As Integer = -16
   Private Const WS_HSCROLL As Integer = &H100000
   Private Const WS_VSCROLL As Integer = &H200000
   Private Const WM_USER As Integer = &H400
   Private Const WM_NOTIFY As Integer = &H4E
   Private Const WM_HSCROLL As Integer = &H114
   Private Const WM_VSCROLL As Integer = &H115
   Private Const OCM_BASE As Integer = &H2000
   ''' <summary>
   ''' OCM_NOTIFY is &amp;H2000 + &amp;H4E = &amp;H204E. That is the form a notification sent to the
   ''' parent takes when it is reflected back to the control, so WndProc accepts both forms.
   ''' </summary>
   Private Const OCM_NOTIFY As Integer = OCM_BASE + WM_NOTIFY

   ''' <summary>
   ''' Shared value 1, written to the message result when a handler cancels.
   ''' </summary>
   Private Shared pTRUE As New IntPtr(1)

   Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As IntPtr, ByVal nIndex As Integer) As Long

   Private Structure NMHDR
      Public hwndFrom As IntPtr
      Public idFrom As IntPtr
      Public code As Integer
      ''' <summary>
      ''' Reads only the common header. For any message other than a notify it returns a zeroed
      ''' structure, whose code 0 matches none of the HDN cases.
      ''' </summary>
      Public Shared Function GetNotificationHeader(ByVal m As System.Windows.Forms.Message) As NMHDR
         If OCM_NOTIFY = m.Msg OrElse WM_NOTIFY = m.Msg Then
            Return CType(m.GetLParam(GetType(NMHDR)), NMHDR)
         Else
            Return New NMHDR
         End If
      End Function
   End Structure

   ''' <summary>
   ''' Has the same leading fields as NMHDR, followed by the header item index and the mouse button,
   ''' so the same lParam can be read either way.
   ''' </summary>
   Private Structure NMHEADER
      Public hwndFrom As IntPtr
      Public idFrom As IntPtr
      Public code As Integer
      Public iItem As Integer
      Public iButton As Integer
      Public Shared Function GetNotificationHeader(ByVal m As System.Windows.Forms.Message) As NMHEADER
         If OCM_NOTIFY = m.Msg OrElse WM_NOTIFY = m.Msg Then
            Return CType(m.GetLParam(GetType(NMHEADER)), NMHEADER)
         Else
            Return New NMHEADER
         End If
      End Function
   End Structure

   ''' <summary>
   ''' Resize and drag events carry ColumnSizeEventArgs, whose Cancel a handler can set; the two
   ''' double-click events cannot be cancelled.
   ''' </summary>
   Public Event ColumnResizeBegin As ColumnSizeEventHandler
   Public Event ColumnResizing As ColumnSizeEventHandler
   Public Event ColumnResized As ColumnSizeEventHandler
   Public Event ColumnDragging As ColumnSizeEventHandler
   Public Event ColumnDragged As ColumnSizeEventHandler
   Public Event ColumnDoubleClick As System.Windows.Forms.ColumnClickEventHandler
   Public Event DividerDoubleClick As System.Windows.Forms.ColumnClickEventHandler
   Public Event ScrollClick As ScrollbarEventHandler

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
      RaiseEvent ColumnDoubleClick(CObj(Me), e)
   End Sub

   Protected Overridable Sub OnDividerDoubleClick(ByVal e As ColumnClickEventArgs)
      RaiseEvent DividerDoubleClick(CObj(Me), e)
   End Sub

   ''' <summary>
   ''' Raised for every horizontal or vertical scroll message, not only for clicks, and carries only
   ''' the direction.
   ''' </summary>
   Protected Overridable Sub OnScroll(ByVal e As ScrollbarEventArgs)
      RaiseEvent ScrollClick(Me, e)
   End Sub

   ''' <summary>
   ''' The base list view handles the message first, so every event below is raised after its
   ''' default processing. If that processing throws, the exception propagates and no event is raised.
   ''' </summary>
   Protected Overrides Sub WndProc(ByRef oMessage As System.Windows.Forms.Message)
      Try
         MyBase.WndProc(oMessage)
      Catch
         Throw
      End Try

      ' Scroll events are raised after the default scroll handling of the base list view has
      ' finished.
      Select Case oMessage.Msg
         Case WM_HSCROLL
            OnScroll(New ScrollbarEventArgs(ScrollDirection.Horizontal))
         Case WM_VSCROLL
            OnScroll(New ScrollbarEventArgs(ScrollDirection.Vertical))

         Case WM_NOTIFY, OCM_NOTIFY
            ' The short header is read first to find the code; each case then rereads the same
            ' lParam as NMHEADER to get the item and button.
            With NMHDR.GetNotificationHeader(oMessage)
               Select Case .code
                  Case HDN_BEGINTRACKA, HDN_BEGINTRACKW
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eSizeEvent As New ColumnSizeEventArgs(.iItem, .iButton)

                        OnColumnResizeBegin(eSizeEvent)

                        ' Setting Result here overwrites whatever the base processing already
                        ' returned for the notification.
                        If eSizeEvent.Cancel Then
                           oMessage.Result = pTRUE
                        End If
                     End With
                  ' HDN_ITEMCHANGING is not specific to width, so ColumnResizing fires for any
                  ' change to a header item.
                  Case HDN_ITEMCHANGING
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eSizeEvent As New ColumnSizeEventArgs(.iItem, .iButton)

                        OnColumnResizing(eSizeEvent)

                        If eSizeEvent.Cancel Then
                           oMessage.Result = pTRUE
                        End If
                     End With
                  Case HDN_ENDTRACKA, HDN_ENDTRACKW
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eSizeEvent As New ColumnSizeEventArgs(.iItem, .iButton)

                        OnColumnResized(eSizeEvent)

                        If eSizeEvent.Cancel Then
                           oMessage.Result = pTRUE
                        End If
                     End With
                  Case HDN_BEGINDRAG
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eSizeEvent As New ColumnSizeEventArgs(.iItem, .iButton)

                        OnColumnDragging(eSizeEvent)

                        If eSizeEvent.Cancel Then
                           oMessage.Result = pTRUE
                        End If
                     End With
                  Case HDN_ENDDRAG
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eSizeEvent As New ColumnSizeEventArgs(.iItem, .iButton)

                        OnColumnDragged(eSizeEvent)

                        If eSizeEvent.Cancel Then
                           oMessage.Result = pTRUE
                        End If
                     End With
                  ' The double-click cases raise plain ColumnClickEventArgs with the item index;
                  ' they offer no cancel and leave the result untouched.
                  Case HDN_DIVIDERDBLCLICKA, HDN_DIVIDERDBLCLICKW
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eClickEvent As New ColumnClickEventArgs(.iItem)
                        OnDividerDoubleClick(eClickEvent)
                     End With
                  Case HDN_ITEMDBLCLICKA, HDN_ITEMDBLCLICKW
                     With NMHEADER.GetNotificationHeader(oMessage)
                        Dim eClickEvent As New ColumnClickEventArgs(.iItem)
                        OnColumnDoubleClick(eClickEvent)
                     End With
               End Select
            End With
      End Select
   End Sub

   Public Function IsScrollbarVisible(ByVal bVertical As Boolean) As Boolean
      ' IIf returns Object, which is converted back to Integer here. For example, with bVertical
      ' True the flag is &H200000, and the result is True only when that bit is set in the style.
      Dim nSBFlag As Integer = IIf(bVertical, WS_VSCROLL, WS_HSCROLL)

      Return (GetWindowLong(Me.Handle, GWL_STYLE) And nSBFlag) = nSBFlag
   End Function
End Class
''' <summary>
''' Event data for the header resize and drag notifications: a CancelEventArgs, so Cancel starts
''' False, plus the column index and the mouse button.
''' </summary>
Public Class ColumnSizeEventArgs
   Inherits System.ComponentModel.CancelEventArgs

   Private mnColumnIndex As Integer
   Private moButton As MouseButtons

   Public Sub New(ByVal index As Integer, ByVal button As Integer)
      mnColumnIndex = index
      ' Maps the header's button number: 0 to Left, 1 to Right, 2 to Middle, and any other value,
      ' such as 3 or -1, to None.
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
''' Carries only the scroll direction and does not derive from EventArgs.
''' </summary>
Public Class ScrollbarEventArgs

   Public Sub New(ByVal Direction As ScrollDirection)
      Me.Direction = Direction
   End Sub
   Private m_Direction As ScrollDirection
   Public Property Direction() As ScrollDirection
      Get
         Return m_Direction
      End Get
      Set(ByVal Value As ScrollDirection)
         m_Direction = Value
      End Set
   End Property
End Class
