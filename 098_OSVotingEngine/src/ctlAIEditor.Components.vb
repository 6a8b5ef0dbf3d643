' Lays out the input editor control and sets its tooltips. It has a main grid of inputs with
' Delete, Edit and Condition buttons, a toolbar whose single Add drop-down offers System,
' Measurement, Boolean, Symbol, Commodity Group and Filter, Disable Gene and Preserve Gene
' checkboxes, and a smaller frequency-domain grid over the main one. A copy, paste and import menu
' is built here but not attached to any control. A finished cell edit raises AddNewInput(True). A
' click on the Add button's body opens the same menu that its arrow opens.
Imports System.Runtime.InteropServices
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports WelmeLor.clsOSSystem
Imports WelmeLor.modSystem
Imports OSUtility.modAITypes

Partial Public Class ctlAIEditor
    Inherits EldeLin.ctlBase

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlAIEditor))
        Me.tdbAIEditor = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.cmdDelete = New System.Windows.Forms.Button()
        Me.cmdEdit = New System.Windows.Forms.Button()
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me.cmdAdd = New System.Windows.Forms.ToolBarButton()
        Me.mnuAdd = New System.Windows.Forms.ContextMenu()
        Me.mnuSystem = New System.Windows.Forms.MenuItem()
        Me.mnuMeasurement = New System.Windows.Forms.MenuItem()
        Me.mnuBoolean = New System.Windows.Forms.MenuItem()
        Me.mnuSymbol = New System.Windows.Forms.MenuItem()
        Me.mnuGroup = New System.Windows.Forms.MenuItem()
        Me.mnuAddFilter = New System.Windows.Forms.MenuItem()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.mnuCopyPaste = New System.Windows.Forms.ContextMenu()
        Me.mnuCopy = New System.Windows.Forms.MenuItem()
        Me.mnuPaste = New System.Windows.Forms.MenuItem()
        Me.mnuImport = New System.Windows.Forms.MenuItem()
        Me.chkDisable = New System.Windows.Forms.CheckBox()
        Me.cmdCondition = New System.Windows.Forms.Button()
        Me.tdbFrequencyDomain = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.chkPreserveGene = New System.Windows.Forms.CheckBox()
        CType(Me.tdbAIEditor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.tdbFrequencyDomain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tdbAIEditor
        '
        Me.tdbAIEditor.AllowArrows = False
        Me.tdbAIEditor.AllowColMove = False
        Me.tdbAIEditor.AllowColSelect = False
        Me.tdbAIEditor.AllowFilter = False
        Me.tdbAIEditor.AllowRowSelect = False
        Me.tdbAIEditor.AllowSort = False
        Me.tdbAIEditor.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbAIEditor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbAIEditor.ExtendRightColumn = True
        Me.tdbAIEditor.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbAIEditor.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbAIEditor.Images.Add(CType(resources.GetObject("tdbAIEditor.Images"), System.Drawing.Image))
        Me.tdbAIEditor.Location = New System.Drawing.Point(0, 0)
        Me.tdbAIEditor.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbAIEditor.Name = "tdbAIEditor"
        Me.tdbAIEditor.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbAIEditor.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbAIEditor.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbAIEditor.PrintInfo.PageSettings = CType(resources.GetObject("tdbAIEditor.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbAIEditor.Size = New System.Drawing.Size(428, 212)
        Me.tdbAIEditor.TabIndex = 0
        Me.tdbAIEditor.Text = "S"
        Me.tdbAIEditor.WrapCellPointer = True
        Me.tdbAIEditor.PropBag = resources.GetString("tdbAIEditor.PropBag")
        '
        'cmdDelete
        '
        Me.cmdDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdDelete.Location = New System.Drawing.Point(0, 216)
        Me.cmdDelete.Name = "cmdDelete"
        Me.cmdDelete.Size = New System.Drawing.Size(64, 24)
        Me.cmdDelete.TabIndex = 1
        Me.cmdDelete.Text = "&Delete"
        '
        'cmdEdit
        '
        Me.cmdEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdEdit.Location = New System.Drawing.Point(69, 216)
        Me.cmdEdit.Name = "cmdEdit"
        Me.cmdEdit.Size = New System.Drawing.Size(64, 24)
        Me.cmdEdit.TabIndex = 2
        Me.cmdEdit.Text = "&Edit"
        '
        'ToolBar1
        '
        Me.ToolBar1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.cmdAdd})
        Me.ToolBar1.ButtonSize = New System.Drawing.Size(64, 24)
        Me.ToolBar1.Divider = False
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.Location = New System.Drawing.Point(140, 214)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(100, 34)
        Me.ToolBar1.TabIndex = 3
        Me.ToolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'cmdAdd
        '
        Me.cmdAdd.DropDownMenu = Me.mnuAdd
        Me.cmdAdd.Name = "cmdAdd"
        Me.cmdAdd.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.cmdAdd.Text = "Add"
        '
        'mnuAdd
        '
        Me.mnuAdd.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSystem, Me.mnuMeasurement, Me.mnuBoolean, Me.mnuSymbol, Me.mnuGroup, Me.mnuAddFilter})
        '
        'mnuSystem
        '
        Me.mnuSystem.Index = 0
        Me.mnuSystem.Text = "System"
        '
        'mnuMeasurement
        '
        Me.mnuMeasurement.Index = 1
        Me.mnuMeasurement.Text = "Measurement"
        '
        'mnuBoolean
        '
        Me.mnuBoolean.Index = 2
        Me.mnuBoolean.Text = "Boolean"
        '
        'mnuSymbol
        '
        Me.mnuSymbol.Index = 3
        Me.mnuSymbol.Text = "Symbol"
        '
        'mnuGroup
        '
        Me.mnuGroup.Index = 4
        Me.mnuGroup.Text = "Commodity Group"
        '
        'mnuAddFilter
        '
        Me.mnuAddFilter.Index = 5
        Me.mnuAddFilter.Text = "Filter"
        '
        'mnuCopyPaste
        '
        Me.mnuCopyPaste.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuCopy, Me.mnuPaste, Me.mnuImport})
        '
        'mnuCopy
        '
        Me.mnuCopy.Index = 0
        Me.mnuCopy.Text = "Copy"
        '
        'mnuPaste
        '
        Me.mnuPaste.Index = 1
        Me.mnuPaste.Text = "Paste"
        '
        'mnuImport
        '
        Me.mnuImport.Index = 2
        Me.mnuImport.Text = "Import"
        '
        'chkDisable
        '
        Me.chkDisable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDisable.Location = New System.Drawing.Point(324, 220)
        Me.chkDisable.Name = "chkDisable"
        Me.chkDisable.Size = New System.Drawing.Size(92, 16)
        Me.chkDisable.TabIndex = 4
        Me.chkDisable.Text = "Disable Gene"
        '
        'cmdCondition
        '
        Me.cmdCondition.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdCondition.Location = New System.Drawing.Point(246, 216)
        Me.cmdCondition.Name = "cmdCondition"
        Me.cmdCondition.Size = New System.Drawing.Size(64, 24)
        Me.cmdCondition.TabIndex = 5
        Me.cmdCondition.Text = "&Condition"
        '
        'tdbFrequencyDomain
        '
        Me.tdbFrequencyDomain.AllowArrows = False
        Me.tdbFrequencyDomain.AllowColMove = False
        Me.tdbFrequencyDomain.AllowColSelect = False
        Me.tdbFrequencyDomain.AllowFilter = False
        Me.tdbFrequencyDomain.AllowRowSelect = False
        Me.tdbFrequencyDomain.AllowSort = False
        Me.tdbFrequencyDomain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tdbFrequencyDomain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tdbFrequencyDomain.ExtendRightColumn = True
        Me.tdbFrequencyDomain.FlatStyle = C1.Win.C1TrueDBGrid.FlatModeEnum.Standard
        Me.tdbFrequencyDomain.GroupByCaption = "Drag a column header here to group by that column"
        Me.tdbFrequencyDomain.Images.Add(CType(resources.GetObject("tdbFrequencyDomain.Images"), System.Drawing.Image))
        Me.tdbFrequencyDomain.Location = New System.Drawing.Point(26, 57)
        Me.tdbFrequencyDomain.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.HighlightRow
        Me.tdbFrequencyDomain.Name = "tdbFrequencyDomain"
        Me.tdbFrequencyDomain.PreviewInfo.Location = New System.Drawing.Point(0, 0)
        Me.tdbFrequencyDomain.PreviewInfo.Size = New System.Drawing.Size(0, 0)
        Me.tdbFrequencyDomain.PreviewInfo.ZoomFactor = 75.0R
        Me.tdbFrequencyDomain.PrintInfo.PageSettings = CType(resources.GetObject("tdbFrequencyDomain.PrintInfo.PageSettings"), System.Drawing.Printing.PageSettings)
        Me.tdbFrequencyDomain.Size = New System.Drawing.Size(302, 96)
        Me.tdbFrequencyDomain.TabIndex = 6
        Me.tdbFrequencyDomain.Text = "S"
        Me.tdbFrequencyDomain.WrapCellPointer = True
        Me.tdbFrequencyDomain.PropBag = resources.GetString("tdbFrequencyDomain.PropBag")
        '
        'chkPreserveGene
        '
        Me.chkPreserveGene.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkPreserveGene.Location = New System.Drawing.Point(324, 237)
        Me.chkPreserveGene.Name = "chkPreserveGene"
        Me.chkPreserveGene.Size = New System.Drawing.Size(101, 16)
        Me.chkPreserveGene.TabIndex = 7
        Me.chkPreserveGene.Text = "Preserve Gene"
        '
        'ctlAIEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.Controls.Add(Me.chkPreserveGene)
        Me.Controls.Add(Me.tdbFrequencyDomain)
        Me.Controls.Add(Me.cmdCondition)
        Me.Controls.Add(Me.chkDisable)
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.cmdEdit)
        Me.Controls.Add(Me.cmdDelete)
        Me.Controls.Add(Me.tdbAIEditor)
        Me.Margin = New System.Windows.Forms.Padding(6)
        Me.Name = "ctlAIEditor"
        Me.Size = New System.Drawing.Size(428, 256)
        CType(Me.tdbAIEditor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.tdbFrequencyDomain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' The grid tooltip uses the values of mnAIType and mbGADisplayGeneStats at the time this runs.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        ' Gene statistics text is used only when both conditions hold. CV is St Dev over Delta
        ' Fitness, e.g. 0.5 / 2 = 0.25.
        If mnAIType = enuAIType.eGeneticAlgorithm AndAlso mbGADisplayGeneStats Then
            ' Both cases set a tooltip on the same grid, so whichever branch runs last replaces
            ' the earlier text.
            ToolTip1.SetToolTip(tdbAIEditor, TL("List of genes and statistics for the corresponding rules:\nIterations: Number of training iterations\nDelta Fitness: Effect of all rules using the gene on the average Fitness\nSt Dev: Standard Deviation of Delta Fitness\nCV: Coefficient of Variation (St Dev / DeltaFitness)"))
        Else
            ' Used for every other AI type, and for a genetic algorithm when gene statistics are
            ' not displayed.
            ToolTip1.SetToolTip(Me.tdbAIEditor, TL("Enter input formulas and applicable symbol and signal type."))
        End If
        ' The toolbar holds only the Add button, so this tooltip serves as that button's hint.
        ToolTip1.SetToolTip(Me.ToolBar1, TL("Add an input formula."))
        ' These button tooltips stay the same whatever the AI type.
        ToolTip1.SetToolTip(Me.cmdDelete, TL("Delete the selected input."))
        ToolTip1.SetToolTip(Me.cmdEdit, TL("Edit the selected input."))

    End Sub

#Region "Edit"

    ''' <summary>
    ''' Every completed cell edit raises AddNewInput(True), whichever column was edited.
    ''' </summary>
    Private Sub tdbAIEditor_AfterColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles tdbAIEditor.AfterColEdit

10:     Const sProcName As String = "tdbAIEditor_AfterColEdit"
20:     Dim sMsg As String = ""

30:     Try

40:         RaiseEvent AddNewInput(True)

50:     Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
60:         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
70:     End Try

    End Sub
#End Region

#Region "Add"

    ''' <summary>
    ''' The drop-down button only opens its menu from the arrow, so a click on the button body opens
    ''' mnuAdd here. The point is in this control's coordinates, 2 px below the button, e.g. 214 +
    ''' 24 + 2 = 240.
    ''' </summary>
    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick

10:     Const sProcName As String = "ToolBar1_ButtonClick"
20:     Dim sMsg As String = ""

30:     Try
40:         mnuAdd.Show(Me, New Point(ToolBar1.Left, ToolBar1.Top + ToolBar1.ButtonSize.Height + 2))
50:     Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
60:         LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)
70:     End Try

    End Sub

#End Region

End Class
