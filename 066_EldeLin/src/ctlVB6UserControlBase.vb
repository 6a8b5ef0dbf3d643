' Makes a container manage its own tab order and focus cues when it is placed inside a native
' parent window. Initialize gathers every tab-stop control and every radio button from the whole
' child tree into maoControls and sorts them by TabIndex through the class's own Compare. It then
' attaches Paint and GotFocus handlers that draw a focus rectangle on focused buttons, check boxes
' and radio buttons, reparents the container into the given window handle if one is passed, and
' shows it. ProcessKeyPreview sends Tab, and any key pressed on those three control types, through
' the base dialog-key processing before normal key handling.
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections
Imports System.ComponentModel

<System.Runtime.InteropServices.Guid("932A03EE-31DB-4208-96D3-760DDAE35008"), _
  System.Security.SecuritySafeCritical(), _
  System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
   Public Class ctlVB6UserControlBase
   Implements System.Collections.IComparer

#Region "clsVB6UserControl"
   ' Private variables.
   Private maoControls(-1) As Control

   Private Const GWL_EXSTYLE As Integer = -20
   Private Const GWL_ID As Integer = -12
   Private Const GWL_HWNDPARENT As Integer = -8

   Private Const WS_EX_CONTROLPARENT As Integer = &H10000

   Private Const WM_NEXTDLGCTL As Integer = &H28
   Private Const WM_KEYDOWN As Integer = &H100
   Private Const WM_KEYUP As Integer = &H101
   Private Const WM_CHAR As Integer = &H102


   Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
   Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
   Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer


   Public Sub New()
      MyBase.New()

      'This call is required by the Windows Form Designer.
      InitializeComponent()

      'Add any initialization after the InitializeComponent() call
   End Sub

   Public Overloads Property Visible() As Boolean
      Get
         Return MyBase.Visible
      End Get
      Set(ByVal Value As Boolean)
         MyBase.Visible = Value
      End Set
   End Property

   ''' <summary>
   ''' The list is not cleared first, so each call appends to what earlier calls collected and
   ''' attaches the handlers again. A zero handle skips reparenting, and the control keeps its
   ''' current parent.
   ''' </summary>
   Public Sub Initialize(ByVal nWndParent As IntPtr)
      AddTabControls(Me.Controls)

      Dim oCtl As Control
      For Each oCtl In Me.Controls
         AddControls(oCtl)
      Next

      ' Sorting uses TabIndex alone, so controls from different nested containers interleave by
      ' their own TabIndex values. Ties have no guaranteed order because Array.Sort is not stable.
      Array.Sort(maoControls, Me)

      Dim i As Integer
      For i = 0 To maoControls.Length - 1
         AddHandler maoControls(i).Paint, AddressOf PaintEvent
         AddHandler maoControls(i).GotFocus, AddressOf GotFocusEvent
      Next

      If Not (nWndParent = System.IntPtr.Zero) Then
         SetParent(Me.Handle, nWndParent)
      End If

      Me.Show()
   End Sub

   Public Sub SetPosition(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
      Me.Location = New System.Drawing.Point(nLeft, nTop)
      Me.Size = New System.Drawing.Size(nWidth, nHeight)
   End Sub

   Public Overloads Sub Dispose()
      Me.Hide()
      MyBase.Dispose()
   End Sub

   Public Sub SetFocus()
      Me.Focus()
   End Sub

   Private Sub SetParent(ByVal nWndChild As IntPtr, ByVal nWndParent As IntPtr)
      SetParentAPI(nWndChild.ToInt32(), nWndParent.ToInt32())
   End Sub
   Private Declare Function SetParentAPI Lib "user32" Alias "SetParent" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

   ''' <summary>
   ''' True for Button, CheckBox and RadioButton and any types derived from them; for Nothing every
   ''' TypeOf test is False.
   ''' </summary>
   Private Function IsControlTabHandled(ByVal oCtl As Control) As Boolean
      IsControlTabHandled = TypeOf oCtl Is Windows.Forms.Button Or _
                            TypeOf oCtl Is Windows.Forms.CheckBox Or _
                            TypeOf oCtl Is Windows.Forms.RadioButton
   End Function

   ''' <summary>
   ''' A Button yields a rectangle inset by 3 pixels, so a 75 x 23 button gives (3, 3, 69, 17).
   ''' Check boxes and radio buttons take their own overloads below. Other types return False and
   ''' nothing is drawn. PaintEvent passes a Control, so its calls bind to this overload.
   ''' </summary>
   Private Function GetFocusRect(ByVal oCtl As Control, ByVal oGraph As Graphics, ByRef tRect As Rectangle) As Boolean
      ' Button is a special case.
      If TypeOf oCtl Is System.Windows.Forms.Button Then
         tRect = New Rectangle(3, 3, oCtl.Width - 6, oCtl.Height - 6)
         GetFocusRect = True
         Return GetFocusRect
      ElseIf TypeOf oCtl Is Windows.Forms.CheckBox Then
         GetFocusRect(CType(oCtl, Windows.Forms.CheckBox), oGraph, tRect)
         Return True
      ElseIf TypeOf oCtl Is Windows.Forms.RadioButton Then
         GetFocusRect(CType(oCtl, Windows.Forms.RadioButton), oGraph, tRect)
         Return True
      End If
   End Function

   Private Sub GetFocusRect(ByVal oCtl As Windows.Forms.CheckBox, ByVal oGraph As Graphics, ByRef tRect As Rectangle)
      ' Focus rectangle is buggy in this case so we'll draw the focus rectangle ourselves.
      Dim tSize As SizeF
      Dim nYOff As Integer

      tSize = oGraph.MeasureString(oCtl.Text, oCtl.Font)
      ' Centers the measured text vertically and lifts it by one pixel. For a 17-pixel-high box
      ' with 13-pixel text, nYOff = 2 - 1 = 1, and the rectangle is (17, 1, width + 1, 16).
      nYOff = CInt((oCtl.Height - tSize.Height) / 2) - 1
      tRect = New Rectangle(2 + 15, nYOff, CInt(tSize.Width) + 1, CInt(tSize.Height) + 3)
   End Sub

   Private Sub GetFocusRect(ByVal oCtl As Windows.Forms.RadioButton, ByVal oGraph As Graphics, ByRef tRect As Rectangle)
      ' Focus rectangle is buggy in this case so we'll draw the focus rectangle ourselves.
      Dim tSize As SizeF

      tSize = oGraph.MeasureString(oCtl.Text, oCtl.Font)
      ' Starts after the radio glyph at x = 15 and spans the full height minus one; a
      ' 17-pixel-high button with 40-pixel text gives (15, 1, 43, 16).
      tRect = New Rectangle(1 + 14, 1, CInt(tSize.Width) + 3, oCtl.Height - 1)
   End Sub

   Private Sub AddControls(ByVal oCtlRoot As Control)
      Dim oCtl As Control

      ' Recurses only into containers that have children. The container itself was already added
      ' by the caller's AddTabControls pass over its parent.
      If Not (oCtlRoot.Controls.Count = 0) Then
         AddTabControls(oCtlRoot.Controls)
         For Each oCtl In oCtlRoot.Controls
            AddControls(oCtl)
         Next
      End If
   End Sub

   Private Sub AddTabControls(ByVal oControls As Control.ControlCollection)
      Dim oCtl As Control
      Dim nCount As Integer

      ' Resize our array.
      nCount = maoControls.Length
      ' Grows by the whole collection, then shrinks to what was kept. For example, length 2 with 5
      ' children of which 3 qualify becomes length 7, fills slots 2 to 4, and is cut back to
      ' length 5.
      ReDim Preserve maoControls(nCount + oControls.Count - 1)

      ' Add tab controls.
      For Each oCtl In oControls
         ' Radio buttons are kept even when TabStop is not set.
         If (oCtl.TabStop Or TypeOf oCtl Is RadioButton) Then
            maoControls(nCount) = oCtl
            nCount = nCount + 1
         End If
      Next

      ' Don't leave an empty element in the array.
      ReDim Preserve maoControls(nCount - 1)
   End Sub


   ''' <summary>
   ''' Overridden with an empty body, so the base implementation does not run.
   ''' </summary>
   Protected Overrides Sub TranslateForm()
   End Sub

   Protected Overrides Function ProcessKeyPreview(ByRef msg As System.Windows.Forms.Message) As Boolean
      Dim oCtl As Control

      If msg.Msg = WM_KEYDOWN Then

         If Not (msg.WParam.ToInt32 = Keys.Tab) Then
            ' Control.FromHandle returns Nothing for a window that is not a managed control.
            ' IsControlTabHandled then returns False, so the key goes straight to normal
            ' processing.
            oCtl = Control.FromHandle(msg.HWnd)
            If Not IsControlTabHandled(oCtl) Then
               Return MyBase.ProcessKeyEventArgs(msg)
            End If
         End If

         ' True means the dialog-key step consumed the key.
         If MyBase.ProcessDialogKey(CType(msg.WParam.ToInt32(), System.Windows.Forms.Keys) Or Control.ModifierKeys) Then
            Return True
         End If
      End If

      ' Key-up messages, character messages and unconsumed key-downs all reach normal key
      ' processing here.
      Return MyBase.ProcessKeyEventArgs(msg)
   End Function

   Private Sub PaintEvent(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
      Dim rRect As Rectangle
      Dim oCtl As Control

      oCtl = CType(sender, Control)

      ' Only the focused control gets a rectangle; unsupported types make GetFocusRect return
      ' False and are left alone.
      If oCtl.Focused Then
         If GetFocusRect(oCtl, e.Graphics, rRect) Then
            ControlPaint.DrawFocusRectangle(e.Graphics, rRect)
         End If
      End If
   End Sub


   Private Sub GotFocusEvent(ByVal sender As Object, ByVal e As System.EventArgs)
      If IsControlTabHandled(CType(sender, Control)) Then
         ' Refresh forces an immediate repaint, so PaintEvent draws the focus rectangle as soon as
         ' focus arrives.
         CType(sender, Control).Refresh()
      End If
   End Sub


   Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
      ' Sorts ascending by TabIndex; for example, TabIndex 2 against 5 returns a negative value
      ' and places the first control earlier.
      Return CType(x, Control).TabIndex.CompareTo(CType(y, Control).TabIndex)
   End Function
#End Region
End Class
