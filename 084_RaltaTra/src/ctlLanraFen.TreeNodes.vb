' Builds and drives the symbol-list tree in this control: folders from the global symbol list
' manager become root nodes, and their lists are added recursively beneath them, filtered by the
' stored timeframe filter, timeframe and strictness. SetTimeframeFilter stores those three values
' and, once the control is initialised, rebuilds the tree through InitializeSymbolLists,
' AddFolderNodes and AddListNodes. SetSelectedList and CheckList find a list node by ID with a
' depth-first search under the root folder nodes. The Find*FolderNode helpers pick or create the
' root folder node that receives a new list. The paired Add/Remove handler routines wire the list,
' folder and button commands to shared handlers.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility

Partial Public Class ctlLanraFen
    Inherits ctlVB6UserControlBase

    Public ReadOnly Property IsInitialized() As Boolean
		Get
			' Each guarded member follows the same pattern: the When filter asks
			' ModOTError.FilterNativeException whether to handle the exception and fills
			' pbFilterLogMsg, which is appended to the logged stack trace; when handled, the
			' member leaves with its default result (False or Nothing).
			Dim pbFilterLogMsg As String = String.Empty
			Try
				IsInitialized = mbIsInitialized
			Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
				ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
				Exit Property
			End Try
		End Get
	End Property
	
	Public Property NSTreeviewCtrl() As ctlNSTreeview
		Get
			Dim pbFilterLogMsg As String = String.Empty
			Try
				' Returns the control field itself, so callers and the setter share one
				' ctlNSTreeview reference.
				NSTreeviewCtrl = ctlNSTreeview
			Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
				ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
				Exit Property
			End Try
		End Get
		
		Set(ByVal Value As ctlNSTreeview)
			ctlNSTreeview = Value
		End Set
	End Property
	
	Public ReadOnly Property SelectedList() As CSymbolList
		Get
            Dim pbFilterLogMsg As String = String.Empty
            Try
                ' Nothing is returned when there is no tree, no selection, or the selected node is
                ' a folder rather than a list, so callers must test for Nothing before use.
                If moTreeView IsNot Nothing AndAlso moTreeView.SelectedNode IsNot Nothing Then
                    If TypeOf moTreeView.SelectedNode Is CNSTreeNodeSymbolList Then
                        SelectedList = CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList).SymbolList
                    Else
                        SelectedList = Nothing
                    End If
                Else
                    SelectedList = Nothing
                End If
            Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
                ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
                Exit Property
            End Try
		End Get
	End Property

    Private ReadOnly Property SelectedFolder() As CSymbolListFolder
        Get
            ' Mirrors SelectedList for folder nodes: only a CNSTreeNodeFolder selection yields a
            ' folder; a list selection gives Nothing.
            If Not moTreeView.SelectedNode Is Nothing Then
                If TypeOf moTreeView.SelectedNode Is CNSTreeNodeFolder Then
                    SelectedFolder = CType(moTreeView.SelectedNode, CNSTreeNodeFolder).Folder
                Else
                    SelectedFolder = Nothing
                End If
            Else
                SelectedFolder = Nothing
            End If
        End Get
    End Property
	
	Private ReadOnly Property SelectedRule() As CCriteriaRule
		Get
			' With no selected list the property is never assigned, so it returns Nothing, its
			' default.
			If SelectedList Is Nothing = False Then
				' A rule is returned only when exactly one row is selected and that row index
				' falls inside the selected list's CriteriaRules; zero or several selected rows
				' give Nothing.
				If lvCriteriaRules.SelectedIndices.Count = 1 Then
					If lvCriteriaRules.SelectedIndices(0) < SelectedList.CriteriaRules.Count Then
						SelectedRule = SelectedList.CriteriaRules(lvCriteriaRules.SelectedIndices(0))
					Else
						SelectedRule = Nothing
					End If
				Else
					SelectedRule = Nothing
				End If
			End If
		End Get
	End Property

    Private ReadOnly Property FundamentalFields(ByVal nIndex As Integer) As String
        Get
            ' Indexes at or above the array's Count give an empty string instead of an
            ' out-of-range error.
            If nIndex < masFundamentalFields.Count Then
                FundamentalFields = Convert.ToString(masFundamentalFields(nIndex))
            Else
                FundamentalFields = ""
            End If
        End Get
    End Property

    Private Property IsProcessing() As Boolean
        Get
            Return mbIsProcessing
        End Get
        Set(ByVal Value As Boolean)
            mbIsProcessing = Value
        End Set
    End Property
	
    Friend Sub InitializeSymbolLists()
        ' The nodes must exist before the symbol counts can be refreshed over them.
        AddTreeViewNodes()
        ctlNSTreeview.RefreshSymbolCount(True)
    End Sub
	
	''' <summary>
	''' Before initialization, only the filter, timeframe and strictness are stored. The tree is built later
	''' from these fields.
	''' </summary>
	Public Sub SetTimeframeFilter(ByVal nFilter As enuTimeframeFilter, ByVal oTimeframe As CPeriod, ByVal bStrictTimeframeFilter As Boolean)
		Dim pbFilterLogMsg As String = String.Empty
		Try
            
            ' Before initialisation the three values are only stored; the tree is not touched,
            ' because the later build reads these fields.
            If IsInitialized = False Then
                mnTimeframeFilter = nFilter
                mbStrictTimeframeFilter = bStrictTimeframeFilter
                moSelectedTimeframe = oTimeframe
                Exit Sub
            End If

            ' Skips the rebuild only when a specific timeframe is requested again with the same
            ' strictness and an equal timeframe; e.g. calling twice with enuSpecific, strict True
            ' and equal periods returns here, while repeating any other filter value still
            ' rebuilds.
            If mnTimeframeFilter = nFilter AndAlso mbStrictTimeframeFilter = bStrictTimeframeFilter _
            AndAlso mnTimeframeFilter = enuTimeframeFilter.enuSpecific AndAlso Not moSelectedTimeframe Is Nothing AndAlso Not oTimeframe Is Nothing _
            AndAlso moSelectedTimeframe.CompareTo(oTimeframe) = 0 Then
                Exit Sub
            End If

			mnTimeframeFilter = nFilter
			mbStrictTimeframeFilter = bStrictTimeframeFilter
			moSelectedTimeframe = oTimeframe
			
            ' The tree is hidden and flagged as loading during the rebuild; the Finally restores
            ' both even if the build throws, so the control never stays hidden or stuck in loading
            ' mode.
            ctlNSTreeview.Visible = False
            Try
                ctlNSTreeview.LoadingTreeview = True
                InitializeSymbolLists()
            Finally
				ctlNSTreeview.LoadingTreeview = False
                ctlNSTreeview.Visible = True
            End Try
		Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
			ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
			Exit Sub
		Finally
		End Try
	End Sub

    Public Sub SetSelectedList(ByVal sSymbolListID As String, ByVal bResetView As Boolean)
        Dim pbFilterLogMsg As String = String.Empty
        Try
            ' Callers can set mbSuspendSetSelectedList to stop selection changes, for example
            ' while they are changing lists themselves.
            If mbSuspendSetSelectedList Then
                Exit Sub
            End If
            If IsInitialized = False Then
                Exit Sub
            End If
            If bResetView Then
                ' A reset happens before the search, so the found node is selected in the freshly
                ' reset view.
                ctlNSTreeview.ResetTreeview()
            End If
            'Set selected list
            For Each oNode As TreeNode In moTreeView.Nodes
                ' Only root folder nodes are searched; the first folder whose subtree holds the ID
                ' wins, and focus moves to this control only when a match is found.
                If TypeOf oNode Is CNSTreeNodeFolder Then
                    If FindSymbolListNode(oNode.Nodes, sSymbolListID) Then
                        Focus()
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
            Exit Sub
        Finally
        End Try
    End Sub
	
	Public Sub CheckList(ByVal sSymbolListID As String, ByVal bCheck As Boolean)
		Dim pbFilterLogMsg As String = String.Empty
		Try
			' Uses the same suspend and initialisation guards as SetSelectedList, so checks
			' requested before the tree exists are dropped rather than queued.
			If mbSuspendSetSelectedList Then
				Exit Sub
			End If
			If IsInitialized = False Then
				Exit Sub
			End If
			For Each oNode As TreeNode In moTreeView.Nodes
				If TypeOf oNode Is CNSTreeNodeFolder Then
					If CheckSymbolListNode(oNode.Nodes, sSymbolListID, bCheck) Then
						Exit For
					End If
				End If
			Next
		Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
			ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
			Exit Sub
		Finally
		End Try
	End Sub
	
    Private Function CheckSymbolListNode(ByVal oTreeNodes As TreeNodeCollection, ByVal sSymbolListID As String, ByVal bCheck As Boolean) As Boolean
        Dim oSymbolListNode As CNSTreeNodeSymbolList
        Dim oNode As TreeNode
        ' Depth-first search over list nodes; other node types in the collection are skipped, and
        ' the loop descends only into lists whose model has child lists.
        CheckSymbolListNode = False
        For Each oNode In oTreeNodes
            If TypeOf oNode Is CNSTreeNodeSymbolList Then
                oSymbolListNode = CType(oNode, CNSTreeNodeSymbolList)
                If oSymbolListNode.SymbolList.ListID = sSymbolListID Then
                    ' The model flag, both checked properties and the tree view's drawn state are
                    ' all set, so the saved IsAnalyzed value and the visible checkbox agree.
                    oSymbolListNode.SymbolList.IsAnalyzed = bCheck
                    oSymbolListNode.Checked = bCheck
                    oSymbolListNode.CheckBoxState = DirectCast(IIf(bCheck, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState)
                    oNode.Checked = bCheck
                    ctlNSTreeview.SetTreeNodeState(oNode, DirectCast(IIf(bCheck, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState))
                    CheckSymbolListNode = True
                    Exit For
                Else
                    If oSymbolListNode.SymbolList.Lists.Count > 0 Then
                        ' A True result from a nested call stops every enclosing loop, so only the
                        ' first list with a matching ID is changed.
                        If CheckSymbolListNode(oNode.Nodes, sSymbolListID, bCheck) Then
                            CheckSymbolListNode = True
                            Exit For
                        End If
                    End If
                End If
            End If
        Next
    End Function
	
	Private Function FindSymbolListNode(ByVal oTreeNodes As TreeNodeCollection, ByVal sSymbolListID As String) As Boolean
		Dim oSymbolListNode As CNSTreeNodeSymbolList
        Dim oNode As TreeNode
		FindSymbolListNode = False
		For Each oNode In  oTreeNodes
            If TypeOf oNode Is CNSTreeNodeSymbolList Then
                oSymbolListNode = CType(oNode, CNSTreeNodeSymbolList)
                ' Same traversal as CheckSymbolListNode; a match becomes the selected node and the
                ' selected-symbol count is refreshed at once.
                If oSymbolListNode.SymbolList.ListID = sSymbolListID Then
                    moTreeView.SelectedNode = oSymbolListNode
                    ctlNSTreeview.RefreshSelectedSymbolCount(False, True)
                    FindSymbolListNode = True
                    Exit For
                Else
                    If oSymbolListNode.SymbolList.Lists.Count > 0 Then
                        If FindSymbolListNode(oNode.Nodes, sSymbolListID) Then
                            FindSymbolListNode = True
                            Exit For
                        End If
                    End If
                End If
            End If
		Next
		oSymbolListNode = Nothing
        oNode = Nothing
	End Function
    
	Private Sub WaitForStringToStopChanging(ByRef sSearchString As String, ByVal txtTargetTextBox As TextBox)
		Dim nStableCount As Integer
		' Sleep time alone adds up to 250ms; the time spent in DoEvents comes on top, so the real
		' wait is at least that long.
		Do While nStableCount < 50 'Stop after the string hasn't changed in 250ms
			System.Threading.Thread.Sleep(5)
			' DoEvents lets the text box take more keystrokes while waiting; each change restarts
			' the count, e.g. a key pressed after 40 stable passes sends the count back to 0.
			System.Windows.Forms.Application.DoEvents()
			' The comparison is on upper-cased text, so a change in letter case alone does not
			' reset the count; the caller's string is updated through ByRef.
			If sSearchString <> txtTargetTextBox.Text.ToUpper Then
				sSearchString = txtTargetTextBox.Text.ToUpper
				nStableCount = 0
			Else
				nStableCount = nStableCount + 1
			End If
			' An empty box ends the wait at once, without waiting for the text to settle.
			If (sSearchString.Length = 0) Then Exit Do
		Loop
		
	End Sub
	
	Private Function IsSelectedNodeStatic(ByRef bIsList As Boolean) As Boolean
		Dim oFolder As CSymbolListFolder
		
		oFolder = SelectedFolder
		modPrilaVikMain.goSymbolListManager.GetMySymbolsFolder(Nothing)
		
		' A selected folder is checked first: a static folder returns True with bIsList False; any
		' other folder returns False and leaves bIsList unchanged.
		If oFolder Is Nothing = False Then
			If oFolder.IsStaticFolder Then
				bIsList = False
				IsSelectedNodeStatic = True
			Else
				IsSelectedNodeStatic = False
			End If
			Exit Function
		End If
		
		' With no folder selected, a selected list decides the result by its IsStatic flag, and
		' bIsList becomes True so callers know to take the node's parent.
		If SelectedList Is Nothing = False Then
			bIsList = True
            IsSelectedNodeStatic = SelectedList.IsStatic
            Exit Function
		End If
		
		IsSelectedNodeStatic = False
	End Function
	
	Private Function FindStaticFolderNode() As CNSTreeNodeFolder
		Dim oFolder As CSymbolListFolder
		Dim oTempNode As CNSTreeNodeFolder = Nothing
		Dim bIsList As Boolean
		
		oFolder = modPrilaVikMain.goSymbolListManager.GetMySymbolsFolder(Nothing)
		
		' When the selection is static, the target is the selected folder, or the parent of the
		' selected list, which the cast assumes is a folder node.
		If IsSelectedNodeStatic(bIsList) Then
			If bIsList Then
				FindStaticFolderNode = CType(moTreeView.SelectedNode.Parent, CNSTreeNodeFolder)
			Else
				FindStaticFolderNode = CType(moTreeView.SelectedNode, CNSTreeNodeFolder)
			End If
			Exit Function
		End If
		
		If oTempNode Is Nothing Then
			' The loop variable is typed CNSTreeNodeFolder, so this search relies on every root
			' node being a folder node, as AddFolderNodes builds them.
			For Each oTempNode In  moTreeView.Nodes
				If oTempNode.Folder.CompareTo(oFolder) = 0 Then
					FindStaticFolderNode = oTempNode
					Exit Function
				End If
			Next 
			' When the manager's folder has no root node yet, one is created with insert index 0,
			' so it appears at the top of the tree.
			FindStaticFolderNode = AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
		Else
			FindStaticFolderNode = Nothing
		End If
	End Function
	
    Private Function FindGroupsFolderNode() As CNSTreeNodeFolder
		Dim oFolder As CSymbolListFolder
		Dim oTempNode As CNSTreeNodeFolder = Nothing
		Dim bIsList As Boolean
		
		oFolder = modPrilaVikMain.goSymbolListManager.GetMyGroupsFolder(Nothing)
		
		' Uses the same static-selection test as FindStaticFolderNode, so a static selection
		' returns that selection's folder node rather than the groups folder.
		If IsSelectedNodeStatic(bIsList) Then
			If bIsList Then
				FindGroupsFolderNode = CType(moTreeView.SelectedNode.Parent, CNSTreeNodeFolder)
			Else
				FindGroupsFolderNode = CType(moTreeView.SelectedNode, CNSTreeNodeFolder)
			End If
			Exit Function
		End If
		
		If oTempNode Is Nothing Then
			For Each oTempNode In moTreeView.Nodes
				If oTempNode.Folder.CompareTo(oFolder) = 0 Then
					FindGroupsFolderNode = oTempNode
					Exit Function
				End If
			Next 
			' As in FindStaticFolderNode, a missing groups folder node is inserted at the top of
			' the root nodes.
			FindGroupsFolderNode = AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
		Else
			FindGroupsFolderNode = Nothing
		End If
	End Function
	
	Private Function FindFirstEditableFolderNode(ByVal bUseSelectedFolderFirst As Boolean) As CNSTreeNodeFolder
		Dim nIdx As Integer
		Dim oFolder As CSymbolListFolder = Nothing
		Dim oTempNode As CNSTreeNodeFolder = Nothing
       
		' The selected folder, or else the folder that owns the selected list (looked up by
		' FolderID), is tried first when bUseSelectedFolderFirst is set.
		If bUseSelectedFolderFirst Then
			If SelectedFolder Is Nothing = False Then
				oFolder = SelectedFolder
			ElseIf SelectedList Is Nothing = False Then 
				oFolder = modPrilaVikMain.goSymbolListManager.FindFolderByID(Nothing, SelectedList.FolderID)
			End If
		End If
		
		' Fallback: the first editable folder in the manager's order; e.g. with folders
		' [read-only, editable A, editable B] and nothing usable selected, A is chosen.
		If oFolder Is Nothing OrElse oFolder.IsEditable = False Then
			For nIdx = 0 To modPrilaVikMain.goSymbolListManager.Folders.Count - 1
                If modPrilaVikMain.goSymbolListManager.Folders.Item(nIdx).IsEditable = True Then
                    oFolder = modPrilaVikMain.goSymbolListManager.Folders(nIdx)
                    Exit For
                End If
			Next 
			If oFolder Is Nothing OrElse oFolder.IsEditable = False Then
                ' With no editable folder anywhere, a new folder is created, given a node at the
                ' top of the tree and announced through FolderAdded, and that node is returned
                ' straight away.
                oFolder = modPrilaVikMain.goSymbolListManager.AddFolder(Nothing)
                oTempNode = AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
                RaiseEvent FolderAdded(oFolder.FolderID)
                FindFirstEditableFolderNode = oTempNode
                Exit Function
			End If
		End If
		
		If oTempNode Is Nothing Then
			For Each oTempNode In moTreeView.Nodes
				' Folder nodes are matched by FolderID; when no root node has that ID, for example
				' because the timeframe filter hid the folder, the result is Nothing.
				If oTempNode.Folder.FolderID = oFolder.FolderID Then
					FindFirstEditableFolderNode = oTempNode
					Exit Function
				End If
			Next 
		End If
		
		FindFirstEditableFolderNode = Nothing
	End Function
	
	Public Sub OnFormHide()
		Dim pbFilterLogMsg As String = String.Empty
		Try
			' The tree takes focus before saving the analysed lists; the save then runs, and the
			' symbol counts are refreshed last.
			ctlNSTreeview.Focus()
            modPrilaVikMain.goSymbolListManager.SaveAnalyzedLists()
            ctlNSTreeview.RefreshSymbolCount(False)
		Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
			ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
			Exit Sub
		Finally
		End Try
	End Sub
	
	Private Sub AddTreeViewNodes()
        AddFolderNodes(modPrilaVikMain.goSymbolListManager.Folders)
	End Sub
	
    Private Sub AddFolderNodes(ByVal oFolderColl As CSymbolListFolderCollection)
        Dim oFolderNode As CNSTreeNodeFolder
        Dim oFolder As CSymbolListFolder
        ' The whole tree is cleared and rebuilt on every call, so earlier nodes, selection and
        ' expansion are lost.
        ctlNSTreeview.Nodes.Clear()
        For Each oFolder In oFolderColl
            ' The folder with ID "3" and folders marked always-analysed never get a node.
            If oFolder.FolderID <> "3" Then
                If oFolder.IsAlwaysAnalyzed = False Then
                    ' A folder with a negative numeric ID is shown even when it has no list
                    ' matching the timeframe; FolderID must parse as a Long here, or Long.Parse
                    ' throws.
                    If oFolder.ContainsTimeframe(mnTimeframeFilter, moSelectedTimeframe, mbStrictTimeframeFilter) OrElse Long.Parse(oFolder.FolderID) < 0 Then
                        ' Insert index -1 appends, so root folders keep the manager's collection
                        ' order.
                        oFolderNode = AddTreeNode_Folder(ctlNSTreeview.Nodes, oFolder, 0, -1)
                        If oFolder.Lists.Count > 0 Then
                            AddListNodes(oFolderNode, oFolder.Lists)
                        End If
                        oFolderNode.Expand()
                    End If
                End If
            End If
        Next
    End Sub

    Private Sub AddListNodes(ByVal ParentNode As TreeNode, ByVal oListColl As CSymbolListCollection)
        Dim oList As CSymbolList
        Dim oCheckBoxState As enuCheckBoxState
        Dim nImageIndex As Integer
        Dim oSymbolListNode As CNSTreeNodeSymbolList
        For Each oList In oListColl
            If oList.ListID <> "268" Then 'remove default portfolio
                ' Lists outside the current timeframe filter are left out together with their
                ' whole subtree, because recursion happens only inside this branch.
                If oList.ContainsTimeframe(mnTimeframeFilter, moSelectedTimeframe, mbStrictTimeframeFilter) Then
                    ' Static lists ask listeners to update their symbol count as they are added.
                    If oList.IsStatic Then RaiseEvent UpdateSymbolCount(oList.ListID)
                    ' Lists with children get the list-folder icon; others get the plain list
                    ' icon.
                    nImageIndex = CType(IIf(oList.HasChildren = True, enuIconIndex.enuLISTFOLDER, enuIconIndex.enuLIST), Integer)
                    ' Always-analysed lists get a locked checkbox; others show checked or
                    ' unchecked from their IsAnalyzed flag.
                    If oList.IsAlwaysAnalyzed Then
                        oCheckBoxState = enuCheckBoxState.enuLocked
                    Else
                        oCheckBoxState = CType(IIf(oList.IsAnalyzed, enuCheckBoxState.enuChecked, enuCheckBoxState.enuUnchecked), enuCheckBoxState)
                    End If
                    oSymbolListNode = AddTreeNode_List(ParentNode.Nodes, oList, nImageIndex, oCheckBoxState)
                    If oList.Lists.Count > 0 Then
                        ' Children are added before the regular font is applied, and DoEvents runs
                        ' once per list so the UI keeps responding while a large tree fills.
                        AddListNodes(oSymbolListNode, oList.Lists)
                    End If
                    SetChildTreeNodeProperties(oSymbolListNode)
                    System.Windows.Forms.Application.DoEvents()
                End If
            End If
        Next
    End Sub
	
	Private Function AddTreeNode_List(ByVal colNodes As TreeNodeCollection, ByVal oSymbolList As CSymbolList, ByVal nImageIndex As Integer, ByVal eCheckBoxState As enuCheckBoxState) As CNSTreeNodeSymbolList
		AddTreeNode_List = New CNSTreeNodeSymbolList(oSymbolList)
        AddTreeNode_List.ImageIndex = nImageIndex
        AddTreeNode_List.SelectedImageIndex = nImageIndex
		' The node is added to its collection before its checkbox state is set and pushed to the
		' tree view.
		colNodes.Add(AddTreeNode_List)
		AddTreeNode_List.CheckBoxState = eCheckBoxState
		ctlNSTreeview.SetTreeNodeState(AddTreeNode_List, eCheckBoxState)
	End Function
	
	Private Function AddTreeNode_Folder(ByVal colNodes As TreeNodeCollection, ByVal oFolder As CSymbolListFolder, ByVal nImageIndex As Integer, ByVal nInsertIndex As Integer) As CNSTreeNodeFolder
		AddTreeNode_Folder = New CNSTreeNodeFolder(oFolder)
        AddTreeNode_Folder.ImageIndex = nImageIndex
        AddTreeNode_Folder.SelectedImageIndex = nImageIndex
		' A non-negative index inserts at that position (the Find helpers pass 0 for the top); a
		' negative index appends.
		If nInsertIndex >= 0 Then
            colNodes.Insert(nInsertIndex, AddTreeNode_Folder)
		Else
			colNodes.Add(AddTreeNode_Folder)
		End If
		' Folder nodes show no checkbox; the tree view is given state 0 to match.
		AddTreeNode_Folder.CheckBoxState = enuCheckBoxState.enuNone
        ctlNSTreeview.SetTreeNodeState(AddTreeNode_Folder, 0)
	End Function

    Public Sub SetChildTreeNodeProperties(ByRef nodCurrent As TreeNode)
        Dim pbFilterLogMsg As String = String.Empty
        Try
            ' The node must already belong to a tree view, since its font is taken from
            ' nodCurrent.TreeView.
            nodCurrent.NodeFont = New Font(nodCurrent.TreeView.Font, FontStyle.Regular)
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
            Exit Sub
        Finally
        End Try
    End Sub

    Public Sub FormatNodeProperties()
        Dim pbFilterLogMsg As String = String.Empty
        Try
            Dim oNode As TreeNode

            ' Only root-level nodes are visited, and only those that are list nodes; nested lists
            ' keep the font set for them when they were added.
            For Each oNode In moTreeView.Nodes
                If TypeOf oNode Is CNSTreeNodeSymbolList Then
                    oNode.NodeFont = New Font(oNode.TreeView.Font, FontStyle.Regular)
                End If
            Next
        Catch ex As Exception When ModOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), pbFilterLogMsg)
            ModOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & pbFilterLogMsg, False)
            Exit Sub
        Finally
        End Try
    End Sub

    Private Sub AddListMenuEventHandlers()
        ' Several menu items and buttons share handlers, such as OnDeleteList and OnCloneList;
        ' each AddHandler here has a matching RemoveHandler in RemoveListNodeEventHandlers.
        AddHandler mnulist_AddPairTrader.Click, AddressOf OnAddPairTraderList
        AddHandler mnuList_AddScanList.Click, AddressOf OnAddScanList
        AddHandler mnuList_AddStaticList.Click, AddressOf OnAddStaticList
        AddHandler mnuList_AddGroup.Click, AddressOf OnAddGroupList
        AddHandler mnuList_DeleteList.Click, AddressOf OnDeleteList
        AddHandler mnuList_CloneList.Click, AddressOf OnCloneList
        AddHandler mnuList_RenameList.Click, AddressOf OnRenameList
        AddHandler mnuList_Export.Click, AddressOf OnExportList
        AddHandler mnuList_Import.Click, AddressOf OnImportList
        AddHandler mnuList_BackupLists.Click, AddressOf OnBackupLists
        AddHandler mnuList_RestoreListsManual.Click, AddressOf OnRestoreListsFromManualBackup
        AddHandler mnuList_RestoreListsAuto.Click, AddressOf OnRestoreListsFromAutoBackup
        AddHandler mnuList_RestoreOTListsManual.Click, AddressOf OnRestoreOTListsFromManualBackup
        AddHandler mnuList_RestoreOTListsAuto.Click, AddressOf OnRestoreOTListsFromAutoBackup
        AddHandler mnuList_ConvertToStatic.Click, AddressOf OnConvertToStatic
        AddHandler mnuList_ConvertToGroup.Click, AddressOf OnConvertToGroup
    End Sub

    Private Sub RemoveListNodeEventHandlers()
        ' AddHandler does not check for duplicates, so removing the same set before adding again
        ' keeps each click from firing a handler twice.
        RemoveHandler mnulist_AddPairTrader.Click, AddressOf OnAddPairTraderList
        RemoveHandler mnuList_AddScanList.Click, AddressOf OnAddScanList
        RemoveHandler mnuList_AddStaticList.Click, AddressOf OnAddStaticList
        RemoveHandler mnuList_AddGroup.Click, AddressOf OnAddGroupList
        RemoveHandler mnuList_DeleteList.Click, AddressOf OnDeleteList
        RemoveHandler mnuList_CloneList.Click, AddressOf OnCloneList
        RemoveHandler mnuList_RenameList.Click, AddressOf OnRenameList
        RemoveHandler mnuList_Export.Click, AddressOf OnExportList
        RemoveHandler mnuList_Import.Click, AddressOf OnImportList
        RemoveHandler mnuList_BackupLists.Click, AddressOf OnBackupLists
        RemoveHandler mnuList_RestoreListsAuto.Click, AddressOf OnRestoreListsFromAutoBackup
        RemoveHandler mnuList_RestoreListsManual.Click, AddressOf OnRestoreListsFromManualBackup
        RemoveHandler mnuList_RestoreOTListsManual.Click, AddressOf OnRestoreOTListsFromManualBackup
        RemoveHandler mnuList_RestoreOTListsAuto.Click, AddressOf OnRestoreOTListsFromAutoBackup
        RemoveHandler mnuList_ConvertToStatic.Click, AddressOf OnConvertToStatic
        RemoveHandler mnuList_ConvertToGroup.Click, AddressOf OnConvertToGroup
    End Sub

    Private Sub AddOtherEventHandlers()
        ' The button handlers are the same OnDeleteList and OnCloneList used by the list menu, so
        ' both paths behave alike.
        AddHandler cmdNewList.Click, AddressOf OnAddList
        AddHandler cmdDeleteList.Click, AddressOf OnDeleteList
        AddHandler cmdCloneList.Click, AddressOf OnCloneList
    End Sub

    Private Sub RemoveOtherEventHandlers()
        RemoveHandler cmdNewList.Click, AddressOf OnAddList
        RemoveHandler cmdDeleteList.Click, AddressOf OnDeleteList
        RemoveHandler cmdCloneList.Click, AddressOf OnCloneList
    End Sub
    
    Private Sub AddFolderMenuEventHandlers()
        ' The folder menu reuses the list-creation and backup handlers;
        ' RemoveFolderMenuEventHandlers detaches the same ten.
        AddHandler mnuFolder_NewFolder.Click, AddressOf OnAddNewFolder
        AddHandler mnuFolder_DeleteFolder.Click, AddressOf OnDeleteFolder
        AddHandler mnuFolder_RenameFolder.Click, AddressOf OnRenameFolder
        AddHandler mnuFolder_AddScanList.Click, AddressOf OnAddScanList
        AddHandler mnuFolder_AddPairTrader.Click, AddressOf OnAddPairTraderList
        AddHandler mnuFolder_AddStaticList.Click, AddressOf OnAddStaticList
        AddHandler mnuFolder_AddGroupList.Click, AddressOf OnAddGroupList
        AddHandler mnuFolder_BackupLists.Click, AddressOf OnBackupLists
        AddHandler mnuFolder_RestoreListsAuto.Click, AddressOf OnRestoreListsFromAutoBackup
        AddHandler mnuFolder_RestoreListsManual.Click, AddressOf OnRestoreListsFromManualBackup
    End Sub
    Private Sub RemoveFolderMenuEventHandlers()
        RemoveHandler mnuFolder_NewFolder.Click, AddressOf OnAddNewFolder
        RemoveHandler mnuFolder_DeleteFolder.Click, AddressOf OnDeleteFolder
        RemoveHandler mnuFolder_RenameFolder.Click, AddressOf OnRenameFolder
        RemoveHandler mnuFolder_AddScanList.Click, AddressOf OnAddScanList
        RemoveHandler mnuFolder_AddPairTrader.Click, AddressOf OnAddPairTraderList
        RemoveHandler mnuFolder_AddStaticList.Click, AddressOf OnAddStaticList
        RemoveHandler mnuFolder_AddGroupList.Click, AddressOf OnAddGroupList
        RemoveHandler mnuFolder_BackupLists.Click, AddressOf OnBackupLists
        RemoveHandler mnuFolder_RestoreListsAuto.Click, AddressOf OnRestoreListsFromAutoBackup
        RemoveHandler mnuFolder_RestoreListsManual.Click, AddressOf OnRestoreListsFromManualBackup
    End Sub
End Class
