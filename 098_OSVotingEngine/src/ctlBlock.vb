''' <summary>
''' One strategy block on the flowchart (ctlStrategyFlowChart.pnlFlowChart). Its Name is the block's
''' UniqueID; it shows the ID (lblType, or chkType when the flowchart picks blocks with check
''' boxes), the block's description, and a red frame (fraBorder) when the block is optimized or
''' has no mechanical exits. The flowchart keeps the layout values given to Initialize
''' (ConnectOffsetX/Y, Level) to draw the connecting lines, and the signals set in probe mode
''' (FirstSignal, SecondSignal) to draw the arrows beside it.
''' </summary>
Partial Public Class ctlBlock
    Inherits EldeLin.ctlBase

#Region " Events "

    Public Event CheckChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DeleteBlock(ByVal oBlock As ctlBlock)
    Public Event CopyBlock(ByVal oBlock As ctlBlock)
    Public Event PasteBlock()

#End Region

#Region " Member Variables "

    ' True when the block is shown with a check box (the flowchart picks blocks for a builder).
    Public mbUseCheckBox As Boolean

    Private mbEditMode As Boolean
    Private mnConnectOffsetX As Integer
    Private mnConnectOffsetY As Integer
    Private mnLevel As Integer
    Private meFirstSignal As EldeLin.enuSignals
    Private meSecondSignal As EldeLin.enuSignals
    Private meLastMouseButton As MouseButtons = MouseButtons.None

#End Region

    Public Sub New()
        InitializeComponent()
    End Sub

#Region " Properties "

    Public Property Checked() As Boolean
        Get
            Return chkType.Checked
        End Get
        Set(ByVal Value As Boolean)
            chkType.Checked = Value
        End Set
    End Property

    ''' <summary>
    ''' Horizontal distance from this block's left edge to the point on its parent it connects to.
    ''' </summary>
    Public ReadOnly Property ConnectOffsetX() As Integer
        Get
            Return mnConnectOffsetX
        End Get
    End Property

    ''' <summary>
    ''' Vertical distance from this block's middle to the line it joins (0 for a straight line).
    ''' </summary>
    Public ReadOnly Property ConnectOffsetY() As Integer
        Get
            Return mnConnectOffsetY
        End Get
    End Property

    ''' <summary>
    ''' Index of this block among its parent's children.
    ''' </summary>
    Public ReadOnly Property Level() As Integer
        Get
            Return mnLevel
        End Get
    End Property

    Public Property FirstSignal() As EldeLin.enuSignals
        Get
            Return meFirstSignal
        End Get
        Set(ByVal Value As EldeLin.enuSignals)
            meFirstSignal = Value
        End Set
    End Property

    Public Property SecondSignal() As EldeLin.enuSignals
        Get
            Return meSecondSignal
        End Get
        Set(ByVal Value As EldeLin.enuSignals)
            meSecondSignal = Value
        End Set
    End Property

    ''' <summary>
    ''' The button of the last mouse press or release on the block.
    ''' </summary>
    Public ReadOnly Property LastMouseButton() As MouseButtons
        Get
            Return meLastMouseButton
        End Get
    End Property

#End Region

#Region " Methods "

    '====================================================================================
    ' Purpose:  Set the block up for the flowchart
    ' Inputs:   sUniqueID   UniqueID of the strategy block (also the control's Name)
    '           sText       description shown under the ID
    '           oConnectTo  offset to the connection point on the parent block
    '           nLevel      index of the block among its parent's children
    '           bEditMode   the block offers Copy, Paste and Delete
    '           bOptimized  red frame
    '====================================================================================
    Public Sub Initialize(ByVal sUniqueID As String, ByVal sText As String, ByVal oConnectTo As Point, _
            ByVal nLevel As Integer, ByVal bEditMode As Boolean, ByVal bOptimized As Boolean)

        Me.Name = sUniqueID
        mnConnectOffsetX = oConnectTo.X
        mnConnectOffsetY = oConnectTo.Y
        mnLevel = nLevel
        mbEditMode = bEditMode

        lblType.Text = sUniqueID
        chkType.Text = sUniqueID
        lblType.Visible = Not mbUseCheckBox
        chkType.Visible = mbUseCheckBox
        lblDescription.Text = sText
        fraBorder.BackColor = CType(IIf(bOptimized, Color.Red, Color.White), Color)

    End Sub

#End Region

#Region " Event Handlers "

    Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        meLastMouseButton = e.Button
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
        meLastMouseButton = e.Button
        MyBase.OnMouseUp(e)
        If e.Button = MouseButtons.Right AndAlso mbEditMode Then
            mnuBlock.Show(Me, e.Location)
        End If
    End Sub

    ' The parts of the block pass their mouse actions on as the block's own, in block coordinates.
    Private Sub Part_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles fraBorder.MouseDown, lblType.MouseDown, lblDescription.MouseDown
        OnMouseDown(ToBlock(sender, e))
    End Sub

    Private Sub Part_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles fraBorder.MouseMove, lblType.MouseMove, lblDescription.MouseMove
        OnMouseMove(ToBlock(sender, e))
    End Sub

    Private Sub Part_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles fraBorder.MouseUp, lblType.MouseUp, lblDescription.MouseUp
        OnMouseUp(ToBlock(sender, e))
    End Sub

    Private Sub Part_Click(ByVal sender As Object, ByVal e As EventArgs) Handles fraBorder.Click, lblType.Click, lblDescription.Click
        OnClick(e)
    End Sub

    Private Sub Part_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles fraBorder.DoubleClick, lblType.DoubleClick, lblDescription.DoubleClick, chkType.DoubleClick
        OnDoubleClick(e)
    End Sub

    Private Function ToBlock(ByVal oPart As Object, ByVal e As MouseEventArgs) As MouseEventArgs
        Dim oPoint As Point = Me.PointToClient(CType(oPart, Control).PointToScreen(e.Location))
        Return New MouseEventArgs(e.Button, e.Clicks, oPoint.X, oPoint.Y, e.Delta)
    End Function

    Private Sub chkType_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkType.CheckedChanged
        RaiseEvent CheckChanged(Me, e)
    End Sub

    Private Sub mnuCopy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuCopy.Click
        RaiseEvent CopyBlock(Me)
    End Sub

    Private Sub mnuPaste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPaste.Click
        RaiseEvent PasteBlock()
    End Sub

    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuDelete.Click
        RaiseEvent DeleteBlock(Me)
    End Sub

#End Region

End Class
