Partial Class ctlAIStats

#Region " Windows Form Designer generated code "

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents tdbStatistics As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlAIStats))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tdbStatistics = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbStatistics
        '
        Me.tdbStatistics.AllowColMove = False
        Me.tdbStatistics.AllowColSelect = False
        Me.tdbStatistics.AllowRowSelect = False
        Me.tdbStatistics.AllowRowSizing = C1.Win.C1TrueDBGrid.RowSizingEnum.None
        Me.tdbStatistics.AllowSort = False
        Me.tdbStatistics.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbStatistics.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbStatistics.DirectionAfterEnter = C1.Win.C1TrueDBGrid.DirectionAfterEnterEnum.MoveDown
        Me.tdbStatistics.ExtendRightColumn = True
        Me.tdbStatistics.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbStatistics.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbStatistics.Images.Add(CType(resources.GetObject("tdbStatistics.Images"), System.Drawing.Image))
        Me.tdbStatistics.Location = New System.Drawing.Point(3, 0)
        Me.tdbStatistics.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbStatistics.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.Simple
        Me.tdbStatistics.Name = "tdbStatistics"
        Me.tdbStatistics.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbStatistics.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbStatistics.PreviewInfo.ZoomFactor = 75
        Me.tdbStatistics.PrintInfo.PageSettings = CType(resources.GetObject("tdbStatistics.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbStatistics.RecordSelectors = False
        Me.tdbStatistics.Size = New System.Drawing.Size(351, 146)
        Me.tdbStatistics.TabIndex = 70
        Me.tdbStatistics.Text = "c"
        Me.tdbStatistics.WrapCellPointer = True
        Me.tdbStatistics.PropBag = resources.GetString("tdbStatistics.PropBag")
        '
        'ctlAIStats
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.tdbStatistics)
        Me.Name = "ctlAIStats"
        Me.Size = New System.Drawing.Size(354, 152)
        CType(Me.tdbStatistics, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
