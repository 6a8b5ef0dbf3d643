<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlBlockSystemTestingProbe
    Inherits EldeLin.ctlBase

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    Friend WithEvents tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlBlockSystemTestingProbe))
        Me.tdbSystems = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbSystems
        '
        Me.tdbSystems.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbSystems.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tdbSystems.ExtendRightColumn = True
        Me.tdbSystems.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbSystems.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images"), System.Drawing.Image))
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images1"), System.Drawing.Image))
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images2"), System.Drawing.Image))
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images3"), System.Drawing.Image))
        Me.tdbSystems.Images.Add(CType(resources.GetObject("tdbSystems.Images4"), System.Drawing.Image))
        Me.tdbSystems.Location = New System.Drawing.Point(0, 0)
        Me.tdbSystems.Name = "tdbSystems"
        Me.tdbSystems.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbSystems.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbSystems.PreviewInfo.ZoomFactor = 75
        Me.tdbSystems.PrintInfo.PageSettings = CType(resources.GetObject("tdbSystems.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbSystems.RecordSelectors = False
        Me.tdbSystems.Size = New System.Drawing.Size(272, 288)
        Me.tdbSystems.TabIndex = 11
        Me.tdbSystems.PropBag = resources.GetString("tdbSystems.PropBag")
        '
        'ctlBlockSystemTestingProbe
        '
        Me.Controls.Add(Me.tdbSystems)
        Me.Name = "ctlBlockSystemTestingProbe"
        Me.Size = New System.Drawing.Size(272, 288)
        CType(Me.tdbSystems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
