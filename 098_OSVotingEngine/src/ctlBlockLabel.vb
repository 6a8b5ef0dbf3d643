''' <summary>
''' A block of the flowchart's palette (ctlStrategyFlowChart.pnlBlocks): shows the block's name
''' (Text) and is dragged onto the flowchart; its Tag holds the ProgID of the block it adds. It
''' takes the place of the designer's placeholder label through SetControlSize.
''' </summary>
Partial Public Class ctlBlockLabel
    Inherits EldeLin.ctlBase

    Public Sub New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As EventArgs)
        MyBase.OnEnabledChanged(e)
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        TextRenderer.DrawText(e.Graphics, Me.Text, Me.Font, Me.ClientRectangle, _
            CType(IIf(Me.Enabled, Me.ForeColor, SystemColors.GrayText), Color), _
            TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
    End Sub

End Class
