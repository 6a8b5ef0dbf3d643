' Manages the start lists that feed the currently selected list, the criteria-rule popup menu, and
' the creation of new lists in the tree. Buttons and menu items hand off to OnAddStartList and
' OnDeleteStartList. Both change SelectedList through goSymbolListManager, then re-analyze it,
' refresh symbol counts and the criteria display, set mbUserListsChanged and raise
' ListRecalculated. The OnAdd*List handlers pick a folder node and a list type and pass them to
' OnAddNewList. OnAddNewList creates the list, inserts its tree node and raises BeforeAddList,
' ListAdded and EditList in that order. IsProcessing is shared state that stops an add or clone
' from starting while another is under way.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports OSIndicators
Imports System.Runtime.InteropServices

Partial Public Class ctlLanraFen
    Inherits ctlVB6UserControlBase


#Region " Properties / Declarations "

    ''' <summary>
    ''' Raised by OnAddNewList once a target folder is known, before the group or list is created.
    ''' </summary>
    Public Event BeforeAddList As BeforeAddListEventHandler
    ''' <summary>
    ''' Raised with the new list's ListID after its tree node has been added, but before the node is
    ''' selected and the rename prompt runs.
    ''' </summary>
    Public Event ListAdded As ListAddedEventHandler
    ''' <summary>
    ''' Raised last in OnAddNewList, after the optional rename, with the new list's ListID.
    ''' </summary>
    Public Event EditList As EditListEventHandler


#End Region


#Region " Control Event Handlers "

    ''' <summary>
    ''' Has no Handles clause, so it runs only where AddHandler attaches it; it only reports the
    ''' clicked item's text in a message box.
    ''' </summary>
    Private Sub LibraryContextMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            Dim menuItem As MenuItem = DirectCast(sender, MenuItem)
            NSMsgBox("Rule '" & menuItem.Text & "' was clicked.", MsgBoxStyle.Information, "Rule Library")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            ' The catch filter calls FilterNativeException first, which can fill sMsg with native
            ' exception details. Only exceptions the filter accepts reach this LogError call; the
            ' rest propagate to the caller. The handlers below repeat this pattern.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Attached at runtime by GetLibraryMenuItems to the trailing "Open Criteria Library..." entry;
    ''' it has no Handles clause of its own.
    ''' </summary>
    Private Sub mnuOpenLibraryManger_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            OpenCriteriaLibrary()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the add-rule submenu every time the menu opens, so the library entries match the
    ''' current contents of moCriteriaLibrary.
    ''' </summary>
    Private Sub mnuCriteriaRules_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCriteriaRules.Popup
        Dim sMsg As String = String.Empty

        Try
            EnableCriteriaRuleButtons()

            ' Clearing first keeps repeated popups from stacking duplicate entries; the two fixed
            ' rule items are the same instances added again each time.
            mnuAddCriteriaRule.MenuItems.Clear()
            mnuAddCriteriaRule.MenuItems.Add(mnuAddTechFormulaRule)
            mnuAddCriteriaRule.MenuItems.Add(mnuAddFundamentalRangeRule)

            ' Add(String) returns the new "Criteria Library" MenuItem, and the generated library
            ' items become its children.
            mnuAddCriteriaRule.MenuItems.Add("Criteria Library").MenuItems.AddRange(GetLibraryMenuItems())

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the library submenu as an array: the rule names sorted, then a separator, then an
    ''' entry that opens the library. For example, rules "Beta" and "Alpha" give [Alpha, Beta, "-",
    ''' Open Criteria Library...]. An empty library gives only [Open Criteria Library...]. Duplicate
    ''' rule names produce duplicate entries.
    ''' </summary>
    Private Function GetLibraryMenuItems() As MenuItem()
        Dim oNameList As New ArrayList
        For Each oRule As CCriteriaRule In moCriteriaLibrary
            oNameList.Add(oRule.Name)
        Next
        oNameList.Sort()

        Dim oMenu As MenuItem
        ' Declaring the bound as -1 creates a zero-length array, so GetUpperBound returns -1 and
        ' the first ReDim Preserve grows it to exactly one slot.
        Dim oMenuList(-1) As MenuItem
        For Each sName As String In oNameList
            oMenu = New MenuItem(sName)
            ' Every rule entry shares the same click handler, CriteriaLibraryRuleAdded.
            AddHandler oMenu.Click, AddressOf CriteriaLibraryRuleAdded
            ReDim Preserve oMenuList(oMenuList.GetUpperBound(0) + 1)
            oMenuList(oMenuList.GetUpperBound(0)) = oMenu
        Next

        ' The separator is added only when at least one rule entry exists, so an empty library has
        ' no leading divider.
        If oMenuList.GetLength(0) > 0 Then
            oMenu = New MenuItem("-")
            ReDim Preserve oMenuList(oMenuList.GetUpperBound(0) + 1)
            oMenuList(oMenuList.GetUpperBound(0)) = oMenu
        End If

        oMenu = New MenuItem("Open Criteria Library...")
        AddHandler oMenu.Click, AddressOf mnuOpenLibraryManger_Click
        ReDim Preserve oMenuList(oMenuList.GetUpperBound(0) + 1)
        oMenuList(oMenuList.GetUpperBound(0)) = oMenu

        Return oMenuList
    End Function
    ''' <summary>
    ''' Sets the enabled state and captions of the start-list menu just before it is shown.
    ''' </summary>
    Private Sub mnuStartLists_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuStartLists.Popup
        Dim sMsg As String = String.Empty

        Try
            '  Get the count of start lists.
            Dim lStartListCount As Int32 = lvStartLists.SelectedIndices.Count
            Dim bMultiSelect As Boolean = (lStartListCount > 1)

            ' Adding needs a selected, editable list. Deleting also needs at least one selected
            ' row in lvStartLists.
            mnuAddStartList.Enabled = (Not SelectedList Is Nothing AndAlso SelectedList.IsEditable)
            mnuDeleteStartList.Enabled = (lStartListCount > 0 AndAlso Not SelectedList Is Nothing AndAlso SelectedList.IsEditable)

            mnuAddStartList.Text = TL("Add List")
            ' The plural caption is used only when more than one row is selected. IIf evaluates
            ' both TL calls whatever the condition.
            mnuDeleteStartList.Text = CStr(IIf(bMultiSelect, TL("Delete Lists"), TL("Delete List")))

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as mnuAddStartList_Click: nothing happens unless SelectedList is set, then the
    ''' button states are re-evaluated after the add.
    ''' </summary>
    Private Sub cmdAddStartList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddStartList.Click
        Dim sMsg As String = String.Empty

        Try

            If SelectedList Is Nothing Then
                NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            OnAddStartList()

            ' Start lists may have changed, so the criteria-rule button states are refreshed.
            EnableCriteriaRuleButtons()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try

    End Sub

    ''' <summary>
    ''' Menu counterpart of cmdAddStartList_Click, with the same SelectedList guard.
    ''' </summary>
    Private Sub mnuAddStartList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddStartList.Click
        Dim sMsg As String = String.Empty

        Try
            If SelectedList Is Nothing Then
                NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            OnAddStartList()

            EnableCriteriaRuleButtons()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens frmSelectSymbolList on every folder, with the current list as context. If the user
    ''' confirms, each chosen list is appended to SelectedList and shown as a selected row. The list
    ''' is then re-analyzed: OmniScript is updated on success, and compile errors are shown on
    ''' failure. After that the counts, criteria display and change flag are refreshed and
    ''' ListRecalculated is raised. Cancelling changes nothing except focus.
    ''' </summary>
    Private Sub OnAddStartList()
        Dim sMsg As String = String.Empty

        Try

            Dim oFrm As New frmSelectSymbolList
            Dim lIndex As Int32
            Dim oList As CSymbolList

            Cursor.Current = Cursors.WaitCursor

            oFrm.Initialize(goSymbolListManager.Folders, SelectedList)
            If oFrm.ShowDialog() = DialogResult.OK Then
                ' Existing rows are deselected so that, after the loop, only the newly added rows
                ' are selected.
                For lIndex = 0 To lvStartLists.Items.Count - 1
                    lvStartLists.Items(lIndex).Selected = False
                Next

                ' The loop runs to GetUpperBound(0); an empty selection array has an upper bound
                ' of -1, so the body is skipped.
                For lIndex = 0 To oFrm.SelectedLists.GetUpperBound(0)
                    oList = oFrm.SelectedLists(lIndex)

                    SelectedList.AddStartList(oList)

                    Dim oLvItem As ListViewItem = lvStartLists.Items.Add(oList.ListName)
                    oLvItem.SubItems.Add(oList.CountText)
                    ' The Tag keeps the CSymbolList itself; OnDeleteStartList reads it back to
                    ' choose which DeleteStartList overload to call.
                    oLvItem.Tag = oList
                    oLvItem.Selected = True
                Next

                Dim sStatus As String
                ' UpdateOmniScript runs only when AnalyzeList succeeds; otherwise the status text
                ' it returns is shown as compile errors.
                If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sStatus) Then
                    DisplayCompileErrors(sStatus)
                Else
                    goSymbolListManager.UpdateOmniScript(SelectedList, False)
                End If
                ctlNSTreeview.RefreshSymbolCount(False)

                RefreshCriteriaRuleDisplay()

                ' Or-accumulating means the flag stays True once any user list changes; nothing in
                ' this file resets it.
                mbUserListsChanged = (mbUserListsChanged Or SelectedList.IsUserList)

                RaiseEvent ListRecalculated(SelectedList.ListID)

                ' The last row is selected, and the criteria section is enabled once at least one
                ' start list exists.
                If lvStartLists.Items.Count > 0 Then
                    lvStartLists.Items(lvStartLists.Items.Count - 1).Selected = True

                    If lvStartLists.Items.Count > 0 Then EnableCriteriaSection()
                End If
            End If

            lvStartLists.Focus()
            oFrm.Dispose()
            Cursor.Current = Cursors.Default

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Removes every selected row from SelectedList through goSymbolListManager. The list is
    ''' re-analyzed and observers are notified only if at least one deletion succeeded.
    ''' </summary>
    Private Sub OnDeleteStartList()
        Dim sMsg As String = String.Empty

        Try
            Dim lIndex As Int32
            Dim sStatus As String

            Dim bDeleted, bListsChanged As Boolean

            Cursor.Current = Cursors.WaitCursor
            lvStartLists.BeginUpdate()
            If Not SelectedList Is Nothing AndAlso lvStartLists.SelectedIndices.Count > 0 Then
                ' The loop runs from last to first so removing a row does not shift the rows not
                ' yet visited. For example, with rows 0 to 3 and rows 1 and 3 selected, row 3 and
                ' then row 1 are removed. A forward loop would move row 3 down to index 2 and
                ' never reach it.
                For lIndex = lvStartLists.Items.Count - 1 To 0 Step -1
                    If lvStartLists.Items(lIndex).Selected Then

                        bDeleted = False
                        ' The Tag type picks the overload: a CSymbolList deletes that list, and a
                        ' String deletes by that text. Any other Tag leaves bDeleted False.
                        If TypeOf lvStartLists.Items(lIndex).Tag Is CSymbolList Then
                            '  Delete the individual list.
                            bDeleted = goSymbolListManager.DeleteStartList(SelectedList, _
                                    CType(lvStartLists.Items(lIndex).Tag, CSymbolList))
                        ElseIf TypeOf lvStartLists.Items(lIndex).Tag Is String Then
                            'Special case of "my symbols".
                            bDeleted = goSymbolListManager.DeleteStartList(SelectedList, _
                                    CStr(lvStartLists.Items(lIndex).Tag))

                        End If

                        ' On failure the row stays, a message is shown and the loop moves on to
                        ' the remaining selected rows.
                        If bDeleted Then
                            lvStartLists.Items(lIndex).Remove()

                            bListsChanged = True
                        Else
                            NSMsgBox(TL(String.Format("Error trying to delete the list '{0}'.{1}{1}Operation will continue...", _
                                                        lvStartLists.Items(lIndex).Text, vbNewLine)), MsgBoxStyle.Information, TL("Deletion Error"))
                        End If
                    End If
                Next

                ' With no start lists left, the criteria section is disabled.
                If lvStartLists.Items.Count = 0 Then DisableCriteriaSection()
            End If

            ' BeginUpdate and EndUpdate bracket the removals so the view repaints once rather than
            ' once per row.
            lvStartLists.EndUpdate()

            ' Unlike OnAddStartList, a successful analysis here is not followed by an OmniScript
            ' update; failure still shows compile errors.
            If bListsChanged Then
                '  Analyze the list.
                If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sStatus) Then
                    DisplayCompileErrors(sStatus)
                End If
                ctlNSTreeview.RefreshSymbolCount(False)

                RefreshCriteriaRuleDisplay()

                mbUserListsChanged = (mbUserListsChanged Or SelectedList.IsUserList)

                RaiseEvent ListRecalculated(SelectedList.ListID)
            End If

            Cursor.Current = Cursors.Default

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the rows from SelectedList.StartLists in their stored order, with the same columns
    ''' and Tag as OnAddStartList. With no selected list the view is left empty.
    ''' </summary>
    Private Sub PopulateStartLists()
        lvStartLists.Items.Clear()

        '  Now fill with current filters.
        If Not SelectedList Is Nothing Then
            For Each oList As CSymbolList In SelectedList.StartLists
                Dim oLvItem As ListViewItem = lvStartLists.Items.Add(oList.ListName)
                oLvItem.SubItems.Add(oList.CountText)
                oLvItem.Tag = oList
            Next
        End If

    End Sub

    Private Sub cmdDeleteStartList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDeleteStartList.Click
        Dim sMsg As String = String.Empty

        Try
            OnDeleteStartList()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try

    End Sub

    Private Sub mnuDeleteStartList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteStartList.Click
        Dim sMsg As String = String.Empty

        Try
            OnDeleteStartList()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try

    End Sub

    ''' <summary>
    ''' The count column is held at 50 pixels and the name column takes the rest; for example, a
    ''' width of 300 gives 250 and 50.
    ''' </summary>
    Private Sub lvStartLists_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvStartLists.Resize
        Dim sMsg As String = String.Empty

        Try
            lvStartLists.Columns(0).Width = lvStartLists.Width - 50
            lvStartLists.Columns(1).Width = 50

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Routes to OnAddStaticList when IsSelectedNodeStatic reports the selected node as static, and
    ''' to OnAddScanList otherwise.
    ''' </summary>
    Private Sub OnAddList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            Dim bIsImmovable As Boolean = True
            If IsSelectedNodeStatic(bIsImmovable) Then
                'User is adding a static list.
                OnAddStaticList(sender, e)
            Else
                OnAddScanList(sender, e)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Even when no folder is found the message is shown and OnAddNewList is still called. Given
    ''' Nothing, OnAddNewList only sets and clears IsProcessing.
    ''' </summary>
    Private Sub OnAddPairTraderList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            Dim oFolderTreeNode As CNSTreeNodeFolder = FindFirstEditableFolderNode(True)

            If oFolderTreeNode Is Nothing Then
                NSMsgBox("Unable to find or create folder to add List to.", MsgBoxStyle.Information, "PairTrader")
            End If

            ' Skipped while another add or clone is under way.
            If Not IsProcessing Then
                OnAddNewList(oFolderTreeNode, EldeLin.ILanraFenList.enuListType.enuPairTrader)
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as OnAddPairTraderList, but it creates a custom list in the first editable folder.
    ''' </summary>
    Private Sub OnAddScanList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            Dim oFolderTreeNode As CNSTreeNodeFolder = FindFirstEditableFolderNode(True)

            If oFolderTreeNode Is Nothing Then
                NSMsgBox("Unable to find or create folder to add List to.", MsgBoxStyle.Information, "OmniScan")
            End If

            If Not IsProcessing Then
                OnAddNewList(oFolderTreeNode, EldeLin.ILanraFenList.enuListType.enuCustomList)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Targets the node returned by FindStaticFolderNode and creates a static symbol list there.
    ''' </summary>
    Private Sub OnAddStaticList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try

            Dim oFolderTreeNode As CNSTreeNodeFolder = FindStaticFolderNode()

            If oFolderTreeNode Is Nothing Then
                NSMsgBox("Unable to find or create ""My Symbols"" folder to add List to.", MsgBoxStyle.Information, "OmniScan")
            End If

            If Not IsProcessing Then
                OnAddNewList(oFolderTreeNode, EldeLin.ILanraFenList.enuListType.enuStaticSymbolList)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub

    ''' <summary>
    ''' Targets the node returned by FindGroupsFolderNode and creates a custom group list; the
    ''' message text matches the static-list case.
    ''' </summary>
    Private Sub OnAddGroupList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try

            Dim oFolderTreeNode As CNSTreeNodeFolder = FindGroupsFolderNode()

            If oFolderTreeNode Is Nothing Then
                NSMsgBox("Unable to find or create ""My Symbols"" folder to add List to.", MsgBoxStyle.Information, "OmniScan")
            End If

            If Not IsProcessing Then
                OnAddNewList(oFolderTreeNode, EldeLin.ILanraFenList.enuListType.enuCustomGroup)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try
    End Sub


#Region " List Command Handlers "


    ''' <summary>
    ''' Creates a list of the given type in the node's folder and adds it to the tree under that
    ''' node. Nothing is created when oFolderTreeNode is Nothing. For group lists a group is created
    ''' first, and its Symbol is passed to AddSymbolList; other types pass an empty string.
    ''' </summary>
    Private Sub OnAddNewList(ByVal oFolderTreeNode As CNSTreeNodeFolder, ByVal nListType As EldeLin.ILanraFenList.enuListType)
        Dim sMsg As String = String.Empty

        Try
            Dim oTargetFolder As CSymbolListFolder
            Dim oList As CSymbolList
            Dim oNode As CNSTreeNodeSymbolList
            Dim oGroup As CCustomGroup = Nothing

            ' Set before any work, so handlers that check IsProcessing, such as OnCloneList and
            ' the OnAdd*List handlers, do nothing until it is cleared.
            IsProcessing = True

            If Not oFolderTreeNode Is Nothing Then
                oTargetFolder = oFolderTreeNode.Folder
                RaiseEvent BeforeAddList()

                Dim sSymbol As String
                If nListType = ILanraFenList.enuListType.enuCustomGroup Then
                    oGroup = goGroupsManager.CreateGroup()
                    ' If no group was created, the flag is cleared and the method leaves before
                    ' any list is created.
                    If oGroup Is Nothing Then
                        IsProcessing = False
                        Exit Sub
                    End If

                    sSymbol = oGroup.Symbol
                Else
                    sSymbol = ""
                End If

                oList = goSymbolListManager.AddSymbolList(oTargetFolder, nListType, sSymbol)


                ' If AddSymbolList returns Nothing, no node is added and no events after
                ' BeforeAddList are raised.
                If Not oList Is Nothing Then
                    mbUserListsChanged = (mbUserListsChanged Or oList.IsUserList)

                    If nListType = ILanraFenList.enuListType.enuCustomGroup Then
                        ' Group lists take the group's DisplayName rather than being renamed by
                        ' the user.
                        oList.ListName = oGroup.DisplayName
                    End If

                    Dim eCheck As enuCheckBoxState
                    ' Select Case True takes the first matching case, so a list that is always
                    ' analyzed gets the locked state even if IsAnalyzed is also True.
                    Select Case True
                        Case oList.IsAlwaysAnalyzed
                            eCheck = enuCheckBoxState.enuLocked
                        Case oList.IsAnalyzed
                            eCheck = enuCheckBoxState.enuChecked
                        Case Else
                            eCheck = enuCheckBoxState.enuUnchecked
                    End Select

                    '  Add the list to the tree.
                    oNode = AddTreeNode_List(oFolderTreeNode.Nodes, oList, 1, eCheck)

                    RaiseEvent ListAdded(oList.ListID)

                    ' The new node is selected before SetChildTreeNodeProperties runs on
                    ' SelectedNode and before the rename step.
                    moTreeView.SelectedNode = oNode

                    With moTreeView
                        SetChildTreeNodeProperties(.SelectedNode)
                    End With
                    ctlNSTreeview.RefreshSymbolCount(True)
                    IsProcessing = False

                    '  Dont make the user rename Groups lists. Just let them add the symbols
                    If nListType <> ILanraFenList.enuListType.enuCustomGroup Then
                        ' Every type except custom groups goes straight into a rename after
                        ' creation.
                        OnRenameList(Nothing, Nothing)
                    End If

                    RaiseEvent EditList(oList.ListID)
                End If
            End If

            IsProcessing = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, False)
        End Try
    End Sub

    ''' <summary>
    ''' CloneList runs only when no other add or clone is in progress.
    ''' </summary>
    Private Sub OnCloneList(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sMsg As String = String.Empty

        Try
            If IsProcessing = False Then
                CloneList()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, True)
        End Try

    End Sub


#End Region


#End Region

End Class
