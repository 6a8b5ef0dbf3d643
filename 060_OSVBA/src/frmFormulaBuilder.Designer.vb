<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFormulaBuilder
    Inherits EldeLin.frmBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents cmbTimeframe As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeframe As System.Windows.Forms.Label
    Friend WithEvents fraSettings As System.Windows.Forms.GroupBox
    Friend WithEvents pnlTradingSession As System.Windows.Forms.Panel
    Friend WithEvents optPostMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optPreMarket As System.Windows.Forms.RadioButton
    Friend WithEvents optRTH As System.Windows.Forms.RadioButton
    Friend WithEvents cmdSymbolPos As System.Windows.Forms.Button
    Friend WithEvents chkCurrentSessionOnly As System.Windows.Forms.CheckBox
    Friend WithEvents cmdApply As System.Windows.Forms.Button
    Friend WithEvents grpTechnicalFormula As System.Windows.Forms.GroupBox
    Friend WithEvents grpFormulaBuildingBlocks As System.Windows.Forms.GroupBox
    Friend WithEvents chkLongNames As System.Windows.Forms.CheckBox
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdSaveToLibrary As System.Windows.Forms.Button
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents chkInsertParams As System.Windows.Forms.CheckBox
    Friend WithEvents cmdInsertBlock As System.Windows.Forms.Button
    Friend WithEvents cmdOR As System.Windows.Forms.Button
    Friend WithEvents cmdAND As System.Windows.Forms.Button
    Friend WithEvents cmdGreaterThan As System.Windows.Forms.Button
    Friend WithEvents cmdGreaterThanEqual As System.Windows.Forms.Button
    Friend WithEvents cmdSubtract As System.Windows.Forms.Button
    Friend WithEvents cmdEquals As System.Windows.Forms.Button
    Friend WithEvents cmdAdd As System.Windows.Forms.Button
    Friend WithEvents cmdMultiply As System.Windows.Forms.Button
    Friend WithEvents cmdLessThan As System.Windows.Forms.Button
    Friend WithEvents cmdLessThanEqual As System.Windows.Forms.Button
    Friend WithEvents cmdDivide As System.Windows.Forms.Button
    Friend WithEvents lblEditorSizeSaveAs As System.Windows.Forms.Label
    Friend WithEvents txtDescription As System.Windows.Forms.TextBox
    Friend WithEvents cmdSaveAs As System.Windows.Forms.Button
    Friend WithEvents lblEditorSizePrimary As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents cmdSymbol As System.Windows.Forms.Button
    Friend WithEvents ctlBuildingBlocks As OSVBA.ctlFormulaBuildingBlocks
    Friend WithEvents chkCodeOnly As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFormulaBuilder))
        Me.cmdApply = New System.Windows.Forms.Button
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grpTechnicalFormula = New System.Windows.Forms.GroupBox
        Me.cmdOR = New System.Windows.Forms.Button
        Me.cmdAND = New System.Windows.Forms.Button
        Me.cmdGreaterThan = New System.Windows.Forms.Button
        Me.cmdGreaterThanEqual = New System.Windows.Forms.Button
        Me.cmdSaveToLibrary = New System.Windows.Forms.Button
        Me.cmdSubtract = New System.Windows.Forms.Button
        Me.cmdEquals = New System.Windows.Forms.Button
        Me.cmdAdd = New System.Windows.Forms.Button
        Me.cmdMultiply = New System.Windows.Forms.Button
        Me.cmdLessThan = New System.Windows.Forms.Button
        Me.cmdLessThanEqual = New System.Windows.Forms.Button
        Me.lblDescription = New System.Windows.Forms.Label
        Me.cmdDivide = New System.Windows.Forms.Button
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblEditorSizeSaveAs = New System.Windows.Forms.Label
        Me.lblEditorSizePrimary = New System.Windows.Forms.Label
        Me.grpFormulaBuildingBlocks = New System.Windows.Forms.GroupBox
        Me.chkCodeOnly = New System.Windows.Forms.CheckBox
        Me.ctlBuildingBlocks = New OSVBA.ctlFormulaBuildingBlocks
        Me.cmdInsertBlock = New System.Windows.Forms.Button
        Me.chkInsertParams = New System.Windows.Forms.CheckBox
        Me.chkLongNames = New System.Windows.Forms.CheckBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.cmdSaveAs = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.fraSettings = New System.Windows.Forms.GroupBox()
        Me.pnlTradingSession = New System.Windows.Forms.Panel()
        Me.optRTH = New System.Windows.Forms.RadioButton()
        Me.optPostMarket = New System.Windows.Forms.RadioButton()
        Me.optPreMarket = New System.Windows.Forms.RadioButton()
        Me.chkCurrentSessionOnly = New System.Windows.Forms.CheckBox()
        Me.lblTimeframe = New System.Windows.Forms.Label()
        Me.cmbTimeframe = New System.Windows.Forms.ComboBox()
        Me.cmdSymbol = New System.Windows.Forms.Button()
        Me.cmdSymbolPos = New System.Windows.Forms.Button()
        Me.grpTechnicalFormula.SuspendLayout()
        Me.grpFormulaBuildingBlocks.SuspendLayout()
        Me.fraSettings.SuspendLayout()
        Me.pnlTradingSession.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmdApply
        '
        Me.cmdApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdApply.Location = New System.Drawing.Point(472, 385)
        Me.cmdApply.Name = "cmdApply"
        Me.cmdApply.Size = New System.Drawing.Size(75, 23)
        Me.cmdApply.TabIndex = 14
        Me.cmdApply.Text = "Apply"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(552, 385)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.Size = New System.Drawing.Size(75, 23)
        Me.cmdCancel.TabIndex = 13
        Me.cmdCancel.Text = "Cancel"
        '
        'grpTechnicalFormula
        '
        Me.grpTechnicalFormula.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdOR)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdAND)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdGreaterThan)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdGreaterThanEqual)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdSaveToLibrary)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdSubtract)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdEquals)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdAdd)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdMultiply)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdLessThan)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdLessThanEqual)
        Me.grpTechnicalFormula.Controls.Add(Me.lblDescription)
        Me.grpTechnicalFormula.Controls.Add(Me.cmdDivide)
        Me.grpTechnicalFormula.Controls.Add(Me.txtDescription)
        Me.grpTechnicalFormula.Controls.Add(Me.lblEditorSizeSaveAs)
        Me.grpTechnicalFormula.Controls.Add(Me.lblEditorSizePrimary)
        Me.grpTechnicalFormula.Location = New System.Drawing.Point(4, 55)
        Me.grpTechnicalFormula.Name = "grpTechnicalFormula"
        Me.grpTechnicalFormula.Size = New System.Drawing.Size(472, 325)
        Me.grpTechnicalFormula.TabIndex = 9
        Me.grpTechnicalFormula.TabStop = False
        Me.grpTechnicalFormula.Text = "Formula"
        '
        'cmdOR
        '
        Me.cmdOR.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOR.Location = New System.Drawing.Point(363, 16)
        Me.cmdOR.Name = "cmdOR"
        Me.cmdOR.Size = New System.Drawing.Size(39, 26)
        Me.cmdOR.TabIndex = 26
        Me.cmdOR.Text = "OR"
        '
        'cmdAND
        '
        Me.cmdAND.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAND.Location = New System.Drawing.Point(323, 16)
        Me.cmdAND.Name = "cmdAND"
        Me.cmdAND.Size = New System.Drawing.Size(40, 26)
        Me.cmdAND.TabIndex = 25
        Me.cmdAND.Text = "AND"
        '
        'cmdGreaterThan
        '
        Me.cmdGreaterThan.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGreaterThan.Location = New System.Drawing.Point(276, 16)
        Me.cmdGreaterThan.Name = "cmdGreaterThan"
        Me.cmdGreaterThan.Size = New System.Drawing.Size(30, 26)
        Me.cmdGreaterThan.TabIndex = 24
        Me.cmdGreaterThan.Text = ">"
        '
        'cmdGreaterThanEqual
        '
        Me.cmdGreaterThanEqual.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdGreaterThanEqual.Location = New System.Drawing.Point(246, 16)
        Me.cmdGreaterThanEqual.Name = "cmdGreaterThanEqual"
        Me.cmdGreaterThanEqual.Size = New System.Drawing.Size(30, 26)
        Me.cmdGreaterThanEqual.TabIndex = 23
        Me.cmdGreaterThanEqual.Text = ">="
        '
        'cmdSaveToLibrary
        '
        Me.cmdSaveToLibrary.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveToLibrary.Location = New System.Drawing.Point(372, 291)
        Me.cmdSaveToLibrary.Name = "cmdSaveToLibrary"
        Me.cmdSaveToLibrary.Size = New System.Drawing.Size(92, 23)
        Me.cmdSaveToLibrary.TabIndex = 3
        Me.cmdSaveToLibrary.Text = "Save to Library"
        '
        'cmdSubtract
        '
        Me.cmdSubtract.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSubtract.Location = New System.Drawing.Point(62, 16)
        Me.cmdSubtract.Name = "cmdSubtract"
        Me.cmdSubtract.Size = New System.Drawing.Size(26, 26)
        Me.cmdSubtract.TabIndex = 17
        Me.cmdSubtract.Text = "-"
        '
        'cmdEquals
        '
        Me.cmdEquals.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdEquals.Location = New System.Drawing.Point(216, 16)
        Me.cmdEquals.Name = "cmdEquals"
        Me.cmdEquals.Size = New System.Drawing.Size(30, 26)
        Me.cmdEquals.TabIndex = 22
        Me.cmdEquals.Text = "="
        '
        'cmdAdd
        '
        Me.cmdAdd.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdAdd.Location = New System.Drawing.Point(36, 16)
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Size = New System.Drawing.Size(26, 26)
        Me.cmdAdd.TabIndex = 16
        Me.cmdAdd.Text = "+"
        '
        'cmdMultiply
        '
        Me.cmdMultiply.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdMultiply.Location = New System.Drawing.Point(88, 16)
        Me.cmdMultiply.Name = "cmdMultiply"
        Me.cmdMultiply.Size = New System.Drawing.Size(26, 26)
        Me.cmdMultiply.TabIndex = 18
        Me.cmdMultiply.Text = "*"
        '
        'cmdLessThan
        '
        Me.cmdLessThan.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLessThan.Location = New System.Drawing.Point(156, 16)
        Me.cmdLessThan.Name = "cmdLessThan"
        Me.cmdLessThan.Size = New System.Drawing.Size(30, 26)
        Me.cmdLessThan.TabIndex = 20
        Me.cmdLessThan.Text = "<"
        '
        'cmdLessThanEqual
        '
        Me.cmdLessThanEqual.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdLessThanEqual.Location = New System.Drawing.Point(186, 16)
        Me.cmdLessThanEqual.Name = "cmdLessThanEqual"
        Me.cmdLessThanEqual.Size = New System.Drawing.Size(30, 26)
        Me.cmdLessThanEqual.TabIndex = 21
        Me.cmdLessThanEqual.Text = "<="
        '
        'lblDescription
        '
        Me.lblDescription.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDescription.Location = New System.Drawing.Point(10, 263)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(132, 16)
        Me.lblDescription.TabIndex = 28
        Me.lblDescription.Text = "Description (Optional):"
        Me.lblDescription.Visible = False
        '
        'cmdDivide
        '
        Me.cmdDivide.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdDivide.Location = New System.Drawing.Point(114, 16)
        Me.cmdDivide.Name = "cmdDivide"
        Me.cmdDivide.Size = New System.Drawing.Size(26, 26)
        Me.cmdDivide.TabIndex = 19
        Me.cmdDivide.Text = "/"
        '
        'txtDescription
        '
        Me.txtDescription.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtDescription.Location = New System.Drawing.Point(8, 281)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(456, 36)
        Me.txtDescription.TabIndex = 27
        Me.txtDescription.Visible = False
        '
        'lblEditorSizeSaveAs
        '
        Me.lblEditorSizeSaveAs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEditorSizeSaveAs.BackColor = System.Drawing.SystemColors.Window
        Me.lblEditorSizeSaveAs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEditorSizeSaveAs.Location = New System.Drawing.Point(8, 44)
        Me.lblEditorSizeSaveAs.Name = "lblEditorSizeSaveAs"
        Me.lblEditorSizeSaveAs.Size = New System.Drawing.Size(456, 202)
        Me.lblEditorSizeSaveAs.TabIndex = 4
        Me.lblEditorSizeSaveAs.Visible = False
        '
        'lblEditorSizePrimary
        '
        Me.lblEditorSizePrimary.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblEditorSizePrimary.BackColor = System.Drawing.SystemColors.Window
        Me.lblEditorSizePrimary.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblEditorSizePrimary.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEditorSizePrimary.ForeColor = System.Drawing.Color.Red
        Me.lblEditorSizePrimary.Location = New System.Drawing.Point(8, 44)
        Me.lblEditorSizePrimary.Name = "lblEditorSizePrimary"
        Me.lblEditorSizePrimary.Size = New System.Drawing.Size(456, 241)
        Me.lblEditorSizePrimary.TabIndex = 29
        Me.lblEditorSizePrimary.Text = "lblEditorSizePrimary - Used to size the editor when using regular mode"
        Me.lblEditorSizePrimary.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblEditorSizePrimary.Visible = False
        '
        'grpFormulaBuildingBlocks
        '
        Me.grpFormulaBuildingBlocks.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpFormulaBuildingBlocks.Controls.Add(Me.chkCodeOnly)
        Me.grpFormulaBuildingBlocks.Controls.Add(Me.ctlBuildingBlocks)
        Me.grpFormulaBuildingBlocks.Controls.Add(Me.cmdInsertBlock)
        Me.grpFormulaBuildingBlocks.Location = New System.Drawing.Point(488, 55)
        Me.grpFormulaBuildingBlocks.Name = "grpFormulaBuildingBlocks"
        Me.grpFormulaBuildingBlocks.Size = New System.Drawing.Size(220, 325)
        Me.grpFormulaBuildingBlocks.TabIndex = 12
        Me.grpFormulaBuildingBlocks.TabStop = False
        Me.grpFormulaBuildingBlocks.Text = "Insert Formula Building Blocks"
        '
        'chkCodeOnly
        '
        Me.chkCodeOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkCodeOnly.Location = New System.Drawing.Point(10, 294)
        Me.chkCodeOnly.Name = "chkCodeOnly"
        Me.chkCodeOnly.Size = New System.Drawing.Size(120, 24)
        Me.chkCodeOnly.TabIndex = 4
        Me.chkCodeOnly.Text = "Insert Code Only"
        Me.chkCodeOnly.Visible = False
        '
        'ctlBuildingBlocks
        '
        Me.ctlBuildingBlocks.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    Or System.Windows.Forms.AnchorStyles.None), System.Windows.Forms.AnchorStyles)
        Me.ctlBuildingBlocks.InsertCodeOnly = False
        Me.ctlBuildingBlocks.InsertLongNames = False
        Me.ctlBuildingBlocks.InsertParameters = False
        Me.ctlBuildingBlocks.Location = New System.Drawing.Point(8, 20)
        Me.ctlBuildingBlocks.Name = "ctlBuildingBlocks"
        Me.ctlBuildingBlocks.Size = New System.Drawing.Size(204, 268)
        Me.ctlBuildingBlocks.TabIndex = 3
        Me.ctlBuildingBlocks.UserType = Editor.Enums.UserType.EndUser
        '
        'cmdInsertBlock
        '
        Me.cmdInsertBlock.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdInsertBlock.Location = New System.Drawing.Point(136, 294)
        Me.cmdInsertBlock.Name = "cmdInsertBlock"
        Me.cmdInsertBlock.Size = New System.Drawing.Size(76, 23)
        Me.cmdInsertBlock.TabIndex = 2
        Me.cmdInsertBlock.Text = "Insert"
        '
        'chkInsertParams
        '
        Me.chkInsertParams.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkInsertParams.Checked = True
        Me.chkInsertParams.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkInsertParams.Location = New System.Drawing.Point(132, 385)
        Me.chkInsertParams.Name = "chkInsertParams"
        Me.chkInsertParams.Size = New System.Drawing.Size(114, 24)
        Me.chkInsertParams.TabIndex = 11
        Me.chkInsertParams.Text = "Insert Parameters"
        '
        'chkLongNames
        '
        Me.chkLongNames.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkLongNames.Location = New System.Drawing.Point(6, 385)
        Me.chkLongNames.Name = "chkLongNames"
        Me.chkLongNames.Size = New System.Drawing.Size(120, 24)
        Me.chkLongNames.TabIndex = 10
        Me.chkLongNames.Text = "Insert Long Names"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(633, 385)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 15
        Me.cmdOK.Text = "OK"
        '
        'cmdSaveAs
        '
        Me.cmdSaveAs.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSaveAs.Location = New System.Drawing.Point(632, 386)
        Me.cmdSaveAs.Name = "cmdSaveAs"
        Me.cmdSaveAs.Size = New System.Drawing.Size(75, 23)
        Me.cmdSaveAs.TabIndex = 16
        Me.cmdSaveAs.Text = "Save"
        Me.cmdSaveAs.Visible = False
        '
        'fraSettings
        '
        Me.fraSettings.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.fraSettings.Controls.Add(Me.pnlTradingSession)
        Me.fraSettings.Controls.Add(Me.chkCurrentSessionOnly)
        Me.fraSettings.Controls.Add(Me.lblTimeframe)
        Me.fraSettings.Controls.Add(Me.cmbTimeframe)
        Me.fraSettings.Controls.Add(Me.cmdSymbol)
        Me.fraSettings.Location = New System.Drawing.Point(6, 3)
        Me.fraSettings.Name = "fraSettings"
        Me.fraSettings.Size = New System.Drawing.Size(702, 50)
        Me.fraSettings.TabIndex = 23
        Me.fraSettings.TabStop = False
        Me.fraSettings.Text = "Settings"
        '
        'pnlTradingSession
        '
        Me.pnlTradingSession.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlTradingSession.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTradingSession.Controls.Add(Me.optRTH)
        Me.pnlTradingSession.Controls.Add(Me.optPostMarket)
        Me.pnlTradingSession.Controls.Add(Me.optPreMarket)
        Me.pnlTradingSession.Location = New System.Drawing.Point(381, 16)
        Me.pnlTradingSession.Name = "pnlTradingSession"
        Me.pnlTradingSession.Size = New System.Drawing.Size(317, 27)
        Me.pnlTradingSession.TabIndex = 29
        Me.pnlTradingSession.Visible = False
        '
        'optRTH
        '
        Me.optRTH.AutoSize = True
        Me.optRTH.Checked = True
        Me.optRTH.Location = New System.Drawing.Point(9, 4)
        Me.optRTH.Name = "optRTH"
        Me.optRTH.Size = New System.Drawing.Size(132, 17)
        Me.optRTH.TabIndex = 0
        Me.optRTH.TabStop = True
        Me.optRTH.Text = "Regular Trading Hours"
        Me.optRTH.UseVisualStyleBackColor = True
        '
        'optPostMarket
        '
        Me.optPostMarket.AutoSize = True
        Me.optPostMarket.Location = New System.Drawing.Point(233, 4)
        Me.optPostMarket.Name = "optPostMarket"
        Me.optPostMarket.Size = New System.Drawing.Size(82, 17)
        Me.optPostMarket.TabIndex = 0
        Me.optPostMarket.Text = "Post-Market"
        Me.optPostMarket.UseVisualStyleBackColor = True
        '
        'optPreMarket
        '
        Me.optPreMarket.AutoSize = True
        Me.optPreMarket.Location = New System.Drawing.Point(147, 4)
        Me.optPreMarket.Name = "optPreMarket"
        Me.optPreMarket.Size = New System.Drawing.Size(77, 17)
        Me.optPreMarket.TabIndex = 0
        Me.optPreMarket.Text = "Pre-Market"
        Me.optPreMarket.UseVisualStyleBackColor = True
        '
        'chkCurrentSessionOnly
        '
        Me.chkCurrentSessionOnly.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCurrentSessionOnly.AutoSize = True
        Me.chkCurrentSessionOnly.Location = New System.Drawing.Point(232, 22)
        Me.chkCurrentSessionOnly.Name = "chkCurrentSessionOnly"
        Me.chkCurrentSessionOnly.Size = New System.Drawing.Size(146, 17)
        Me.chkCurrentSessionOnly.TabIndex = 26
        Me.chkCurrentSessionOnly.Text = "Use Current Session Only"
        Me.chkCurrentSessionOnly.UseVisualStyleBackColor = True
        Me.chkCurrentSessionOnly.Visible = False
        '
        'lblTimeframe
        '
        Me.lblTimeframe.AutoSize = True
        Me.lblTimeframe.Location = New System.Drawing.Point(80, 23)
        Me.lblTimeframe.Name = "lblTimeframe"
        Me.lblTimeframe.Size = New System.Drawing.Size(59, 13)
        Me.lblTimeframe.TabIndex = 25
        Me.lblTimeframe.Text = "Timeframe:"
        '
        'cmbTimeframe
        '
        Me.cmbTimeframe.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTimeframe.FormattingEnabled = True
        Me.cmbTimeframe.Location = New System.Drawing.Point(141, 20)
        Me.cmbTimeframe.Name = "cmbTimeframe"
        Me.cmbTimeframe.Size = New System.Drawing.Size(81, 21)
        Me.cmbTimeframe.TabIndex = 24
        '
        'cmdSymbol
        '
        Me.cmdSymbol.Location = New System.Drawing.Point(10, 18)
        Me.cmdSymbol.Name = "cmdSymbol"
        Me.cmdSymbol.Size = New System.Drawing.Size(70, 23)
        Me.cmdSymbol.TabIndex = 23
        Me.cmdSymbol.Text = "Symbol..."
        '
        'cmdSymbolPos
        '
        Me.cmdSymbolPos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdSymbolPos.Location = New System.Drawing.Point(397, 385)
        Me.cmdSymbolPos.Name = "cmdSymbolPos"
        Me.cmdSymbolPos.Size = New System.Drawing.Size(70, 23)
        Me.cmdSymbolPos.TabIndex = 14
        Me.cmdSymbolPos.Text = "SymbolPos"
        Me.cmdSymbolPos.Visible = False
        '
        'frmFormulaBuilder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(712, 413)
        Me.Controls.Add(Me.fraSettings)
        Me.Controls.Add(Me.chkInsertParams)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.cmdSymbolPos)
        Me.Controls.Add(Me.cmdApply)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.grpTechnicalFormula)
        Me.Controls.Add(Me.grpFormulaBuildingBlocks)
        Me.Controls.Add(Me.chkLongNames)
        Me.Controls.Add(Me.cmdSaveAs)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(728, 350)
        Me.Name = "frmFormulaBuilder"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Formula Builder"
        Me.grpTechnicalFormula.ResumeLayout(False)
        Me.grpTechnicalFormula.PerformLayout()
        Me.grpFormulaBuildingBlocks.ResumeLayout(False)
        Me.fraSettings.ResumeLayout(False)
        Me.fraSettings.PerformLayout()
        Me.pnlTradingSession.ResumeLayout(False)
        Me.pnlTradingSession.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
