' Hosts Windows Forms controls inside a native parent window and handles keyboard focus for that
' setting. Initialize walks the whole control tree once, keeping controls that take a tab stop
' plus every radio button. It sorts them by TabIndex, using the class itself as the comparer, and
' hooks their Paint and GotFocus events. It then optionally reparents the control under the given
' window handle and shows it. ProcessKeyPreview routes Tab and button-like keystrokes to
' dialog-key handling, while GotFocusEvent and PaintEvent together draw a focus rectangle on
' buttons, check boxes and radio buttons when they gain focus.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Collections

<GuidAttribute("6885BB1A-CF2E-4EB0-94BC-781942376758")> Public Class ctlVB6UserControlBase
    Inherits ctlBase
    Implements IComparer

    Private Const GWL_EXSTYLE As Int32 = (-20)
    Private Const GWL_ID As Int32 = (-12)
    Private Const GWL_HWNDPARENT As Int32 = (-8)
    Private Const WS_EX_CONTROLPARENT As Int32 = &H10000

    Private Declare Function SetParentAPI Lib "user32" Alias "SetParent" (ByVal hWndChild As Int32, ByVal hWndNewParent As Int32) As Int32
    Private Const WM_NEXTDLGCTL As Int32 = &H28
    Private Const WM_KEYDOWN As Int32 = &H100
    Private Const WM_KEYUP As Int32 = &H101
    Private Const WM_CHAR As Int32 = &H102
    ''' <summary>
    ''' Flat list of tab-eligible controls gathered by Initialize; it starts empty and is grown and
    ''' trimmed by AddTabControls.
    ''' </summary>
    Private maoControls() As Control = New Control() {}
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer) As Integer


    ' Constructor
    Public Sub New()
        MyBase.New()
        InitializeComponent()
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
    ''' The control tree is read only here, so controls added after this call get no Paint or
    ''' GotFocus handler.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal nWndParent As IntPtr)
        Dim i As Integer
        Dim oCtl As Control

        AddTabControls(Controls)
        For Each oCtl In Controls
            AddControls(oCtl)
        Next

        ' Sorting with Me as the IComparer orders by TabIndex; Array.Sort is not stable, so
        ' controls sharing a TabIndex may end up in any order among themselves.
        Array.Sort(maoControls, Me)

        For i = 0 To maoControls.Length - 1
            AddHandler maoControls(i).Paint, AddressOf PaintEvent
            AddHandler maoControls(i).GotFocus, AddressOf GotFocusEvent
        Next

        ' A zero handle leaves the control under its current parent.
        If nWndParent <> IntPtr.Zero Then _
            SetParent(Me.Handle, nWndParent)

        Me.Show()
    End Sub

    Public Sub SetPosition(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer)
        Me.Location = New System.Drawing.Point(nLeft, nTop)
        Me.Size = New Size(nWidth, nHeight)
    End Sub

    ' Destructor
    Public Overloads Sub Dispose()
        Me.Hide()

        MyBase.Dispose()
    End Sub

    Public Sub SetFocus()
        Me.Focus()
    End Sub

    Private Overloads Sub SetParent(ByVal nWndChild As System.IntPtr, ByVal nWndParent As IntPtr)
        SetParentAPI(nWndChild.ToInt32(), nWndParent.ToInt32())
    End Sub

    Private Function IsControlTabHandled(ByVal oCtl As Control) As Boolean
        ' Button, CheckBox and RadioButton are the types whose Tab keys and focus drawing this
        ' class handles itself.
        Return (TypeOf oCtl Is System.Windows.Forms.Button Or TypeOf oCtl Is System.Windows.Forms.CheckBox Or TypeOf oCtl Is System.Windows.Forms.RadioButton)
    End Function

    Private Sub AddControls(ByVal oCtlRoot As Control)
        ' Leaf controls end the recursion; the order of collection does not matter because
        ' Initialize sorts the list afterwards.
        If oCtlRoot.Controls.Count = 0 Then Return

        Dim oCtl As Control

        AddTabControls(oCtlRoot.Controls)

        For Each oCtl In oCtlRoot.Controls
            AddControls(oCtl)
        Next
    End Sub
    Private Sub AddTabControls(ByVal oControls As Control.ControlCollection)
        Dim nCount As Integer

        nCount = maoControls.Length

        ' Grows the array by the full child count first, then fills only qualifying controls and
        ' trims the unused slots. Example: 3 collected controls and 4 children of which 2 qualify
        ' give 7 slots, then a trim to 5; with nothing collected and no qualifying children, ReDim
        ' to -1 leaves an empty array.
        ReDim Preserve maoControls(nCount + oControls.Count - 1)

        Dim oCtl As Control

        For Each oCtl In oControls
            If oCtl.TabStop Or TypeOf oCtl Is System.Windows.Forms.RadioButton Then
                maoControls(nCount) = oCtl
                nCount = nCount + 1
            End If
        Next

        ReDim Preserve maoControls(nCount - 1)
    End Sub

    Protected Overrides Sub TranslateForm()
    End Sub

    Protected Overrides Function ProcessKeyPreview(ByRef msg As Message) As Boolean
        Dim oKeys As System.Windows.Forms.Keys

        ' Only key-down messages get special handling; key-up and character messages go straight
        ' to the base key-event processing.
        If msg.Msg <> WM_KEYDOWN Then Return MyBase.ProcessKeyEventArgs(msg)

        If msg.WParam.ToInt32 <> Keys.Tab Then
            ' Don't allow can't-get-focus controls to grab focus. Also, won't generate EXIT events.
            Dim oCtl As Control = Control.FromHandle(msg.HWnd)
            If Not IsControlTabHandled(oCtl) Then Return MyBase.ProcessKeyEventArgs(msg)
        End If

        ' Adds the modifier keys held at this moment so dialog-key processing sees combinations;
        ' Shift+Tab arrives as Keys.Tab Or Keys.Shift.
        oKeys = CType(msg.WParam.ToInt32, Keys) Or Control.ModifierKeys

        ' When dialog-key handling consumes the key, returning True keeps it from reaching the
        ' focused control.
        If MyBase.ProcessDialogKey(oKeys) Then Return True

        Return MyBase.ProcessKeyEventArgs(msg)
    End Function

    Private Sub PaintEvent(ByVal sender As Object, ByVal e As PaintEventArgs)
        Dim oCtl As Control
        Dim oRect As Rectangle

        oCtl = CType(sender, Control)

        ' Draws only on the focused control, and only when GetFocusRect supplies a rectangle for
        ' it.
        If Not oCtl.Focused Then Return
        If Not GetFocusRect(oCtl, e.Graphics, oRect) Then Return

        System.Windows.Forms.ControlPaint.DrawFocusRectangle(e.Graphics, oRect)
    End Sub

    Private Sub GotFocusEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim oCtl As Control

        oCtl = CType(sender, Control)
        If Not IsControlTabHandled(oCtl) Then Return

        ' Refresh forces a repaint so PaintEvent can draw the focus rectangle on the control that
        ' just gained focus.
        oCtl.Refresh()
    End Sub


    ''' <summary>
    ''' Orders controls by ascending TabIndex; both arguments must be Controls, as any other type
    ''' fails the cast.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return CType(x, Control).TabIndex.CompareTo(CType(y, Control).TabIndex)
    End Function
End Class
