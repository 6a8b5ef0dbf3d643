Partial Class frmVotingAdvisor
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmVotingAdvisor))
        Me.cmdOK = New System.Windows.Forms.Button
        Me.pnlAdvisor = New System.Windows.Forms.Panel
        Me.lblShort = New System.Windows.Forms.Label
        Me.lblLong = New System.Windows.Forms.Label
        Me.picAdvisor = New System.Windows.Forms.PictureBox
        Me.lblTradePlanInfo = New System.Windows.Forms.Label
        Me.lblAdvisor = New System.Windows.Forms.Label
        Me.lblAdvisorValues = New System.Windows.Forms.Label
        Me.lblStep = New System.Windows.Forms.Label
        Me.lblCondition = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblTradeSize = New System.Windows.Forms.Label
        Me.lblPrice = New System.Windows.Forms.Label
        Me.lblStopInfo = New System.Windows.Forms.Label
        Me.lblStop = New System.Windows.Forms.Label
        Me.lblStopLevel = New System.Windows.Forms.Label
        Me.lblSecurity = New System.Windows.Forms.Label
        Me.lblNet = New System.Windows.Forms.Label
        Me.pnlAdvisor.SuspendLayout()
        CType(Me.picAdvisor, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(533, 274)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(64, 24)
        Me.cmdOK.TabIndex = 5
        Me.cmdOK.Text = "&OK"
        '
        'pnlAdvisor
        '
        Me.pnlAdvisor.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAdvisor.Controls.Add(Me.lblShort)
        Me.pnlAdvisor.Controls.Add(Me.lblLong)
        Me.pnlAdvisor.Controls.Add(Me.picAdvisor)
        Me.pnlAdvisor.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.pnlAdvisor.Location = New System.Drawing.Point(504, 8)
        Me.pnlAdvisor.Name = "pnlAdvisor"
        Me.pnlAdvisor.Size = New System.Drawing.Size(96, 200)
        Me.pnlAdvisor.TabIndex = 6
        '
        'lblShort
        '
        Me.lblShort.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblShort.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblShort.Image = CType(resources.GetObject("lblShort.Image"), System.Drawing.Image)
        Me.lblShort.Location = New System.Drawing.Point(0, 128)
        Me.lblShort.Name = "lblShort"
        Me.lblShort.Size = New System.Drawing.Size(96, 40)
        Me.lblShort.TabIndex = 4
        Me.lblShort.Text = "0"
        Me.lblShort.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblLong
        '
        Me.lblLong.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblLong.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLong.Image = CType(resources.GetObject("lblLong.Image"), System.Drawing.Image)
        Me.lblLong.Location = New System.Drawing.Point(0, 88)
        Me.lblLong.Name = "lblLong"
        Me.lblLong.Size = New System.Drawing.Size(96, 40)
        Me.lblLong.TabIndex = 3
        Me.lblLong.Text = "0"
        Me.lblLong.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picAdvisor
        '
        Me.picAdvisor.Dock = System.Windows.Forms.DockStyle.Top
        Me.picAdvisor.Image = CType(resources.GetObject("picAdvisor.Image"), System.Drawing.Image)
        Me.picAdvisor.Location = New System.Drawing.Point(0, 0)
        Me.picAdvisor.Name = "picAdvisor"
        Me.picAdvisor.Size = New System.Drawing.Size(96, 88)
        Me.picAdvisor.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picAdvisor.TabIndex = 14
        Me.picAdvisor.TabStop = False
        '
        'lblTradePlanInfo
        '
        Me.lblTradePlanInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTradePlanInfo.Location = New System.Drawing.Point(4, 188)
        Me.lblTradePlanInfo.Name = "lblTradePlanInfo"
        Me.lblTradePlanInfo.Size = New System.Drawing.Size(154, 20)
        Me.lblTradePlanInfo.TabIndex = 7
        Me.lblTradePlanInfo.Text = "Order Information "
        '
        'lblAdvisor
        '
        Me.lblAdvisor.Location = New System.Drawing.Point(4, 8)
        Me.lblAdvisor.Name = "lblAdvisor"
        Me.lblAdvisor.Size = New System.Drawing.Size(110, 176)
        Me.lblAdvisor.TabIndex = 1
        Me.lblAdvisor.Text = "lblAdvisor"
        '
        'lblAdvisorValues
        '
        Me.lblAdvisorValues.Location = New System.Drawing.Point(120, 8)
        Me.lblAdvisorValues.Name = "lblAdvisorValues"
        Me.lblAdvisorValues.Size = New System.Drawing.Size(345, 176)
        Me.lblAdvisorValues.TabIndex = 2
        Me.lblAdvisorValues.Text = "lblAdvisorValues"
        '
        'lblStep
        '
        Me.lblStep.Location = New System.Drawing.Point(4, 214)
        Me.lblStep.Name = "lblStep"
        Me.lblStep.Size = New System.Drawing.Size(32, 16)
        Me.lblStep.TabIndex = 8
        Me.lblStep.Text = "Step"
        '
        'lblCondition
        '
        Me.lblCondition.Location = New System.Drawing.Point(42, 214)
        Me.lblCondition.Name = "lblCondition"
        Me.lblCondition.Size = New System.Drawing.Size(151, 18)
        Me.lblCondition.TabIndex = 9
        Me.lblCondition.Text = "Order\Condition"
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(296, 213)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(83, 17)
        Me.lblDate.TabIndex = 10
        Me.lblDate.Text = "Date"
        '
        'lblTradeSize
        '
        Me.lblTradeSize.Location = New System.Drawing.Point(383, 212)
        Me.lblTradeSize.Name = "lblTradeSize"
        Me.lblTradeSize.Size = New System.Drawing.Size(85, 17)
        Me.lblTradeSize.TabIndex = 11
        Me.lblTradeSize.Text = "Trade Size"
        '
        'lblPrice
        '
        Me.lblPrice.Location = New System.Drawing.Point(467, 211)
        Me.lblPrice.Name = "lblPrice"
        Me.lblPrice.Size = New System.Drawing.Size(60, 18)
        Me.lblPrice.TabIndex = 12
        Me.lblPrice.Text = "Price"
        '
        'lblStopInfo
        '
        Me.lblStopInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Underline), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStopInfo.Location = New System.Drawing.Point(4, 232)
        Me.lblStopInfo.Name = "lblStopInfo"
        Me.lblStopInfo.Size = New System.Drawing.Size(244, 20)
        Me.lblStopInfo.TabIndex = 13
        Me.lblStopInfo.Text = "Active Stop Information"
        '
        'lblStop
        '
        Me.lblStop.Location = New System.Drawing.Point(4, 252)
        Me.lblStop.Name = "lblStop"
        Me.lblStop.Size = New System.Drawing.Size(189, 16)
        Me.lblStop.TabIndex = 14
        Me.lblStop.Text = "Stop Name"
        '
        'lblStopLevel
        '
        Me.lblStopLevel.Location = New System.Drawing.Point(199, 252)
        Me.lblStopLevel.Name = "lblStopLevel"
        Me.lblStopLevel.Size = New System.Drawing.Size(120, 16)
        Me.lblStopLevel.TabIndex = 15
        Me.lblStopLevel.Text = "Stop Level"
        '
        'lblSecurity
        '
        Me.lblSecurity.Location = New System.Drawing.Point(199, 213)
        Me.lblSecurity.Name = "lblSecurity"
        Me.lblSecurity.Size = New System.Drawing.Size(100, 17)
        Me.lblSecurity.TabIndex = 16
        Me.lblSecurity.Text = "Security"
        '
        'lblNet
        '
        Me.lblNet.Location = New System.Drawing.Point(527, 211)
        Me.lblNet.Name = "lblNet"
        Me.lblNet.Size = New System.Drawing.Size(60, 18)
        Me.lblNet.TabIndex = 17
        Me.lblNet.Text = "Net"
        '
        'frmVotingAdvisor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(604, 300)
        Me.Controls.Add(Me.lblNet)
        Me.Controls.Add(Me.lblSecurity)
        Me.Controls.Add(Me.lblStopLevel)
        Me.Controls.Add(Me.lblTradePlanInfo)
        Me.Controls.Add(Me.lblStop)
        Me.Controls.Add(Me.lblStopInfo)
        Me.Controls.Add(Me.lblPrice)
        Me.Controls.Add(Me.lblTradeSize)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.lblCondition)
        Me.Controls.Add(Me.lblStep)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.pnlAdvisor)
        Me.Controls.Add(Me.lblAdvisor)
        Me.Controls.Add(Me.lblAdvisorValues)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.ImeMode = System.Windows.Forms.ImeMode.[On]
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmVotingAdvisor"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "VotingAdvisor"
        Me.pnlAdvisor.ResumeLayout(False)
        CType(Me.picAdvisor, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents pnlAdvisor As System.Windows.Forms.Panel
    Friend WithEvents lblShort As System.Windows.Forms.Label
    Friend WithEvents lblLong As System.Windows.Forms.Label
    Friend WithEvents picAdvisor As System.Windows.Forms.PictureBox
    Friend WithEvents lblAdvisor As System.Windows.Forms.Label
    Friend WithEvents lblAdvisorValues As System.Windows.Forms.Label
    Friend WithEvents lblTradePlanInfo As System.Windows.Forms.Label
    Friend WithEvents lblStep As System.Windows.Forms.Label
    Friend WithEvents lblCondition As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblTradeSize As System.Windows.Forms.Label
    Friend WithEvents lblPrice As System.Windows.Forms.Label
    Friend WithEvents lblStopLevel As System.Windows.Forms.Label
    Friend WithEvents lblStopInfo As System.Windows.Forms.Label
    Friend WithEvents lblSecurity As System.Windows.Forms.Label
    Friend WithEvents lblNet As System.Windows.Forms.Label
    Friend WithEvents lblStop As System.Windows.Forms.Label
#End Region
End Class
