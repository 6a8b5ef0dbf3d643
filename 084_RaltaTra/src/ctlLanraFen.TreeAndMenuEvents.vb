' Event handlers for the symbol-list tree, its side panel, the list and folder pop-up menus, the
' criteria library button and the fundamental sort menu. Renames and check-box changes go through
' goSymbolListManager and are then announced with the control's own events (FolderRenamed,
' ListRenamed, ListRecalculated, ListCheckStateChanged). A right-click first selects the node
' under the cursor, so SelectedList and SelectedFolder already describe that node when a menu or
' F2 rename acts on them. Menus with changing content (Move List, Library) are rebuilt each time
' they open. Nearly every handler wraps its body in a Try whose exception filter collects native
' details into sOrg for LogError.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.modMain

Partial Public Class ctlLanraFen
	Inherits EldeLin.ctlVB6UserControlBase
#Region "TreeView Controls"
   ''' <summary>
   ''' Commits an in-place rename. A failed rename cancels the edit and reopens the editor, then
   ''' exits before LabelEdit is switched off, so the user can try again. A successful rename raises
   ''' FolderRenamed or ListRenamed with the item's ID.
   ''' </summary>
   Private Sub moTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles moTreeView.AfterLabelEdit
      Dim sOrg As String = String.Empty
      Try
         ' A Nothing label means the edit produced no new text, so only the list-node re-padding
         ' further down applies.
         If Not e.Label Is Nothing Then
            Dim sLabel As String = e.Label
            If Not SelectedFolder Is Nothing Then
               ' Takes the folder from the edited node rather than from SelectedFolder; the cast
               ' assumes that whenever a folder is selected, the edited node is a folder node.
               Dim oFolder As CSymbolListFolder = DirectCast(e.Node, CNSTreeNodeFolder).Folder
               If sLabel <> oFolder.FolderName Then
                  If Not goSymbolListManager.RenameFolder(oFolder, sLabel) Then
                     e.CancelEdit = True
                     e.Node.BeginEdit()
                     Exit Sub
                  End If
                  RaiseEvent FolderRenamed(oFolder.FolderID)
               End If
            ElseIf TypeOf e.Node Is CNSTreeNodeSymbolList Then
               Dim oList As CSymbolList = DirectCast(e.Node, CNSTreeNodeSymbolList).SymbolList
               If e.Label <> oList.ListName Then
                  If Not goSymbolListManager.RenameList(oList, sLabel) Then
                     e.CancelEdit = True
                     e.Node.BeginEdit()
                     Exit Sub
                  End If
                  ' Reads the name back from the list object, so the node shows the name the
                  ' manager stored rather than the raw typed text.
                  sLabel = oList.ListName
                  RaiseEvent ListRenamed(oList.ListID)
               End If
               ' The node text is set here, with 5000 trailing spaces, and the edit is then
               ' cancelled so the tree does not overwrite it with the unpadded label. Refresh
               ' repaints the new text.
               e.Node.Text = sLabel & New String(" "c, 5000)
               e.CancelEdit = True
               moTreeView.Refresh()
            End If
         ElseIf Not SelectedList Is Nothing Then
            ' Appends the same 5000-space padding to the node's current text and cancels, so the
            ' tree does not apply its own label.
            e.Node.Text = e.Node.Text & New String(" "c, 5000)
            e.CancelEdit = True
         End If
         ' Label editing is switched off after every finished edit; it stays enabled only while a
         ' failed rename is being retried.
         moTreeView.LabelEdit = False
      Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
         LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
      End Try
   End Sub
   ''' <summary>
   ''' Runs before the context menu appears. Selecting the node under the cursor first makes the
   ''' popup handlers and menu commands act on the clicked node, not on the previous selection.
   ''' </summary>
   Private Sub moTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles moTreeView.MouseDown
      Dim sOrg As String = String.Empty
      Try
         If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim oNode As TreeNode = moTreeView.GetNodeAt(e.X, e.Y)
            If Not oNode Is Nothing Then
               moTreeView.SelectedNode = oNode
               ' Folder nodes get the folder menu; any other node type gets the list menu.
               If TypeOf oNode Is CNSTreeNodeFolder Then
                  moTreeView.ContextMenu = mnuFolderMenu
               Else
                  moTreeView.ContextMenu = mnuListMenu
               End If

               ' The flag is set only when the right-click actually hit a node.
               mbSuspendTreeViewMouseMove = True
            End If
         End If
      Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
         LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
      End Try
   End Sub


   Private Sub moTreeView_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles moTreeView.KeyDown
      Dim sOrg As String = String.Empty
      Try
         ' F2 starts a rename. A selected list is checked first, so it takes precedence over a
         ' selected folder.
         If e.KeyCode = Keys.F2 Then
            If Not SelectedList Is Nothing Then
               OnRenameList(Nothing, Nothing)
            ElseIf Not SelectedFolder Is Nothing Then
               OnRenameFolder(Nothing, Nothing)
            End If
         End If
      Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
         LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
      End Try
   End Sub
#End Region
#Region " Screen Control Event Procedures "
   Private Sub pnlTreeViewControls_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlTreeViewControls.Resize
      Dim sOrg As String = String.Empty
      Try
         ' Clamps the panel to at least 360 pixels wide. Setting Width inside Resize raises Resize
         ' again, but that second pass changes nothing because the width is already at least 360.
         pnlTreeViewControls.Width = Math.Max(pnlTreeViewControls.Width, 360)
      Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
         LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
      End Try
   End Sub

   ''' <summary>
   ''' Fires when a list's check box changes. The analysed flag comes from CheckBoxState, while the
   ''' persisted flag and the raised event use the node's Checked property.
   ''' </summary>
   Private Sub ctlNSTreeview_CheckBoxStateChange(ByVal oNodeSymbolList As CNSTreeNodeSymbolList) Handles ctlNSTreeview.CheckBoxStateChange
      Dim sOrg As String = String.Empty
      Try
         Dim oSymbolList As CSymbolList = oNodeSymbolList.SymbolList
         ' Only enuChecked counts as analysed; any other check-box state sets IsAnalyzed to False.
         oSymbolList.IsAnalyzed = oNodeSymbolList.CheckBoxState = enuCheckBoxState.enuChecked
         btnApplyUpdateFrequency.Enabled = oSymbolList.IsAnalyzed
         ' Recalculates before the new state is stored through UpdateAnalyzed, with bForce False.
         ' With server scans on, this call therefore does nothing.
         AnalyzeList(oSymbolList, False)
         goSymbolListManager.UpdateAnalyzed(oNodeSymbolList.SymbolList, oNodeSymbolList.Checked)
         RaiseEvent ListCheckStateChanged(oNodeSymbolList.SymbolList.ListID, oNodeSymbolList.Checked)
      Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
         LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
      End Try
   End Sub

	''' <summary>
	''' When server scans are on, no local work is done; ListRecalculated is raised only when bForce
	''' is True. Otherwise, an analysable, analysed list is processed locally only if BasedOn is "D"
	''' or "M". For example, a list with BasedOn "D" and IsAnalyzed True runs
	''' goSymbolListManager.AnalyzeList, while an unchecked list is skipped.
	''' </summary>
	Private Sub AnalyzeList(ByVal oList As CSymbolList, ByVal bForce As Boolean)
      If gbServerScans Then
         If bForce Then
            RaiseEvent ListRecalculated(oList.ListID)
         End If
      ElseIf oList.IsAnalyzable Then
         If oList.IsAnalyzed Then
            If gbServerScans OrElse (oList.BasedOn = "D" Or oList.BasedOn = "M") Then
               Dim bErrors As Boolean
               Dim sError As String
               ' Shows a progress caption and a wait cursor. The Finally block restores the cursor
               ' even if AnalyzeList throws.
               goProcess.ProcessMajor = TL("Updating %1...", oList.ListName)
               Me.Cursor = Cursors.WaitCursor
               Try
                  ' AnalyzeList reports success as True, so bErrors is its negation. sError
                  ' receives any error text.
                  bErrors = Not goSymbolListManager.AnalyzeList(oList, False, True, True, sError)
                  goProcess.ProcessMajor = ""
               Finally
                  Me.Cursor = Cursors.Default
               End Try
               If bErrors Then
                  ' Errors with no message text are not shown; in either error case the refreshes
                  ' and the ListRecalculated event are skipped.
                  If Not sError Is Nothing Then
                     DisplayCompileErrors(sError)
                  End If
               Else
                  ctlNSTreeview.RefreshSelectedSymbolCount(True, False)
                  RefreshCriteriaRuleDisplay()
                  RaiseEvent ListRecalculated(oList.ListID)
               End If
            End If
         End If
      End If
   End Sub
#End Region
#Region " Pop-Up Menu Event Procedures "
	''' <summary>
	''' Refreshes the list menu items for the current selection each time the menu opens.
	''' </summary>
	Private Sub mnuListMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListMenu.Popup
		Dim sOrg As String = String.Empty
		Try
         SetListMenuProperties(SelectedList)
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Does the same for the folder menu, using the selected folder.
	''' </summary>
	Private Sub mnuFolderMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFolderMenu.Popup
		Dim sOrg As String = String.Empty
		Try
			SetFolderMenuProperties(SelectedFolder)
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Rebuilds the Move List submenu on each open. Only folders whose ID is numeric and negative,
	''' other than the list's current folder, are offered, sorted by name. For example, with folder
	''' IDs "-3", "-7" and "12" and the list in "-3", only "-7" appears.
	''' </summary>
	Private Sub mnuListMoveList_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList_MoveList.Popup
		Dim sOrg As String = String.Empty
		Dim lFolder As Integer
		Dim oFolder As CSymbolListFolder
		Dim slFolders As SortedList
		Try
			slFolders = New SortedList
			' Clearing also removes the designer item mnuList_MoveToNew, so it is added back at
			' the end.
			mnuList_MoveList.MenuItems.Clear()
			If Not SelectedList Is Nothing Then
				For Each oFolder In goSymbolListManager.Folders
					If IsNumeric(oFolder.FolderID) Then
						lFolder = Integer.Parse(oFolder.FolderID)
						If lFolder < 0 Then
							If String.Compare(oFolder.FolderID, SelectedList.FolderID) <> 0 Then
								' SortedList.Add throws on a repeated key, so two qualifying
								' folders with the same name end the build through the Catch
								' filter.
								slFolders.Add(oFolder.FolderName, oFolder.FolderName)
							End If
						End If
					End If
				Next
				For lFolder = 0 To slFolders.Count - 1
					mnuList_MoveList.MenuItems.Add(CStr(slFolders.GetByIndex(lFolder)), New System.EventHandler(AddressOf mnuListMoveToNew_Click))
				Next
				' The separator is added only when at least one folder item is present.
				If slFolders.Count > 0 Then
					mnuList_MoveList.MenuItems.Add("-")
				End If
				mnuList_MoveList.MenuItems.Add(mnuList_MoveToNew)
			End If
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Shared by the fixed new-folder item and every generated folder item, told apart only by menu
	''' text.
	''' </summary>
	Private Sub mnuListMoveToNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuList_MoveToNew.Click
		Dim sOrg As String = String.Empty
		Dim oMenuItem As MenuItem
		Dim sFolder As String
		Dim oFolder As CSymbolListFolder
		Try
			oMenuItem = CType(sender, MenuItem)
			sFolder = oMenuItem.Text
			' Text equal to "[New Folder]", ignoring case, creates a new folder for the list.
			If String.Compare(sFolder, "[New Folder]", True) = 0 Then
				MoveListToNewFolder()
			Else
				' Matching ignores case, and the loop does not stop at the first match, so every
				' folder with that name receives a MoveListToFolder call.
				For Each oFolder In goSymbolListManager.Folders
					If String.Compare(sFolder, oFolder.FolderName, True) = 0 Then
						MoveListToFolder(oFolder)
					End If
				Next oFolder
			End If
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
#End Region
#Region "Set Criteria Dialog"
	''' <summary>
	''' Applies localized captions through TL. The column indices assume lvStartLists has at least
	''' two columns and lvCriteriaRules at least four.
	''' </summary>
	Protected Overrides Sub TranslateForm()
		'Define the form controls with localized text -- Form Mainframe Controls
		lblSymbolListsHeader.Text = TL("Symbol Lists:")
		lblCountHeader.Text = TL("Count:")
		cmdNewList.Text = TL("&New Scan")
		cmdDeleteList.Text = TL("&Delete Scan")

		'Define the form controls with localized text -- Form Context Menus
		'Item 1 of 2 - ListMenu 'Level 0
		mnuList_AddScanList.Text = TL("New &Scan")
		mnuList_CloneList.Text = TL("D&uplicate Scan")
		mnuList_DeleteList.Text = TL("&Delete Scan")
		mnuList_Import.Text = TL("&Import Scan")
		mnuList_Export.Text = TL("&Export Scan")
		mnuList_ListMaintenance.Text = TL("Maintenance")
		'Item 2 of 2 - ListMenu 'Level 1
		mnuList_BackupLists.Text = TL("Backup Scans")
		mnuList_RestoreLists.Text = TL("Restore Scans")

		mnuFolder_AddScanList.Text = TL("New Custom Scan")

		'Define the form controls with localized text
		'Start Lists Group
		cmdCloneList.Text = TL("Duplicate")
		grpStartLists.Text = TL("Starting Population")
		cmdAddStartList.Text = TL("&Add")
		cmdDeleteStartList.Text = TL("&Delete")
		lvStartLists.Columns(0).Text = TL("List Names")
		lvStartLists.Columns(1).Text = TL("Count")

		grpCriteriaRules.Text = TL("Criteria Rules")
		cmdAddFundRule.Text = TL("&Fundamental")
		cmdAddTechRule.Text = TL("&Technical")
		ctlLibrary.ButtonText = TL("&Library")
		cmdEditRule.Text = TL("&Edit")
		cmdDeleteRule.Text = TL("&Delete")
		cmdMoveCriteriaDown.Text = TL("Do&wn")
		cmdMoveCriteriaUp.Text = TL("&Up")
		lblNewRule.Text = TL("New Rule:")

		'ListView Headings
		lvCriteriaRules.Columns(0).Text = TL("Rules")
		lvCriteriaRules.Columns(1).Text = TL("Session")
		lvCriteriaRules.Columns(2).Text = TL("Timeframe")
		lvCriteriaRules.Columns(3).Text = TL("Count")
	End Sub
	''' <summary>
	''' Also serves as the Click handler of the "Open Criteria Library..." item built in the
	''' drop-down, so that item gets the same no-selection check.
	''' </summary>
	Private Sub ctlLibrary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlLibrary.Click
		Dim sOrg As String = String.Empty
		Try
			If SelectedList Is Nothing Then
				NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan")
			Else
				moCriteriaLibrary.ShowCriteriaLibrary()
			End If
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Builds the library drop-down fresh, shows it, then removes the handlers and clears the items
	''' so the next opening starts empty. Each named formula becomes an item wired to
	''' ClickLibraryItem.
	''' </summary>
	Private Sub ctlLibrary_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlLibrary.DropdownClick
		Dim sOrg As String = String.Empty
		Try
			' The formula manager is obtained through GetInstance and initialised for named
			' formulas before its collection is read.
			Dim oNamedFormulaMgr As OSVBA.CNamedFormulaMgr = OSVBA.CNamedFormulaMgr.GetInstance()
			oNamedFormulaMgr.Initialize(EldeLin.enumVBAScriptType.enuNamedFormulas)
			Dim slNamedFormulas As SortedList = oNamedFormulaMgr.NamedFormulaCollection
			If Not slNamedFormulas Is Nothing Then
				For lIdx As Integer = 0 To slNamedFormulas.Count - 1
					AddHandler mnuLibrary.MenuItems.Add(DirectCast(slNamedFormulas.GetByIndex(lIdx), OSVBA.CNamedFormula).FormulaName).Click, AddressOf ClickLibraryItem
				Next
			End If
			' The separator is added only when formulas were listed, so an empty library shows
			' just the open command.
			If mnuLibrary.MenuItems.Count > 0 Then
				mnuLibrary.MenuItems.Add("-")
			End If
			AddHandler mnuLibrary.MenuItems.Add("Open Criteria Library...").Click, AddressOf ctlLibrary_Click

			ctlLibrary.ShowContextMenu()

			' The formula items occupy indices 0 to Count - 3, because the separator and the open
			' command are the last two items. For example, 4 formulas give 6 items: the loop
			' covers 0 to 3 and index 5 is the open command. With no formulas, Count is 1, the
			' loop does not run, and index 0 is the open command.
			For lIdx As Integer = 0 To mnuLibrary.MenuItems.Count - 3
				RemoveHandler mnuLibrary.MenuItems(lIdx).Click, AddressOf ClickLibraryItem
			Next
			RemoveHandler mnuLibrary.MenuItems(mnuLibrary.MenuItems.Count - 1).Click, AddressOf ctlLibrary_Click
			mnuLibrary.MenuItems.Clear()
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Looks up the library rule whose name matches the clicked item's text and inserts it.
	''' </summary>
	Private Sub ClickLibraryItem(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim sOrg As String = String.Empty
		Try
			Dim mnuLibItem As MenuItem = sender
			InsertLibraryRule(moCriteriaLibrary.GetRuleByName(mnuLibItem.Text), True)
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
   ''' <summary>
   ''' Also handles the criteria library's InsertRule event. A blank rule is added first, and it is
   ''' filled from oCriteriaRule only if OnAddCriteriaRule reports success.
   ''' </summary>
   Private Sub InsertLibraryRule(ByVal oCriteriaRule As CCriteriaRule, ByVal bText As Boolean) Handles moCriteriaLibrary.InsertRule
		Dim sOrg As String = String.Empty
		Try
			If OnAddCriteriaRule(enuCriteriaRuleType.enuBlank) Then
				CriteriaRuleUpdated(oCriteriaRule)
			End If
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Requires a selected list, then opens the fundamental sort menu just below the button.
	''' </summary>
	Private Sub cmdSortFundamental_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSortFundamental.Click
		Dim sOrg As String = String.Empty
		Try
			If SelectedList Is Nothing Then
				NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "OmniScan")
			Else
				' Left and Bottom are in the button's parent coordinates, and Show places the
				' point relative to grpSortValue.
				Dim ptSortButton As New Drawing.Point(cmdSortFundamental.Left, cmdSortFundamental.Bottom)
				mnuSortFundamentals.Show(grpSortValue, ptSortButton)
			End If
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Tag carries the field abbreviation and Text the field name, as set when the menu items were
	''' built.
	''' </summary>
	Private Sub ClickFundamentalSortItem(ByVal sender As Object, ByVal e As System.EventArgs)
		Dim sOrg As String = String.Empty
		Try
			Dim miTemp As MenuItem = sender
			AddFundamentalSortCriteria(CStr(miTemp.Tag), miTemp.Text)
			RaiseEvent ListRecalculated(SelectedList.ListID)
		Catch oExcept As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sOrg)
			LogError(oExcept, Err.Number, Err.Description, oExcept.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sOrg, True)
		End Try
	End Sub
	''' <summary>
	''' Returns a flat array of menu items, one for each numeric fundamental field whose upper-cased
	''' name is not in mcolIgnoreFundFields. The array starts empty (upper bound -1) and grows by
	''' one element per accepted field.
	''' </summary>
	Private Function GetFundamentalFieldsMenuItems() As MenuItem()
		Dim colMenuItems As New ArrayList
		Dim lFld As Integer
		Dim miFund As MenuItem
      Dim otFields() As TypeOmniField
      Dim aMenuItems() As MenuItem = {}

      ' GetFields fills otFields and returns the field count, so the loop runs from 0 to count -
      ' 1.
      For lFld = 0 To goFundamentalScans.GetFields(otFields) - 1
         If otFields(lFld).IsNumeric Then
            If Not mcolIgnoreFundFields.Contains(otFields(lFld).sName.ToUpper) Then
               miFund = New MenuItem(otFields(lFld).sName)
               miFund.Tag = otFields(lFld).sAbbreviation
               AddHandler miFund.Click, AddressOf ClickFundamentalSortItem
               ReDim Preserve aMenuItems(aMenuItems.GetUpperBound(0) + 1)
               aMenuItems(aMenuItems.GetUpperBound(0)) = miFund
            End If
         End If
      Next lFld
      Return aMenuItems
   End Function
   ''' <summary>
   ''' Groups the same numeric, non-ignored fields under five letter-range parents. A field whose
   ''' first letter falls outside every range is left out of the menu.
   ''' </summary>
   Private Sub InitializeFundamentalFieldsMenu()
      Dim colMenuItems As New ArrayList
      Dim aMenuItems() As MenuItem = {}
      Dim miFund As MenuItem
      Dim otFields() As TypeOmniField
      Dim lFld As Integer

      mnuSortFundamentals.MenuItems.Clear()
      ' Each caption must keep the letter-dash-letter form, because GetFundamentalParentMenu reads
      ' characters 0 and 2 as the range bounds.
      mnuSortFundamentals.MenuItems.Add("A-C")
      mnuSortFundamentals.MenuItems.Add("D-F")
      mnuSortFundamentals.MenuItems.Add("G-N")
      mnuSortFundamentals.MenuItems.Add("O-P")
      mnuSortFundamentals.MenuItems.Add("Q-Z")

      For Each miItem As MenuItem In mnuSortFundamentals.MenuItems
         miItem.ShowShortcut = False
      Next

      Dim miParent As MenuItem
      For lFld = 0 To goFundamentalScans.GetFields(otFields) - 1
         If otFields(lFld).IsNumeric Then
            If Not mcolIgnoreFundFields.Contains(otFields(lFld).sName.ToUpper) Then
               miParent = GetFundamentalParentMenu(otFields(lFld).sName)
               If Not miParent Is Nothing Then
                  miFund = New MenuItem(otFields(lFld).sName)
                  miFund.Tag = otFields(lFld).sAbbreviation
                  AddHandler miFund.Click, AddressOf ClickFundamentalSortItem
                  miParent.MenuItems.Add(miFund)
               End If
            End If
         End If
      Next lFld
   End Sub
   ''' <summary>
   ''' Uses the first letter in the name, skipping digits and symbols, and compares it as a
   ''' character code with each parent's bounds. For example, "P/E Ratio" gives 'P' and goes under
   ''' "O-P", and "52 Week High" gives 'W' and goes under "Q-Z". Lowercase or accented first letters
   ''' and names with no letter sort outside every uppercase range, so the function returns Nothing
   ''' for them.
   ''' </summary>
   Private Function GetFundamentalParentMenu(ByVal sName As String) As MenuItem
      Dim chrStartChar As Char
      For lIdx As Integer = 0 To sName.Length - 1
         If Char.IsLetter(sName.Chars(lIdx)) Then
            chrStartChar = sName.Chars(lIdx)
            Exit For
         End If
      Next

      Dim chrLowBound As Char
      Dim chrHighBound As Char
      For Each miParent As MenuItem In mnuSortFundamentals.MenuItems
         chrLowBound = miParent.Text.Chars(0)
         chrHighBound = miParent.Text.Chars(2)
         If chrStartChar >= chrLowBound AndAlso chrStartChar <= chrHighBound Then
            Return miParent
         End If
      Next

      Return Nothing
   End Function
   ''' <summary>
   ''' Clears the check box of every top-level node except oExceptThisNode, resets its tree state,
   ''' and passes oExceptThisNode on to UncheckAllNodes for the node's children. A top-level
   ''' excluded node is skipped together with its whole subtree.
   ''' </summary>
   Private Sub UncheckAllLists(ByVal oExceptThisNode As TreeNode)
      For Each oNode As TreeNode In Me.ctlNSTreeview.Nodes
         If oNode IsNot oExceptThisNode Then
            DirectCast(oNode, CNSTreeNodeBase).CheckBoxState = enuCheckBoxState.enuUnchecked
            Me.ctlNSTreeview.SetTreeNodeState(oNode, 1)
            UncheckAllNodes(oNode, oExceptThisNode)
         End If
      Next
   End Sub
#End Region
End Class
