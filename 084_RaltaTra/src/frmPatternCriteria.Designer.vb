Option Strict On
Option Explicit On

Partial Class frmPatternCriteria
	Inherits EldeLin.frmBase

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPatternCriteria))
		Me.tdbPatterns = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
		Me.dlgColor = New System.Windows.Forms.ColorDialog
		Me.tdbSubPatterns = New C1.Win.C1TrueDBGrid.C1TrueDBGrid
		Me.GroupBox1 = New System.Windows.Forms.GroupBox
		Me.chkAllMainPatterns = New System.Windows.Forms.CheckBox
		Me.chkAllSubpatterns = New System.Windows.Forms.CheckBox
		Me.chkLong = New System.Windows.Forms.CheckBox
		Me.chkMedium = New System.Windows.Forms.CheckBox
		Me.chkShort = New System.Windows.Forms.CheckBox
		Me.lblPatternsFound = New System.Windows.Forms.Label
		Me.lblNumPatterns = New System.Windows.Forms.Label
		Me.lblMinNum = New System.Windows.Forms.Label
		Me.txtMinNum = New System.Windows.Forms.TextBox
		Me.fraFilter = New System.Windows.Forms.GroupBox
		Me.chkFilterAll = New System.Windows.Forms.CheckBox
		Me.cmdRestore = New System.Windows.Forms.Button
		Me.cmdApply = New System.Windows.Forms.Button
		Me.lblMaxADD = New System.Windows.Forms.Label
		Me.txtMaxADD = New System.Windows.Forms.TextBox
		Me.lblMinAPR = New System.Windows.Forms.Label
		Me.txtMinAPR = New System.Windows.Forms.TextBox
		Me.lblMinHR = New System.Windows.Forms.Label
		Me.txtMinHR = New System.Windows.Forms.TextBox
		Me.lblMinPPT = New System.Windows.Forms.Label
		Me.txtMinPPT = New System.Windows.Forms.TextBox
		Me.GroupBox2 = New System.Windows.Forms.GroupBox
		Me.cmbTimeframe = New System.Windows.Forms.ComboBox
		Me.fraDirection = New System.Windows.Forms.GroupBox
		Me.optDirectionShort = New System.Windows.Forms.RadioButton
		Me.optDirectionLong = New System.Windows.Forms.RadioButton
		Me.GroupBox3 = New System.Windows.Forms.GroupBox
		Me.optAll = New System.Windows.Forms.RadioButton
		Me.optMajority = New System.Windows.Forms.RadioButton
		Me.lblPercent = New System.Windows.Forms.Label
		Me.txtFilterPct = New System.Windows.Forms.TextBox
		Me.optPercent = New System.Windows.Forms.RadioButton
		Me.fraVotingTolerance = New System.Windows.Forms.GroupBox
		Me.lblBars = New System.Windows.Forms.Label
		Me.txtVotingTolerance = New System.Windows.Forms.TextBox
		Me.lblVotingTolerance = New System.Windows.Forms.Label
		Me.btnCancel = New System.Windows.Forms.Button
		Me.btnOK = New System.Windows.Forms.Button
		Me.GroupBox4 = New System.Windows.Forms.GroupBox
		Me.chkPower5 = New System.Windows.Forms.CheckBox
		Me.chkPower4 = New System.Windows.Forms.CheckBox
		Me.chkPower3 = New System.Windows.Forms.CheckBox
		Me.chkPower2 = New System.Windows.Forms.CheckBox
		Me.chkPower1 = New System.Windows.Forms.CheckBox
		Me.GroupBox5 = New System.Windows.Forms.GroupBox
		Me.Label2 = New System.Windows.Forms.Label
		Me.Label1 = New System.Windows.Forms.Label
		Me.txtBarsBack = New System.Windows.Forms.TextBox
		CType(Me.tdbPatterns, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.tdbSubPatterns, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.GroupBox1.SuspendLayout()
		Me.fraFilter.SuspendLayout()
		Me.GroupBox2.SuspendLayout()
		Me.fraDirection.SuspendLayout()
		Me.GroupBox3.SuspendLayout()
		Me.fraVotingTolerance.SuspendLayout()
		Me.GroupBox4.SuspendLayout()
		Me.GroupBox5.SuspendLayout()
		Me.SuspendLayout()
		'
		'tdbPatterns
		'
		Me.tdbPatterns.AllowColMove = False
		Me.tdbPatterns.AllowColSelect = False
		Me.tdbPatterns.AllowRowSelect = False
		Me.tdbPatterns.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.tdbPatterns.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbPatterns.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
		Me.tdbPatterns.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbPatterns.Images.Add(CType(resources.GetObject("tdbPatterns.Images"), System.Drawing.Image))
		Me.tdbPatterns.Location = New System.Drawing.Point(6, 19)
		Me.tdbPatterns.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbPatterns.Name = "tdbPatterns"
		Me.tdbPatterns.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbPatterns.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbPatterns.PreviewInfo.ZoomFactor = 75
		Me.tdbPatterns.PrintInfo.PageSettings = CType(resources.GetObject("tdbPatterns.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbPatterns.RecordSelectors = False
		Me.tdbPatterns.Size = New System.Drawing.Size(215, 257)
		Me.tdbPatterns.TabIndex = 1
		Me.tdbPatterns.Text = "C1TrueDBGrid1"
		Me.tdbPatterns.PropBag = resources.GetString("tdbPatterns.PropBag")
		'
		'tdbSubPatterns
		'
		Me.tdbSubPatterns.AllowColMove = False
		Me.tdbSubPatterns.AllowColSelect = False
		Me.tdbSubPatterns.AllowRowSelect = False
		Me.tdbSubPatterns.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.tdbSubPatterns.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.tdbSubPatterns.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
		Me.tdbSubPatterns.GroupByCaption = "Drag a column header here to group by that column"
		Me.tdbSubPatterns.Images.Add(CType(resources.GetObject("tdbSubPatterns.Images"), System.Drawing.Image))
		Me.tdbSubPatterns.Location = New System.Drawing.Point(227, 19)
		Me.tdbSubPatterns.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		Me.tdbSubPatterns.Name = "tdbSubPatterns"
		Me.tdbSubPatterns.PreviewInfo.Location = New System.Drawing.Point(0, 0)
		Me.tdbSubPatterns.PreviewInfo.Size = New System.Drawing.Size(0, 0)
		Me.tdbSubPatterns.PreviewInfo.ZoomFactor = 75
		Me.tdbSubPatterns.PrintInfo.PageSettings = CType(resources.GetObject("tdbSubPatterns.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
		Me.tdbSubPatterns.RecordSelectors = False
		Me.tdbSubPatterns.Size = New System.Drawing.Size(302, 257)
		Me.tdbSubPatterns.TabIndex = 10
		Me.tdbSubPatterns.Text = "C1TrueDBGrid1"
		Me.tdbSubPatterns.PropBag = resources.GetString("tdbSubPatterns.PropBag")
		'
		'GroupBox1
		'
		Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
					Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.GroupBox1.Controls.Add(Me.chkAllMainPatterns)
		Me.GroupBox1.Controls.Add(Me.chkAllSubpatterns)
		Me.GroupBox1.Controls.Add(Me.chkLong)
		Me.GroupBox1.Controls.Add(Me.chkMedium)
		Me.GroupBox1.Controls.Add(Me.chkShort)
		Me.GroupBox1.Controls.Add(Me.tdbPatterns)
		Me.GroupBox1.Controls.Add(Me.tdbSubPatterns)
		Me.GroupBox1.Location = New System.Drawing.Point(12, 122)
		Me.GroupBox1.Name = "GroupBox1"
		Me.GroupBox1.Size = New System.Drawing.Size(535, 312)
		Me.GroupBox1.TabIndex = 16
		Me.GroupBox1.TabStop = False
		Me.GroupBox1.Text = "Patterns"
		'
		'chkAllMainPatterns
		'
		Me.chkAllMainPatterns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkAllMainPatterns.AutoSize = True
		Me.chkAllMainPatterns.Location = New System.Drawing.Point(6, 287)
		Me.chkAllMainPatterns.Name = "chkAllMainPatterns"
		Me.chkAllMainPatterns.Size = New System.Drawing.Size(79, 17)
		Me.chkAllMainPatterns.TabIndex = 24
		Me.chkAllMainPatterns.Text = "&All Enabled"
		Me.chkAllMainPatterns.UseVisualStyleBackColor = True
		'
		'chkAllSubpatterns
		'
		Me.chkAllSubpatterns.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkAllSubpatterns.AutoSize = True
		Me.chkAllSubpatterns.Location = New System.Drawing.Point(227, 287)
		Me.chkAllSubpatterns.Name = "chkAllSubpatterns"
		Me.chkAllSubpatterns.Size = New System.Drawing.Size(79, 17)
		Me.chkAllSubpatterns.TabIndex = 24
		Me.chkAllSubpatterns.Text = "&All Enabled"
		Me.chkAllSubpatterns.UseVisualStyleBackColor = True
		'
		'chkLong
		'
		Me.chkLong.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkLong.AutoSize = True
		Me.chkLong.Location = New System.Drawing.Point(484, 287)
		Me.chkLong.Name = "chkLong"
		Me.chkLong.Size = New System.Drawing.Size(50, 17)
		Me.chkLong.TabIndex = 23
		Me.chkLong.Text = "Long"
		Me.chkLong.UseVisualStyleBackColor = True
		'
		'chkMedium
		'
		Me.chkMedium.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkMedium.AutoSize = True
		Me.chkMedium.Location = New System.Drawing.Point(424, 287)
		Me.chkMedium.Name = "chkMedium"
		Me.chkMedium.Size = New System.Drawing.Size(63, 17)
		Me.chkMedium.TabIndex = 22
		Me.chkMedium.Text = "Medium"
		Me.chkMedium.UseVisualStyleBackColor = True
		'
		'chkShort
		'
		Me.chkShort.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.chkShort.AutoSize = True
		Me.chkShort.Location = New System.Drawing.Point(374, 287)
		Me.chkShort.Name = "chkShort"
		Me.chkShort.Size = New System.Drawing.Size(51, 17)
		Me.chkShort.TabIndex = 21
		Me.chkShort.Text = "Short"
		Me.chkShort.UseVisualStyleBackColor = True
		'
		'lblPatternsFound
		'
		Me.lblPatternsFound.Location = New System.Drawing.Point(138, 42)
		Me.lblPatternsFound.Name = "lblPatternsFound"
		Me.lblPatternsFound.Size = New System.Drawing.Size(128, 16)
		Me.lblPatternsFound.TabIndex = 13
		Me.lblPatternsFound.Text = "Patterns Found: 2,178"
		'
		'lblNumPatterns
		'
		Me.lblNumPatterns.Location = New System.Drawing.Point(138, 17)
		Me.lblNumPatterns.Name = "lblNumPatterns"
		Me.lblNumPatterns.Size = New System.Drawing.Size(128, 16)
		Me.lblNumPatterns.TabIndex = 12
		Me.lblNumPatterns.Text = "Pattern Types: 58"
		'
		'lblMinNum
		'
		Me.lblMinNum.Location = New System.Drawing.Point(8, 18)
		Me.lblMinNum.Name = "lblMinNum"
		Me.lblMinNum.Size = New System.Drawing.Size(65, 16)
		Me.lblMinNum.TabIndex = 5
		Me.lblMinNum.Text = "Min #:"
		'
		'txtMinNum
		'
		Me.txtMinNum.Location = New System.Drawing.Point(76, 14)
		Me.txtMinNum.MaxLength = 4
		Me.txtMinNum.Name = "txtMinNum"
		Me.txtMinNum.Size = New System.Drawing.Size(33, 20)
		Me.txtMinNum.TabIndex = 4
		'
		'fraFilter
		'
		Me.fraFilter.BackColor = System.Drawing.SystemColors.Control
		Me.fraFilter.Controls.Add(Me.chkFilterAll)
		Me.fraFilter.Controls.Add(Me.cmdRestore)
		Me.fraFilter.Controls.Add(Me.lblPatternsFound)
		Me.fraFilter.Controls.Add(Me.cmdApply)
		Me.fraFilter.Controls.Add(Me.lblNumPatterns)
		Me.fraFilter.Controls.Add(Me.lblMaxADD)
		Me.fraFilter.Controls.Add(Me.txtMaxADD)
		Me.fraFilter.Controls.Add(Me.lblMinAPR)
		Me.fraFilter.Controls.Add(Me.txtMinAPR)
		Me.fraFilter.Controls.Add(Me.lblMinHR)
		Me.fraFilter.Controls.Add(Me.txtMinHR)
		Me.fraFilter.Controls.Add(Me.lblMinPPT)
		Me.fraFilter.Controls.Add(Me.txtMinPPT)
		Me.fraFilter.Controls.Add(Me.lblMinNum)
		Me.fraFilter.Controls.Add(Me.txtMinNum)
		Me.fraFilter.Location = New System.Drawing.Point(456, 562)
		Me.fraFilter.Name = "fraFilter"
		Me.fraFilter.Size = New System.Drawing.Size(280, 135)
		Me.fraFilter.TabIndex = 18
		Me.fraFilter.TabStop = False
		Me.fraFilter.Text = "Filter Patterns"
		Me.fraFilter.Visible = False
		'
		'chkFilterAll
		'
		Me.chkFilterAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.chkFilterAll.AutoSize = True
		Me.chkFilterAll.Location = New System.Drawing.Point(122, 82)
		Me.chkFilterAll.Name = "chkFilterAll"
		Me.chkFilterAll.Size = New System.Drawing.Size(150, 17)
		Me.chkFilterAll.TabIndex = 16
		Me.chkFilterAll.Text = "Filter Patterns w/o Results"
		Me.chkFilterAll.UseVisualStyleBackColor = True
		'
		'cmdRestore
		'
		Me.cmdRestore.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdRestore.Location = New System.Drawing.Point(199, 105)
		Me.cmdRestore.Name = "cmdRestore"
		Me.cmdRestore.Size = New System.Drawing.Size(64, 24)
		Me.cmdRestore.TabIndex = 15
		Me.cmdRestore.Text = "Restore"
		'
		'cmdApply
		'
		Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.cmdApply.Location = New System.Drawing.Point(122, 105)
		Me.cmdApply.Name = "cmdApply"
		Me.cmdApply.Size = New System.Drawing.Size(64, 24)
		Me.cmdApply.TabIndex = 14
		Me.cmdApply.Text = "&Apply"
		'
		'lblMaxADD
		'
		Me.lblMaxADD.Location = New System.Drawing.Point(8, 114)
		Me.lblMaxADD.Name = "lblMaxADD"
		Me.lblMaxADD.Size = New System.Drawing.Size(65, 16)
		Me.lblMaxADD.TabIndex = 13
		Me.lblMaxADD.Text = "Max ADD:"
		'
		'txtMaxADD
		'
		Me.txtMaxADD.Location = New System.Drawing.Point(76, 110)
		Me.txtMaxADD.MaxLength = 4
		Me.txtMaxADD.Name = "txtMaxADD"
		Me.txtMaxADD.Size = New System.Drawing.Size(33, 20)
		Me.txtMaxADD.TabIndex = 12
		'
		'lblMinAPR
		'
		Me.lblMinAPR.Location = New System.Drawing.Point(8, 90)
		Me.lblMinAPR.Name = "lblMinAPR"
		Me.lblMinAPR.Size = New System.Drawing.Size(65, 16)
		Me.lblMinAPR.TabIndex = 11
		Me.lblMinAPR.Text = "Min APR:"
		'
		'txtMinAPR
		'
		Me.txtMinAPR.Location = New System.Drawing.Point(76, 86)
		Me.txtMinAPR.MaxLength = 4
		Me.txtMinAPR.Name = "txtMinAPR"
		Me.txtMinAPR.Size = New System.Drawing.Size(33, 20)
		Me.txtMinAPR.TabIndex = 10
		'
		'lblMinHR
		'
		Me.lblMinHR.Location = New System.Drawing.Point(8, 67)
		Me.lblMinHR.Name = "lblMinHR"
		Me.lblMinHR.Size = New System.Drawing.Size(65, 16)
		Me.lblMinHR.TabIndex = 9
		Me.lblMinHR.Text = "Min HR:"
		'
		'txtMinHR
		'
		Me.txtMinHR.Location = New System.Drawing.Point(76, 62)
		Me.txtMinHR.MaxLength = 4
		Me.txtMinHR.Name = "txtMinHR"
		Me.txtMinHR.Size = New System.Drawing.Size(33, 20)
		Me.txtMinHR.TabIndex = 8
		'
		'lblMinPPT
		'
		Me.lblMinPPT.Location = New System.Drawing.Point(8, 42)
		Me.lblMinPPT.Name = "lblMinPPT"
		Me.lblMinPPT.Size = New System.Drawing.Size(65, 16)
		Me.lblMinPPT.TabIndex = 7
		Me.lblMinPPT.Text = "Min PPT:"
		'
		'txtMinPPT
		'
		Me.txtMinPPT.Location = New System.Drawing.Point(76, 38)
		Me.txtMinPPT.MaxLength = 4
		Me.txtMinPPT.Name = "txtMinPPT"
		Me.txtMinPPT.Size = New System.Drawing.Size(33, 20)
		Me.txtMinPPT.TabIndex = 6
		'
		'GroupBox2
		'
		Me.GroupBox2.Controls.Add(Me.cmbTimeframe)
		Me.GroupBox2.Location = New System.Drawing.Point(12, 12)
		Me.GroupBox2.Name = "GroupBox2"
		Me.GroupBox2.Size = New System.Drawing.Size(221, 46)
		Me.GroupBox2.TabIndex = 20
		Me.GroupBox2.TabStop = False
		Me.GroupBox2.Text = "Timeframe"
		'
		'cmbTimeframe
		'
		Me.cmbTimeframe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.cmbTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbTimeframe.FormattingEnabled = True
		Me.cmbTimeframe.Location = New System.Drawing.Point(6, 16)
		Me.cmbTimeframe.Name = "cmbTimeframe"
		Me.cmbTimeframe.Size = New System.Drawing.Size(207, 21)
		Me.cmbTimeframe.TabIndex = 8
		'
		'fraDirection
		'
		Me.fraDirection.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraDirection.Controls.Add(Me.optDirectionShort)
		Me.fraDirection.Controls.Add(Me.optDirectionLong)
		Me.fraDirection.Location = New System.Drawing.Point(239, 12)
		Me.fraDirection.Name = "fraDirection"
		Me.fraDirection.Size = New System.Drawing.Size(308, 46)
		Me.fraDirection.TabIndex = 19
		Me.fraDirection.TabStop = False
		Me.fraDirection.Text = "Direction"
		'
		'optDirectionShort
		'
		Me.optDirectionShort.AutoSize = True
		Me.optDirectionShort.Location = New System.Drawing.Point(123, 17)
		Me.optDirectionShort.Name = "optDirectionShort"
		Me.optDirectionShort.Size = New System.Drawing.Size(50, 17)
		Me.optDirectionShort.TabIndex = 0
		Me.optDirectionShort.TabStop = True
		Me.optDirectionShort.Text = "Short"
		Me.optDirectionShort.UseVisualStyleBackColor = True
		'
		'optDirectionLong
		'
		Me.optDirectionLong.AutoSize = True
		Me.optDirectionLong.Checked = True
		Me.optDirectionLong.Location = New System.Drawing.Point(25, 17)
		Me.optDirectionLong.Name = "optDirectionLong"
		Me.optDirectionLong.Size = New System.Drawing.Size(49, 17)
		Me.optDirectionLong.TabIndex = 0
		Me.optDirectionLong.TabStop = True
		Me.optDirectionLong.Text = "Long"
		Me.optDirectionLong.UseVisualStyleBackColor = True
		'
		'GroupBox3
		'
		Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.GroupBox3.Controls.Add(Me.optAll)
		Me.GroupBox3.Controls.Add(Me.optMajority)
		Me.GroupBox3.Controls.Add(Me.lblPercent)
		Me.GroupBox3.Controls.Add(Me.txtFilterPct)
		Me.GroupBox3.Controls.Add(Me.optPercent)
		Me.GroupBox3.Location = New System.Drawing.Point(539, 468)
		Me.GroupBox3.Name = "GroupBox3"
		Me.GroupBox3.Size = New System.Drawing.Size(535, 82)
		Me.GroupBox3.TabIndex = 22
		Me.GroupBox3.TabStop = False
		Me.GroupBox3.Text = "Voting Method"
		Me.GroupBox3.Visible = False
		'
		'optAll
		'
		Me.optAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.optAll.Location = New System.Drawing.Point(11, 37)
		Me.optAll.Name = "optAll"
		Me.optAll.Size = New System.Drawing.Size(523, 18)
		Me.optAll.TabIndex = 3
		Me.optAll.Text = "All patterns should fire in the desired direction"
		'
		'optMajority
		'
		Me.optMajority.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.optMajority.Location = New System.Drawing.Point(11, 17)
		Me.optMajority.Name = "optMajority"
		Me.optMajority.Size = New System.Drawing.Size(523, 18)
		Me.optMajority.TabIndex = 2
		Me.optMajority.Text = "&Majority of patterns must fire in the desired direction"
		'
		'lblPercent
		'
		Me.lblPercent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.lblPercent.Location = New System.Drawing.Point(120, 61)
		Me.lblPercent.Name = "lblPercent"
		Me.lblPercent.Size = New System.Drawing.Size(389, 16)
		Me.lblPercent.TabIndex = 16
		Me.lblPercent.Text = "% of all patterns must fire in the desired direction"
		'
		'txtFilterPct
		'
		Me.txtFilterPct.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.txtFilterPct.Location = New System.Drawing.Point(74, 57)
		Me.txtFilterPct.MaxLength = 5
		Me.txtFilterPct.Name = "txtFilterPct"
		Me.txtFilterPct.Size = New System.Drawing.Size(40, 20)
		Me.txtFilterPct.TabIndex = 5
		Me.txtFilterPct.Text = "0"
		Me.txtFilterPct.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'optPercent
		'
		Me.optPercent.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.optPercent.Location = New System.Drawing.Point(11, 57)
		Me.optPercent.Name = "optPercent"
		Me.optPercent.Size = New System.Drawing.Size(251, 16)
		Me.optPercent.TabIndex = 4
		Me.optPercent.Text = "At &Least"
		'
		'fraVotingTolerance
		'
		Me.fraVotingTolerance.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
					Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.fraVotingTolerance.Controls.Add(Me.lblBars)
		Me.fraVotingTolerance.Controls.Add(Me.txtVotingTolerance)
		Me.fraVotingTolerance.Controls.Add(Me.lblVotingTolerance)
		Me.fraVotingTolerance.Location = New System.Drawing.Point(339, 473)
		Me.fraVotingTolerance.Name = "fraVotingTolerance"
		Me.fraVotingTolerance.Size = New System.Drawing.Size(535, 46)
		Me.fraVotingTolerance.TabIndex = 21
		Me.fraVotingTolerance.TabStop = False
		Me.fraVotingTolerance.Text = "Tolerance"
		Me.fraVotingTolerance.Visible = False
		'
		'lblBars
		'
		Me.lblBars.Location = New System.Drawing.Point(160, 21)
		Me.lblBars.Name = "lblBars"
		Me.lblBars.Size = New System.Drawing.Size(112, 16)
		Me.lblBars.TabIndex = 17
		Me.lblBars.Text = "bars"
		'
		'txtVotingTolerance
		'
		Me.txtVotingTolerance.Location = New System.Drawing.Point(112, 17)
		Me.txtVotingTolerance.MaxLength = 5
		Me.txtVotingTolerance.Name = "txtVotingTolerance"
		Me.txtVotingTolerance.Size = New System.Drawing.Size(40, 20)
		Me.txtVotingTolerance.TabIndex = 0
		Me.txtVotingTolerance.Text = "0"
		Me.txtVotingTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'lblVotingTolerance
		'
		Me.lblVotingTolerance.Location = New System.Drawing.Point(8, 20)
		Me.lblVotingTolerance.Name = "lblVotingTolerance"
		Me.lblVotingTolerance.Size = New System.Drawing.Size(96, 16)
		Me.lblVotingTolerance.TabIndex = 2
		Me.lblVotingTolerance.Text = "Lookback period:"
		'
		'btnCancel
		'
		Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.btnCancel.Location = New System.Drawing.Point(473, 445)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(74, 25)
		Me.btnCancel.TabIndex = 23
		Me.btnCancel.Text = "Cancel"
		Me.btnCancel.UseVisualStyleBackColor = True
		'
		'btnOK
		'
		Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.btnOK.Location = New System.Drawing.Point(393, 445)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(74, 25)
		Me.btnOK.TabIndex = 24
		Me.btnOK.Text = "OK"
		Me.btnOK.UseVisualStyleBackColor = True
		'
		'GroupBox4
		'
		Me.GroupBox4.Controls.Add(Me.chkPower5)
		Me.GroupBox4.Controls.Add(Me.chkPower4)
		Me.GroupBox4.Controls.Add(Me.chkPower3)
		Me.GroupBox4.Controls.Add(Me.chkPower2)
		Me.GroupBox4.Controls.Add(Me.chkPower1)
		Me.GroupBox4.Location = New System.Drawing.Point(12, 64)
		Me.GroupBox4.Name = "GroupBox4"
		Me.GroupBox4.Size = New System.Drawing.Size(221, 47)
		Me.GroupBox4.TabIndex = 25
		Me.GroupBox4.TabStop = False
		Me.GroupBox4.Text = "Strength"
		'
		'chkPower5
		'
		Me.chkPower5.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPower5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPower5.Location = New System.Drawing.Point(142, 17)
		Me.chkPower5.Name = "chkPower5"
		Me.chkPower5.Size = New System.Drawing.Size(24, 24)
		Me.chkPower5.TabIndex = 15
		Me.chkPower5.Text = "5"
		'
		'chkPower4
		'
		Me.chkPower4.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPower4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPower4.Location = New System.Drawing.Point(119, 17)
		Me.chkPower4.Name = "chkPower4"
		Me.chkPower4.Size = New System.Drawing.Size(24, 24)
		Me.chkPower4.TabIndex = 14
		Me.chkPower4.Text = "4"
		'
		'chkPower3
		'
		Me.chkPower3.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPower3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPower3.Location = New System.Drawing.Point(96, 17)
		Me.chkPower3.Name = "chkPower3"
		Me.chkPower3.Size = New System.Drawing.Size(24, 24)
		Me.chkPower3.TabIndex = 13
		Me.chkPower3.Text = "3"
		'
		'chkPower2
		'
		Me.chkPower2.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPower2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPower2.Location = New System.Drawing.Point(73, 17)
		Me.chkPower2.Name = "chkPower2"
		Me.chkPower2.Size = New System.Drawing.Size(24, 24)
		Me.chkPower2.TabIndex = 12
		Me.chkPower2.Text = "2"
		'
		'chkPower1
		'
		Me.chkPower1.Appearance = System.Windows.Forms.Appearance.Button
		Me.chkPower1.Checked = True
		Me.chkPower1.CheckState = System.Windows.Forms.CheckState.Checked
		Me.chkPower1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkPower1.Location = New System.Drawing.Point(50, 17)
		Me.chkPower1.Name = "chkPower1"
		Me.chkPower1.Size = New System.Drawing.Size(24, 24)
		Me.chkPower1.TabIndex = 11
		Me.chkPower1.Text = "1"
		'
		'GroupBox5
		'
		Me.GroupBox5.Controls.Add(Me.Label2)
		Me.GroupBox5.Controls.Add(Me.Label1)
		Me.GroupBox5.Controls.Add(Me.txtBarsBack)
		Me.GroupBox5.Location = New System.Drawing.Point(243, 67)
		Me.GroupBox5.Name = "GroupBox5"
		Me.GroupBox5.Size = New System.Drawing.Size(289, 44)
		Me.GroupBox5.TabIndex = 26
		Me.GroupBox5.TabStop = False
		Me.GroupBox5.Text = "Right Edge Settings"
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Location = New System.Drawing.Point(254, 21)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(27, 13)
		Me.Label2.TabIndex = 2
		Me.Label2.Text = "bars"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(11, 21)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(199, 13)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Only Use Patterns Found Within the Last"
		'
		'txtBarsBack
		'
		Me.txtBarsBack.Location = New System.Drawing.Point(210, 18)
		Me.txtBarsBack.Name = "txtBarsBack"
		Me.txtBarsBack.Size = New System.Drawing.Size(42, 20)
		Me.txtBarsBack.TabIndex = 0
		Me.txtBarsBack.Text = "10"
		'
		'frmPatternCriteria
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.ClientSize = New System.Drawing.Size(559, 475)
		Me.Controls.Add(Me.GroupBox5)
		Me.Controls.Add(Me.GroupBox4)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.GroupBox3)
		Me.Controls.Add(Me.fraVotingTolerance)
		Me.Controls.Add(Me.GroupBox2)
		Me.Controls.Add(Me.fraDirection)
		Me.Controls.Add(Me.fraFilter)
		Me.Controls.Add(Me.GroupBox1)
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmPatternCriteria"
		Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
		Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
		Me.Text = "Pattern Criteria"
		CType(Me.tdbPatterns, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.tdbSubPatterns, System.ComponentModel.ISupportInitialize).EndInit()
		Me.GroupBox1.ResumeLayout(False)
		Me.GroupBox1.PerformLayout()
		Me.fraFilter.ResumeLayout(False)
		Me.fraFilter.PerformLayout()
		Me.GroupBox2.ResumeLayout(False)
		Me.fraDirection.ResumeLayout(False)
		Me.fraDirection.PerformLayout()
		Me.GroupBox3.ResumeLayout(False)
		Me.GroupBox3.PerformLayout()
		Me.fraVotingTolerance.ResumeLayout(False)
		Me.fraVotingTolerance.PerformLayout()
		Me.GroupBox4.ResumeLayout(False)
		Me.GroupBox5.ResumeLayout(False)
		Me.GroupBox5.PerformLayout()
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents tdbPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
	Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents dlgColor As System.Windows.Forms.ColorDialog
    Friend WithEvents tdbSubPatterns As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinNum As System.Windows.Forms.Label
	Friend WithEvents txtMinNum As System.Windows.Forms.TextBox
    Friend WithEvents fraFilter As System.Windows.Forms.GroupBox
    Friend WithEvents lblMinPPT As System.Windows.Forms.Label
    Friend WithEvents txtMinPPT As System.Windows.Forms.TextBox
    Friend WithEvents lblMinHR As System.Windows.Forms.Label
    Friend WithEvents txtMinHR As System.Windows.Forms.TextBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents lblMaxADD As System.Windows.Forms.Label
    Friend WithEvents txtMaxADD As System.Windows.Forms.TextBox
    Friend WithEvents lblMinAPR As System.Windows.Forms.Label
    Friend WithEvents txtMinAPR As System.Windows.Forms.TextBox
    Friend WithEvents lblPatternsFound As System.Windows.Forms.Label
    Friend WithEvents lblNumPatterns As System.Windows.Forms.Label
	Friend WithEvents cmdRestore As System.Windows.Forms.Button
	Friend WithEvents chkFilterAll As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents fraDirection As System.Windows.Forms.GroupBox
    Friend WithEvents optDirectionShort As System.Windows.Forms.RadioButton
    Friend WithEvents optDirectionLong As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents optAll As System.Windows.Forms.RadioButton
    Friend WithEvents optMajority As System.Windows.Forms.RadioButton
    Friend WithEvents lblPercent As System.Windows.Forms.Label
    Friend WithEvents txtFilterPct As System.Windows.Forms.TextBox
    Friend WithEvents optPercent As System.Windows.Forms.RadioButton
    Friend WithEvents fraVotingTolerance As System.Windows.Forms.GroupBox
    Friend WithEvents lblBars As System.Windows.Forms.Label
    Friend WithEvents txtVotingTolerance As System.Windows.Forms.TextBox
    Friend WithEvents lblVotingTolerance As System.Windows.Forms.Label
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
	Friend WithEvents chkLong As System.Windows.Forms.CheckBox
	Friend WithEvents chkMedium As System.Windows.Forms.CheckBox
    Friend WithEvents chkShort As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkPower5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPower4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPower3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPower2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkPower1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBarsBack As System.Windows.Forms.TextBox
	Friend WithEvents chkAllMainPatterns As System.Windows.Forms.CheckBox
	Friend WithEvents chkAllSubpatterns As System.Windows.Forms.CheckBox

End Class
