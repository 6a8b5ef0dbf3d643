' Runs the list and folder commands of the control's tree: duplicating, deleting, renaming,
' importing and exporting lists, adding, deleting and renaming folders, restoring and backing up,
' and refreshing the detail panels when the tree selection changes. Most command handlers wrap a
' worker in a Try whose filter logs native exception details through modOTError, and skip the work
' while IsProcessing is True. The workers change data through goSymbolListManager (and
' goGroupsManager for custom groups) first. Only on success do they update moTreeView, refresh
' symbol counts and raise events to the container form. New lists and folders end by starting a
' label edit through the rename handlers, so IsProcessing must already be back to False at that
' point.
Imports EldeLin
Imports OSUtility

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase
#Region "Public event for Container form"

    ''' <summary>
    ''' Raised before goSymbolListManager.DeleteList runs, while the selected list still exists. It
    ''' is raised even when the deletion then fails.
    ''' </summary>
    Public Event BeforeDeleteList As BeforeDeleteListEventHandler
    ''' <summary>
    ''' Carries the list ID captured before deletion, because the selected list cannot be read once
    ''' its node is removed.
    ''' </summary>
    Public Event ListDeleted As ListDeletedEventHandler
    ''' <summary>
    ''' Raised from the AfterSelect handler with mbSuspendSetSelectedList set for the duration of
    ''' the handlers.
    ''' </summary>
    Public Event ListSelected As ListSelectedEventHandler
    ''' <summary>
    ''' Raised with True when a duplicated list is added to the tree as a checked node.
    ''' </summary>
    Public Event ListCheckStateChanged As ListCheckStateChangedEventHandler
    ''' <summary>
    ''' Carries the folder ID captured before the folder was deleted.
    ''' </summary>
    Public Event FolderDeleted As FolderDeletedEventHandler
    ''' <summary>
    ''' Raised after a successful restore and Reload, so the container can rebuild anything that
    ''' depends on the old lists.
    ''' </summary>
    Public Event RestoreLists As RestoreListsEventHandler
#End Region

#Region "Private members"

#End Region

    ''' <summary>
    ''' Shows the selected list's sort criteria. AfterSelect fills it with the rule display text for
    ''' technical rules and the field display name otherwise.
    ''' </summary>
    Private WithEvents txtSortCriteria As Editor.TextEditorControl

    ''' <summary>
    ''' Duplicates the selected list into a folder chosen by its type. A custom group is first
    ''' duplicated in goGroupsManager, and the new list then points at the new group's symbol. Any
    ''' other list is cloned as a pair-trader list or a custom list, depending on the target folder.
    ''' The copy is added as a checked, selected node. For non-groups, a rename edit is then
    ''' started.
    ''' </summary>
    Private Sub CloneList()

        Dim oFolder As CSymbolListFolder
        Dim oSymbolList As CSymbolList
        Dim oNode As CNSTreeNodeSymbolList
        Dim oFolderNode As CNSTreeNodeFolder
        Dim oGroup As CCustomGroup = Nothing

        ' Without a selection there is nothing to clone, so the user is told and IsProcessing is
        ' left untouched.
        If SelectedList Is Nothing Then
            NSMsgBox(TL("An existing list must be chosen to use the Duplicate feature."), MsgBoxStyle.Critical, TL("Duplicate OmniScan List"))
            Exit Sub
        End If

        ' Flag processing
        IsProcessing = True

        ' For example, a static symbol list goes to the static folder and a custom group to the
        ' groups folder. Every other type goes to the first editable folder.
        Select Case SelectedList.ListType
            Case ILanraFenList.enuListType.enuStaticSymbolList
                oFolderNode = FindStaticFolderNode()
            Case ILanraFenList.enuListType.enuCustomGroup
                oFolderNode = FindGroupsFolderNode()
            Case Else
                oFolderNode = FindFirstEditableFolderNode(True)
        End Select

        ' If no target folder is found, nothing is added and BeforeAddList is not raised. Only the
        ' reset at the end runs.
        If Not oFolderNode Is Nothing Then

            oFolder = oFolderNode.Folder

            ' Notify container form that we are adding a list.
            RaiseEvent BeforeAddList()

            ' These early exits clear IsProcessing themselves, because they skip the reset at the
            ' end of the method.
            If SelectedList.IsCustomGroup Then
                If Not goGroupsManager.GroupExists(SelectedList.ListID) Then
                    NSMsgBox(TL("The selected Custom Group output file cannot be found.  Duplication failed."), _
                        MsgBoxStyle.Critical, _
                        TL("Duplicate Custom Group"))
                    IsProcessing = False
                    Exit Sub
                End If

                ' A Nothing result ends the duplication silently, without a message, unlike the
                ' missing-file case above.
                oGroup = goGroupsManager.DuplicateGroup(SelectedList.ListID)

                If oGroup Is Nothing Then
                    IsProcessing = False
                    Exit Sub
                End If
            End If

            ' Duplicate the list.
            If SelectedList.IsCustomGroup Then
                ' oGroup is set here, because the custom-group branch above exits whenever the
                ' group is missing or fails to duplicate.
                oSymbolList = goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomGroup, oGroup.Symbol)
                oSymbolList.ListName = oGroup.DisplayName
            Else
                ' IIf evaluates both arms and returns Object. The list type passed depends only on
                ' whether the target folder is a pair-trader folder.
                oSymbolList = goSymbolListManager.CloneList(SelectedList, IIf(oFolder.IsPairTraderFolder, ILanraFenList.enuListType.enuPairTrader, ILanraFenList.enuListType.enuCustomList), oFolder)
            End If

            ' A Nothing result from AddSymbolList or CloneList leaves the tree unchanged and
            ' raises no events.
            If Not oSymbolList Is Nothing Then

                ' BNUtilities-8 TTP#14 - ensures that user changed lists will be synchronized upon closing the main render.
                mbUserListsChanged = mbUserListsChanged Or oSymbolList.IsUserList

                ' Add list to folder treeview node.
                oNode = AddTreeNode_List(oFolderNode.Nodes, oSymbolList, 1, enuCheckBoxState.enuChecked)

                ' Notify container form that we added a list.
                RaiseEvent ListAdded(oSymbolList.ListID)

                ' Notify container form that we checked the list.
                RaiseEvent ListCheckStateChanged(oSymbolList.ListID, True)

                ' Display the list.
                moTreeView.SelectedNode = oNode

                ' Applies the child node properties to the node just selected, which is the new
                ' list node.
                With moTreeView
                    SetChildTreeNodeProperties(.SelectedNode)
                End With

                ' Display the OmniScan counts based on selection.
                ctlNSTreeview.RefreshSymbolCount(True)

                ' Processing completed.
                IsProcessing = False

                ' IsProcessing was reset just above because OnRenameList ignores calls while it is
                ' True. Custom groups skip renaming; their name was taken from the duplicated
                ' group's DisplayName.
                If oSymbolList.ListType <> ILanraFenList.enuListType.enuCustomGroup Then
                    Call OnRenameList(Nothing, Nothing)
                End If
            End If

        End If

        ' Processing completed.
        IsProcessing = False


    End Sub


    ''' <summary>
    ''' Menu handler for deleting a list. It ignores the request while another command is
    ''' processing.
    ''' </summary>
    Private Sub OnDeleteList(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing Then
                DeleteList()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            ' The When filter runs before the stack unwinds. Only exceptions the filter accepts
            ' are logged, with whatever it left in sStackTrace appended; others propagate to the
            ' caller.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try


    End Sub

    ''' <summary>
    ''' Deletes the selected list in the manager, then mirrors the change in the tree. The tree
    ''' node, the counts and ListDeleted change only when the manager reports success.
    ''' </summary>
    Private Sub DeleteList()
        ' Flag processing
        IsProcessing = True

        If Not SelectedList Is Nothing Then
            ' Get the listID of the list we are deleting.
            Dim sListID As String = SelectedList.ListID

            ' BNUtilities-8 TTP#14 - ensures that user changed lists will be synchronized upon closing the main render.
            mbUserListsChanged = mbUserListsChanged Or SelectedList.IsUserList

            ' Notify container form that we are deleting a list.
            RaiseEvent BeforeDeleteList()

            ' The list ID was read above, because after RemoveSelectedNode the selected list no
            ' longer refers to this list.
            If goSymbolListManager.DeleteList(SelectedList) = True Then

                ' Remove list from folder treeview node.
                ctlNSTreeview.RemoveSelectedNode()

                ' Display the OmniScan counts based on selection.
                ctlNSTreeview.RefreshSymbolCount(False)

                ' Notify container form that we deleted a list.
                RaiseEvent ListDeleted(sListID)

            End If
        End If

        ' Processing completed.
        IsProcessing = False

    End Sub


    ''' <summary>
    ''' Entry point for renaming a list, also called directly by CloneList and OnImportList after
    ''' they clear IsProcessing.
    ''' </summary>
    Private Sub OnRenameList(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing Then
                RenameList()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only list nodes are analyzed. A folder node or an empty selection does nothing.
    ''' </summary>
    Private Sub cmdScanNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScanNow.Click
        Dim sStackTrace As String = String.Empty
        Try
            If ctlNSTreeview.SelectedNode Is Nothing Then
                Exit Sub
            End If
            If TypeOf ctlNSTreeview.SelectedNode Is CNSTreeNodeSymbolList Then
                AnalyzeList(CType(ctlNSTreeview.SelectedNode, CNSTreeNodeSymbolList).SymbolList, True)
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Shows an information message and changes nothing. It does not check IsProcessing.
    ''' </summary>
    Private Sub OnConvertToStatic(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            NSMsgBox("Save as ""My Symbols"" List is not implemented yet.", MsgBoxStyle.Information, "OmniScan")
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows an information message and changes nothing, like OnConvertToStatic.
    ''' </summary>
    Private Sub OnConvertToGroup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            NSMsgBox("Save as Custom Group is not implemented yet.", MsgBoxStyle.Information, "OmniScan")
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Starts an in-place edit of the selected list's node, first setting its text to the current
    ''' name. For a custom group, the name comes from goGroupsManager, and the method exits silently
    ''' when the group is gone. Non-editable lists get no edit, though mbUserListsChanged is still
    ''' updated for user lists.
    ''' </summary>
    Private Sub RenameList()
        Dim sName As String

        ' Do nothing if processing.
        If IsProcessing Then
            Exit Sub
        End If

        If SelectedList Is Nothing Then
            Exit Sub
        End If

        ' BNUtilities-8 TTP#14 - ensures that user changed lists will be synchronized upon closing the main render.
        mbUserListsChanged = mbUserListsChanged Or SelectedList.IsUserList

        If SelectedList.IsCustomGroup Then
            If Not goGroupsManager.GroupExists(SelectedList.ListID) Then
                Exit Sub
            End If
            sName = goGroupsManager.Groups(SelectedList.ListID).Name
        Else
            sName = SelectedList.ListName
        End If

        ' LabelEdit is turned on first because TreeNode.BeginEdit throws when the tree's LabelEdit
        ' is False.
        If SelectedList.IsEditable = True Then
            CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList).Text = sName
            moTreeView.LabelEdit = True
            moTreeView.SelectedNode.BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' Menu handler for adding a folder. It ignores the request while another command is
    ''' processing.
    ''' </summary>
    Private Sub OnAddNewFolder(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing Then
                AddNewFolder()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a folder in the manager and adds its node at the root of moTreeView. The node is
    ''' selected, scrolled into view, and a rename edit is started on it.
    ''' </summary>
    Private Sub AddNewFolder()
        Dim oFolder As CSymbolListFolder
        Dim oNode As TreeNode

        ' Flag processing
        IsProcessing = True

        ' Add new folder after the first root node.
        oFolder = goSymbolListManager.AddFolder(Nothing)

        If Not oFolder Is Nothing Then
            ' Add folder to folder treeview node.
            oNode = AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 1)

            ' Notify container form that we added a folder.
            RaiseEvent FolderAdded(oFolder.FolderID)

            ' Display the new folder.
            moTreeView.SelectedNode = oNode

            ' Display the OmniScan counts based on selection.
            ctlNSTreeview.RefreshSymbolCount(True)
            ' Scrolls so the new root-level folder is visible, since it may be outside the current
            ' view.
            ctlNSTreeview.EnsureSelectedNodeVisible(1)

            ' Processing completed.
            IsProcessing = False

            ' IsProcessing was cleared just before this, because OnRenameFolder ignores calls
            ' while it is True.
            Call OnRenameFolder(Nothing, Nothing)
        End If

        ' Processing completed.
        IsProcessing = False
    End Sub

    ''' <summary>
    ''' Menu handler for deleting a folder. It ignores the request while another command is
    ''' processing.
    ''' </summary>
    Private Sub OnDeleteFolder(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing Then
                DeleteFolder()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the IsProcessing check of its caller, so it is also a no-op if called directly
    ''' during processing. Node removal, reformatting, the event and the count refresh happen only
    ''' when the manager reports success.
    ''' </summary>
    Private Sub DeleteFolder()
        Dim sID As String

        If Not IsProcessing Then
            ' Flag processing
            IsProcessing = True

            If Not SelectedFolder Is Nothing Then
                ' Get the folderID of the folder we are deleting.
                sID = SelectedFolder.FolderID

                If goSymbolListManager.DeleteFolder(SelectedFolder) = True Then

                    ' Remove folder from folder treeview node.
                    ctlNSTreeview.RemoveSelectedNode()
                    ' Reformats the remaining nodes after the folder node has left the tree.
                    FormatNodeProperties()

                    ' Notify container form that we deleted a folder.
                    RaiseEvent FolderDeleted(sID)

                    ' Display the OmniScan counts based on selection.
                    ctlNSTreeview.RefreshSymbolCount(False)

                End If
            End If

            ' Processing completed.
            IsProcessing = False
        End If

    End Sub

    ''' <summary>
    ''' Entry point for renaming a folder, also called directly by AddNewFolder after it clears
    ''' IsProcessing.
    ''' </summary>
    Private Sub OnRenameFolder(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing Then
                RenameFolder()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Starts an in-place edit of the selected folder. Whether the folder may be renamed is decided
    ''' later, in BeforeLabelEdit.
    ''' </summary>
    Private Sub RenameFolder()
        ' Do nothing if processing.
        If IsProcessing Then
            Exit Sub
        End If

        If SelectedFolder Is Nothing Then
            Exit Sub
        End If

        ' A node already being edited is left alone, rather than starting a second edit.
        If moTreeView.SelectedNode.IsEditing Then
            Exit Sub
        End If

        moTreeView.LabelEdit = True
        moTreeView.SelectedNode.BeginEdit()
    End Sub

    ''' <summary>
    ''' Imports a list into the first editable folder and adds it as an unchecked node, unlike
    ''' CloneList, which adds copies checked. The new node is selected before AnalyzeList, so
    ''' SelectedList refers to the imported list there. Rename editing starts at the end.
    ''' </summary>
    Private Sub OnImportList(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            Dim oFolder As CSymbolListFolder
            Dim oSymbolList As CSymbolList
            Dim oNode As CNSTreeNodeSymbolList
            Dim oFolderNode As CNSTreeNodeFolder
            Dim sMsg As String = Nothing

            oFolderNode = FindFirstEditableFolderNode(True)

            If Not oFolderNode Is Nothing Then
                oFolder = oFolderNode.Folder

                ' Notify container form that we are adding a list.
                RaiseEvent BeforeAddList()

                ' Import a list into folder.
                oSymbolList = goSymbolListManager.ImportList(oFolder)

                If Not oSymbolList Is Nothing Then

                    ' BNUtilities-8 TTP#14 - ensures that user changed lists will be synchronized upon closing the main render.
                    mbUserListsChanged = mbUserListsChanged Or oSymbolList.IsUserList

                    ' Add list to folder treeview node.
                    oNode = AddTreeNode_List(oFolderNode.Nodes, oSymbolList, 1, enuCheckBoxState.enuUnchecked)

                    ' Notify container form that we added a list.
                    RaiseEvent ListAdded(oSymbolList.ListID)

                    ' Display the list.
                    moTreeView.SelectedNode = oNode
                    ' Updates color of child nodes
                    SetChildTreeNodeProperties(moTreeView.SelectedNode)

                    ' Refresh OmniScan list count.
                    If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sMsg) Then
                        ' AnalyzeList returned False, and sMsg holds the text shown to the user as
                        ' compile errors. The import itself is kept.
                        DisplayCompileErrors(sMsg)
                    End If

                    ' Refresh critera and rule display.
                    RefreshCriteriaRuleDisplay()

                    ' Display the OmniScan counts based on selection.
                    ctlNSTreeview.RefreshSymbolCount(True)

                    ' Rename new search list.
                    Call OnRenameList(Nothing, Nothing)

                End If
            End If

            ' Processing completed.
            IsProcessing = False
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Export only runs when a list is selected and no other command is processing.
    ''' </summary>
    Private Sub OnExportList(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            If Not IsProcessing AndAlso Not SelectedList Is Nothing Then
                goSymbolListManager.ExportList(SelectedList)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Restores from a backup and, on success, reloads the control and raises RestoreLists. The
    ''' four restore handlers differ only in the first argument (True here and in the other manual
    ''' handler), the last argument, and whether mbUserListsChanged is cleared.
    ''' </summary>
    Private Sub OnRestoreListsFromManualBackup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty
        Try
            Dim dummy As Boolean

            If goSymbolListManager.RestoreFromBackup(True, False, False, True, True, dummy) Then
                Reload()
                RaiseEvent RestoreLists()
                NSMsgBox("The OmniScan Restore process completed successfully.", MsgBoxStyle.Information, "OmniScan Restore")

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Like the manual restore but with False as the first argument. On success it also clears
    ''' mbUserListsChanged, so edits made earlier in this session are no longer flagged for
    ''' synchronization on close.
    ''' </summary>
    Private Sub OnRestoreListsFromAutoBackup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty
        Try
            Dim dummy As Boolean

            If goSymbolListManager.RestoreFromBackup(False, False, False, True, True, dummy) Then
                Reload()
                mbUserListsChanged = False
                RaiseEvent RestoreLists()
                NSMsgBox("The OmniScan Restore process completed successfully.", MsgBoxStyle.Information, "OmniScan Restore")

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same as OnRestoreListsFromManualBackup, except that True is passed as the last argument.
    ''' </summary>
    Private Sub OnRestoreOTListsFromManualBackup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty
        Try

            If goSymbolListManager.RestoreFromBackup(True, False, False, True, True, True) Then
                Reload()
                RaiseEvent RestoreLists()
                NSMsgBox("The OmniScan Restore process completed successfully.", MsgBoxStyle.Information, "OmniScan Restore")

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same as OnRestoreListsFromAutoBackup, except that True is passed as the last argument. It
    ''' likewise clears mbUserListsChanged.
    ''' </summary>
    Private Sub OnRestoreOTListsFromAutoBackup(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty
        Try

            If goSymbolListManager.RestoreFromBackup(False, False, False, True, True, True) Then
                Reload()
                mbUserListsChanged = False
                RaiseEvent RestoreLists()
                NSMsgBox("The OmniScan Restore process completed successfully.", MsgBoxStyle.Information, "OmniScan Restore")

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Runs a backup and shows a message only when BackupOmniScan returns True. A False result
    ''' gives no feedback here.
    ''' </summary>
    Private Sub OnBackupLists(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sStackTrace As String = String.Empty
        Try
            If goSymbolListManager.BackupOmniScan(True) Then
                NSMsgBox("The OmniScan Backup process completed successfully.", MsgBoxStyle.Information, "OmniScan Restore")

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the detail panels for the newly selected node. A folder disables list editing and
    ''' the list buttons. A list enables controls according to its IsDeletable, IsClonable,
    ''' IsEditable, IsViewable and BasedOn values, then fills the sort fields. The busy cursor set
    ''' here is always restored in Finally.
    ''' </summary>
    Private Sub moTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles moTreeView.AfterSelect
        Dim sStackTrace As String = String.Empty
        Dim sListID As String
        Try
            ' Show mouse busy while analyzing lists from library
            goMouse.Busy()
            Cursor.Current = Cursors.WaitCursor
            ' Clear old list settings.
            lvStartLists.Items.Clear()
            lvCriteriaRules.Items.Clear()

            ' Folders are checked first, so a folder selection never reaches the list branch.
            If Not SelectedFolder Is Nothing Then
                pnlListDefinition.Enabled = False
                EnableSortCriteria()
                ctlLibrary.Enabled = False
                cmdDeleteList.Enabled = False
                cmdCloneList.Enabled = False
                cmdScanNow.Enabled = False
            ElseIf Not SelectedList Is Nothing Then
                Dim oSymbolList As CSymbolList
                oSymbolList = SelectedList

                cmdDeleteList.Enabled = oSymbolList.IsDeletable
                cmdCloneList.Enabled = oSymbolList.IsClonable
                cmdScanNow.Enabled = True

                ' Only lists whose BasedOn is "M" or "T" get the update-interval frame. For all
                ' others, the frame is disabled.
                If oSymbolList.BasedOn = "M" OrElse oSymbolList.BasedOn = "T" Then
                    fraUpdateInterval.Enabled = True
                    upDownUpdateIntervalMinutes.Enabled = oSymbolList.IsEditable

                    ' Non-editable lists hide the minute spinner and label and use shorter option
                    ' text. The apply button is only enabled for editable lists that are already
                    ' analyzed.
                    If (Not oSymbolList.IsEditable) Then
                        upDownUpdateIntervalMinutes.Visible = False
                        lblUpdateMinute.Visible = False
                        optAutomaticListUpdate.Text = TL("Automatically update the scan")
                    Else
                        optAutomaticListUpdate.Text = TL("Automatically update every")
                        upDownUpdateIntervalMinutes.Visible = True
                        lblUpdateMinute.Visible = True
                        btnApplyUpdateFrequency.Enabled = oSymbolList.IsAnalyzed
                    End If

                    PopulateUpdateInterval(oSymbolList)
                Else
                    fraUpdateInterval.Enabled = False
                End If

                ' The list panels and start lists are filled only for viewable lists. The criteria
                ' section is enabled only when the list has at least one start list.
                If oSymbolList.IsViewable Then
                    Dim bIsEditable As Boolean = oSymbolList.IsEditable

                    pnlListDefinition.Enabled = True
                    EnableSortCriteria()
                    PopulateCriteriaRules()
                    PopulateStartLists()
                    cmdAddStartList.Enabled = bIsEditable
                    cmdDeleteStartList.Enabled = bIsEditable
                    EnableCriteriaRuleButtons()

                    'If your selected list has no start lists than Disable the Criteria rule
                    If SelectedList.StartLists.Count = 0 Then
                        DisableCriteriaSection()
                    Else
                        EnableCriteriaSection()
                    End If

                Else
                    ' A non-viewable list keeps the panels empty and disables the library.
                    lvStartLists.Items.Clear()
                    lvCriteriaRules.Items.Clear()
                    EnableSortCriteria()
                    ctlLibrary.Enabled = False
                End If

                ' With no sort criteria, the text is reset so the previous list's criteria are not
                ' left showing.
                If Not oSymbolList.SortCriteria Is Nothing Then
                    If oSymbolList.SortCriteria.IsTechnicalRule Then
                        txtSortCriteria.Text = oSymbolList.SortCriteria.RuleDisplayText
                    Else
                        txtSortCriteria.Text = oSymbolList.SortCriteria.FieldDisplayName
                    End If
                Else
                    txtSortCriteria.ResetText()
                End If
                txtSortCriteria.Refresh()


                ' An empty sort order, or one starting with "ASC" in any case, selects index 0;
                ' anything else selects 1. For example, "asc" gives 0 and "DESC" gives 1.
                cmbSortOrder.SelectedIndex = TIIf(oSymbolList.SortOrder = String.Empty OrElse (oSymbolList.SortOrder.ToUpper.StartsWith("ASC")), 0, 1)
                numTopMembers.Value = oSymbolList.TopSymbolsCount
                sListID = SelectedList.ListID

                ' DoEvents lets pending messages run, which may change the selection. ListSelected
                ' is only raised if the same list, compared by the ID saved above, is still
                ' selected.
                System.Windows.Forms.Application.DoEvents()
                If Not SelectedList Is Nothing AndAlso SelectedList.ListID = sListID Then

                    ' Set flag so we don't change the selected list when we check the list
                    ' in the MRU list.
                    mbSuspendSetSelectedList = True

                    ' Notify container form that we selected a list.
                    RaiseEvent ListSelected(SelectedList.ListID)

                    ' Clear the flag.
                    mbSuspendSetSelectedList = False

                End If
            End If
        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        Finally
            Cursor.Current = Cursors.Default
            goMouse.Done()
        End Try
    End Sub

    ''' <summary>
    ''' Cancels any label edit on a folder or list that is not editable. This is the only
    ''' editability check for folder renames. With neither a folder nor a list selected, the edit is
    ''' left as requested.
    ''' </summary>
    Private Sub moTreeView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles moTreeView.BeforeLabelEdit
        Dim sStackTrace As String = String.Empty

        Try
            If Not SelectedFolder Is Nothing Then
                e.CancelEdit = Not SelectedFolder.IsEditable
            ElseIf Not SelectedList Is Nothing Then
                e.CancelEdit = Not SelectedList.IsEditable
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sStackTrace, True)
        End Try
    End Sub

End Class
