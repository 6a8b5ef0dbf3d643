' Manages the criteria-rule list view of a list-definition control: reordering rules, applying
' rules added or edited in the editors, rebuilding the view from SelectedList.CriteriaRules, and
' switching buttons and menus on or off. Changes go first into SelectedList (directly or through
' goSymbolListManager). The list is then analyzed, its OmniScript regenerated and reloaded, and
' ctlNSTreeview symbol counts refreshed. Only after that is the list view rebuilt, so row i always
' mirrors CriteriaRules(i). mbCriteriaRuleUpdating is raised around selection changes the code
' makes itself. Most handlers log native exception details through FilterNativeException, and the
' resize handlers enforce minimum panel sizes.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports OSEditor
Imports OSIndicators
Imports OSUtility
Imports EldeLin
Imports OSWinGUI
Imports OSWinGUIEx
Imports C1.Win.C1TrueDBGrid
Imports OSVendorUtils
Imports System.Data.OleDb

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase

    ''' <summary>
    ''' The loop runs from the second-to-last row upward so that a selected block moves down one
    ''' step per call. Example: rows 2 and 3 selected, row 4 not. At i=3, row 3 swaps with row 4 and
    ''' the selection moves to row 4. At i=2, row 3 is now unselected, so row 2 swaps too. The
    ''' result is rows 3 and 4 selected.
    ''' </summary>
    Private Sub OnMoveCriteriaRuleDown()
        Dim sNativeInfo As String = String.Empty
        Dim sSymbolKey As String
        Dim sIndicatorKey As String
        Dim sDescription As String
        Dim i As Integer
        Dim lFirstItemChanged As Integer
        Dim bItemsSwapped As Boolean
        Dim sErrors As String

        Try
            bItemsSwapped = False
            ' Starting at Items.Count means the count-clearing loop below runs zero times when
            ' nothing was swapped.
            lFirstItemChanged = lvCriteriaRules.Items.Count
            goMouse.Busy()
            Cursor.Current = Cursors.WaitCursor

            If Not (SelectedList Is Nothing) Then
                If lvCriteriaRules.SelectedItems.Count > 0 Then
                    lvCriteriaRules.BeginUpdate()

                    For i = lvCriteriaRules.Items.Count - 2 To 0 Step -1

                        ' A row moves only when the row below is unselected and the rule below is
                        ' not blank, so a blank rule is never swapped upward past a real one.
                        If lvCriteriaRules.Items(i).Selected AndAlso _
                            Not lvCriteriaRules.Items(i + 1).Selected _
                            AndAlso (SelectedList.CriteriaRules(i + 1).CriteriaRuleType <> enuCriteriaRuleType.enuBlank) Then

                            ' The view is touched only after the manager reports the move
                            ' succeeded, which keeps the rows in step with the rule collection's
                            ' order.
                            If goSymbolListManager.MoveRuleDown(SelectedList, i) Then

                                ' Only the first two column texts are exchanged between rows i and
                                ' i+1; the count column is blanked by the loop below instead.
                                sSymbolKey = lvCriteriaRules.Items(i).SubItems(0).Text
                                sIndicatorKey = lvCriteriaRules.Items(i).SubItems(1).Text
                                sDescription = lvCriteriaRules.Items(i).SubItems(2).Text

                                lvCriteriaRules.Items(i).SubItems(0).Text = lvCriteriaRules.Items(i + 1).SubItems(0).Text
                                lvCriteriaRules.Items(i).SubItems(1).Text = lvCriteriaRules.Items(i + 1).SubItems(1).Text

                                lvCriteriaRules.Items(i + 1).SubItems(0).Text = sSymbolKey
                                lvCriteriaRules.Items(i + 1).SubItems(1).Text = sIndicatorKey

                                ' Moving the selection with the rule lets the next (upper)
                                ' iteration see the row below as selected or free, which keeps a
                                ' selected block together.
                                lvCriteriaRules.Items(i).Selected = False
                                lvCriteriaRules.Items(i + 1).Selected = True

                                ' Because the loop goes upward, the last successful swap gives the
                                ' topmost changed row.
                                If i < lFirstItemChanged Then lFirstItemChanged = i
                                bItemsSwapped = True
                            End If
                        End If
                    Next i

                    ' Counts from the topmost moved row to the end are blanked, since rows were
                    ' reordered without their counts; rows above keep theirs.
                    For i = lFirstItemChanged To lvCriteriaRules.Items.Count - 1
                        lvCriteriaRules.Items(i).SubItems(3).Text = ""
                    Next

                    lvCriteriaRules.EndUpdate()

                    If bItemsSwapped Then
                        'No need to update options since all criteria rules contained in lvCriteria
                        'were already valid and therefore their association to the script of the defined
                        'symbol list should also be valid.
                        If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sErrors) Then
                            DisplayCompileErrors(sErrors)
                        End If

                        ' After analysis the script is regenerated from the new order.
                        ' RefreshCriteriaRuleDisplay then rewrites all four columns from the
                        ' collection, replacing the partial swap done above.
                        goSymbolListManager.UpdateOmniScript(SelectedList, False)
                        ctlNSTreeview.RefreshSymbolCount(False)

                        RefreshCriteriaRuleDisplay()
                        lvCriteriaRules.Focus()
                    End If
                End If
            End If

            Cursor.Current = Cursors.Default
            goMouse.Done()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            ' The filter fills sNativeInfo with native exception details before the block runs;
            ' exceptions the filter rejects are not caught here.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Runs with no Try block and reads SelectedList directly, so a list must be selected. A
    ''' trailing blank rule is overwritten in place rather than left in front of the new rule.
    ''' </summary>
    Private Sub ctlCriteriaEditor_CriteriaRuleAdded(ByVal oCriteriaRule As CCriteriaRule)

        Dim sErrors As String
        Dim lIndex As Integer
        goMouse.Busy()
        Cursor.Current = Cursors.WaitCursor
        If SelectedList.CriteriaRules.Count > 0 AndAlso _
            SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1).CriteriaRuleType = enuCriteriaRuleType.enuBlank Then
            'Replace the last criteria rule in the list
            SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1) = oCriteriaRule
        Else
            'Add the new criteria rule
            SelectedList.CriteriaRules.Add(oCriteriaRule)
        End If

        If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sErrors) Then
            DisplayCompileErrors(sErrors)
        End If

        ' The script is regenerated first, so LoadOmniScript receives the updated
        ' SelectedList.Script.
        goSymbolListManager.UpdateOmniScript(SelectedList, False)
        goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)

        'Refresh the critera rule display
        PopulateCriteriaRules()

        ' The new rule is always last after PopulateCriteriaRules, so the last row is selected.
        ' The flag is raised only around this selection change the code makes itself.
        lIndex = lvCriteriaRules.Items.Count - 1
        mbCriteriaRuleUpdating = True
        lvCriteriaRules.Items(lIndex).Selected = True
        mbCriteriaRuleUpdating = False
        ctlNSTreeview.RefreshSymbolCount(False)
        ' Or-accumulation makes the changed flag sticky: once any user list changes it stays True.
        mbUserListsChanged = mbUserListsChanged Or SelectedList.IsUserList

        RaiseEvent ListRecalculated(SelectedList.ListID)
        Cursor.Current = Cursors.Default
        goMouse.Done()

    End Sub

    ''' <summary>
    ''' Overload that always shows compile errors.
    ''' </summary>
    Private Function CriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule) As Boolean
        Return Me.CriteriaRuleUpdated(oCriteriaRule, True)
    End Function

    ''' <summary>
    ''' This function is called when a criteria rule is updated in the criteria rule editor.
    ''' </summary>
    ''' <remarks>only the filter calls it with bDisplayErrors = false, the apply does not give an option.</remarks>
    Private Function CriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule, ByVal bDisplayErrors As Boolean) As Boolean

        ' lIndex stays 0 when no row is selected, so the first rule becomes the target in that
        ' case.
        Dim lIndex As Integer
        Dim bListRecalculated As Boolean
        Dim sErrors As String = ""
        goMouse.Busy()
        Cursor.Current = Cursors.WaitCursor

        Try

            ' A Return inside the Try still runs the Finally, which restores the cursor.
            If SelectedRule Is Nothing Then Return False

            If lvCriteriaRules.SelectedIndices.Count > 0 Then
                lIndex = lvCriteriaRules.SelectedIndices(0)
            End If

            ' A blank rule from the editor means removal: the row and the rule at the same index
            ' are removed together, keeping view and collection aligned.
            If oCriteriaRule.IsBlankRule Then
                lvCriteriaRules.Items(lIndex).Remove()
                SelectedList.CriteriaRules.RemoveAt(lIndex)
            Else
                ' The edited values are copied onto the existing rule object at lIndex rather than
                ' replacing it in the collection. The row texts are then updated to match, with
                ' the count shown as "0" until the list is repopulated.
                oCriteriaRule.CopyTo(SelectedList.CriteriaRules(lIndex), True)

                If oCriteriaRule.IsNamed Then
                    lvCriteriaRules.Items(lIndex).Text = oCriteriaRule.Name
                Else
                    lvCriteriaRules.Items(lIndex).Text = oCriteriaRule.RuleDisplayText
                End If
                lvCriteriaRules.Items(lIndex).SubItems(1).Text = oCriteriaRule.TradingSessionDisplay
                lvCriteriaRules.Items(lIndex).SubItems(2).Text = oCriteriaRule.Timeframe.ShortDescriptionTL
                lvCriteriaRules.Items(lIndex).SubItems(3).Text = "0"

                lvCriteriaRules.Refresh()

            End If

            ' In server mode the script is updated and reloaded before ListRecompile is raised
            ' with bListRecalculated. Otherwise AnalyzeList receives the changed index, and errors
            ' are shown only when bDisplayErrors is True.
            If gbServerScans Then
                goSymbolListManager.UpdateOmniScript(SelectedList, False)
                goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
                RaiseEvent ListRecompile(SelectedList.ListID, bListRecalculated)
            Else
                If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, sErrors, lIndex, _
                                                       True, _
                                                       bListRecalculated, False) Then

                    If bDisplayErrors = True Then
                        DisplayCompileErrors(sErrors)
                    End If
                End If
            End If

            ' After a removal the method returns False without repopulating or reselecting, since
            ' the row is already gone from the view.
            If oCriteriaRule.IsBlankRule Then
                goMouse.Done()
                Cursor.Current = Cursors.Default
                Return False
            End If

            ' In local mode the script is regenerated here, after analysis; server mode did it
            ' before raising ListRecompile.
            If Not gbServerScans Then
                goSymbolListManager.UpdateOmniScript(SelectedList, False)
                goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
            End If

            'Refresh the critera rule display
            PopulateCriteriaRules()

            ' Guards the reselection in case repopulation left fewer rows than the old index.
            If (lvCriteriaRules.Items.Count > lIndex) Then
                mbCriteriaRuleUpdating = True
                lvCriteriaRules.Items(lIndex).Selected = True
                mbCriteriaRuleUpdating = False
            End If

            ctlNSTreeview.RefreshSymbolCount(False)
            mbUserListsChanged = mbUserListsChanged Or SelectedList.IsUserList

            ' In server mode ListRecalculated is raised here only when the recompile left
            ' bListRecalculated False.
            If gbServerScans AndAlso bListRecalculated = False Then
                RaiseEvent ListRecalculated(SelectedList.ListID)
            End If

        Finally
            Cursor.Current = Cursors.Default
            goMouse.Done()
        End Try

        ' Returns False for a missing selected rule or a removed rule; otherwise returns whatever
        ' bListRecalculated ended as.
        Return bListRecalculated

    End Function

    ''' <summary>
    ''' Forwards to the tree view, logging any filtered native exception.
    ''' </summary>
    Public Sub RefreshSelectedSymbolCount(ByVal bHasFocus As Boolean, ByVal bEnsureSelectedVisible As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ctlNSTreeview.RefreshSelectedSymbolCount(bHasFocus, bEnsureSelectedVisible)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same forwarding pattern for the overall symbol count.
    ''' </summary>
    Public Sub RefreshSymbolCount(ByVal hasFocus As Boolean)
        Dim sNativeInfo As String = String.Empty

        Try
            ctlNSTreeview.RefreshSymbolCount(hasFocus)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Rows are reused rather than cleared. Surplus rows are removed from the end, so indices stay
    ''' valid while deleting, and then each rule either updates its row or appends one. Example: 5
    ''' rows and 3 rules removes rows 4 and 3, then updates rows 0–2. 2 rows and 4 rules updates
    ''' rows 0–1, then adds rows 2 and 3.
    ''' </summary>
    Public Sub RefreshCriteriaRuleDisplay()
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCriteriaRule As CCriteriaRule
            Dim liCriteriaItem As ListViewItem
            Dim i As Integer

            lvCriteriaRules.BeginUpdate()

            If Not (SelectedList Is Nothing) Then

                For i = lvCriteriaRules.Items.Count - 1 To SelectedList.CriteriaRules.Count Step -1
                    lvCriteriaRules.Items(i).Remove()
                Next

                For i = 0 To SelectedList.CriteriaRules.Count - 1

                    oCriteriaRule = SelectedList.CriteriaRules.Item(i)

                    If lvCriteriaRules.Items.Count > i Then

                        If oCriteriaRule.IsNamed Then
                            lvCriteriaRules.Items(i).SubItems(0).Text = (oCriteriaRule.Name)
                        Else
                            lvCriteriaRules.Items(i).SubItems(0).Text = (oCriteriaRule.RuleDisplayText)
                        End If
                        lvCriteriaRules.Items(i).SubItems(1).Text = (oCriteriaRule.TradingSessionDisplay)
                        lvCriteriaRules.Items(i).SubItems(2).Text = (oCriteriaRule.Timeframe.ShortDescriptionTL)
                        lvCriteriaRules.Items(i).SubItems(3).Text = (oCriteriaRule.SymbolCountText)


                    Else
                        If oCriteriaRule.IsNamed Then
                            liCriteriaItem = lvCriteriaRules.Items.Add(oCriteriaRule.Name)
                        Else
                            liCriteriaItem = lvCriteriaRules.Items.Add(oCriteriaRule.RuleDisplayText)
                        End If

                        liCriteriaItem.SubItems.Add((oCriteriaRule.TradingSessionDisplay))
                        liCriteriaItem.SubItems.Add((oCriteriaRule.Timeframe.ShortDescriptionTL))
                        liCriteriaItem.SubItems.Add((oCriteriaRule.SymbolCountText))

                    End If

                    ' With no start lists, every row ends up selected, matching
                    ' DisableCriteriaSection; the buttons are then disabled by
                    ' EnableCriteriaRuleButtons below.
                    If SelectedList.StartLists.Count = 0 Then
                        Me.lvCriteriaRules.Items(i).Selected = True
                    End If

                Next
            End If

            EnableCriteriaRuleButtons()

            lvCriteriaRules.EndUpdate()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    ''' <summary>
    ''' Shows the analyzer's error text in a critical message box.
    ''' </summary>
    Private Sub DisplayCompileErrors(ByRef sErrors As String)
        modGeneral.NSMsgBox(sErrors, MsgBoxStyle.Critical, "OmniScan Compile Errors")
    End Sub

    ''' <summary>
    ''' All rows are deselected under the flag, then row 0 is selected after the flag is lowered, so
    ''' that final selection change is not marked as programmatic.
    ''' </summary>
    Private Sub EnableCriteriaSection()
        Dim i As Integer

        mbCriteriaRuleUpdating = True
        For i = 0 To lvCriteriaRules.Items.Count - 1
            lvCriteriaRules.Items(i).Selected = False
        Next
        mbCriteriaRuleUpdating = False

        lvCriteriaRules.Enabled = True
        ctlLibrary.Enabled = True
        grpCriteriaRules.Enabled = True
        EnableSortCriteria()

        If lvCriteriaRules.Items.Count > 0 Then
            lvCriteriaRules.Items(0).Selected = True
        End If

    End Sub

    ''' <summary>
    ''' Selects every row under the flag and disables the library and rule group; the list view's
    ''' own Enabled state is left unchanged.
    ''' </summary>
    Private Sub DisableCriteriaSection()
        Dim i As Integer

        mbCriteriaRuleUpdating = True
        For i = 0 To lvCriteriaRules.Items.Count - 1
            lvCriteriaRules.Items(i).Selected = True
        Next
        mbCriteriaRuleUpdating = False

        ctlLibrary.Enabled = False
        grpCriteriaRules.Enabled = False
        EnableSortCriteria()
    End Sub

    ''' <summary>
    ''' The criteria library asks for a redraw; this rebuilds the rows from SelectedList.
    ''' </summary>
    Private Sub moCriteriaLibrary_RefreshCurrentList() Handles moCriteriaLibrary.RefreshCurrentList
        Dim sNativeInfo As String = String.Empty
        Try
            RefreshCriteriaRuleDisplay()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Double-click edits only when the list is editable. The Edit button has no such check but is
    ''' disabled by EnableCriteriaRuleButtons for non-editable lists.
    ''' </summary>
    Private Sub lvCriteriaRules_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCriteriaRules.DoubleClick
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCriteriaRule As CCriteriaRule

            If Not (SelectedList Is Nothing) Then
                oCriteriaRule = SelectedRule

                If Not (oCriteriaRule Is Nothing) Then
                    If SelectedList.IsEditable Then
                        OnEditCriteriaRule(oCriteriaRule)
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdEditRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEditRule.Click
        Dim sNativeInfo As String = String.Empty

        Try
            Dim oCriteriaRule As CCriteriaRule

            If SelectedList Is Nothing Then
                modGeneral.NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
            Else
                ' Works only with exactly one selected row and maps the row index straight to the
                ' rule index, relying on the two sharing one order.
                If Me.lvCriteriaRules.SelectedIndices.Count = 1 Then
                    oCriteriaRule = SelectedList.CriteriaRules.Item(Me.lvCriteriaRules.SelectedIndices(0))
                    If Not (oCriteriaRule Is Nothing) Then
                        OnEditCriteriaRule(oCriteriaRule)
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub lvCriteriaRules_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCriteriaRules.SelectedIndexChanged
        Dim sNativeInfo As String = String.Empty
        Try
            EnableCriteriaRuleButtons()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Everything is disabled when there is no list, the list is not editable, or it has no start
    ''' lists. Otherwise Edit needs exactly one selected row and Delete at least one, the move
    ''' buttons follow EnableMoveUp and EnableMoveDown, and each menu item copies its button's
    ''' state.
    ''' </summary>
    Private Sub EnableCriteriaRuleButtons()

        If SelectedList Is Nothing OrElse _
            SelectedList.IsEditable = False OrElse _
            SelectedList.StartLists.Count = 0 Then

            cmdAddFundRule.Enabled = False
            cmdAddTechRule.Enabled = False
            cmdAddPatternCriteria.Enabled = False
            ctlLibrary.Enabled = False

            cmdEditRule.Enabled = False
            cmdDeleteRule.Enabled = False
            cmdMoveCriteriaUp.Enabled = False
            cmdMoveCriteriaDown.Enabled = False

            mnuAddCriteriaRule.Enabled = False
            mnuEditCriteriaRule.Enabled = False
            mnuDeleteCriteriaRule.Enabled = False
            mnuMoveCriteriaRuleUp.Enabled = False
            mnuMoveCriteriaRuleDown.Enabled = False

            EnableSortCriteria()

            Exit Sub
        End If

        cmdAddFundRule.Enabled = True
        cmdAddTechRule.Enabled = True
        cmdAddPatternCriteria.Enabled = True
        ctlLibrary.Enabled = True

        mnuAddCriteriaRule.Enabled = True

        cmdEditRule.Enabled = Me.lvCriteriaRules.SelectedIndices.Count = 1
        mnuEditCriteriaRule.Enabled = cmdEditRule.Enabled
        cmdDeleteRule.Enabled = Me.lvCriteriaRules.SelectedIndices.Count > 0
        mnuDeleteCriteriaRule.Enabled = cmdDeleteRule.Enabled
        cmdMoveCriteriaUp.Enabled = EnableMoveUp()
        mnuMoveCriteriaRuleUp.Enabled = cmdMoveCriteriaUp.Enabled
        cmdMoveCriteriaDown.Enabled = EnableMoveDown()
        mnuMoveCriteriaRuleDown.Enabled = cmdMoveCriteriaDown.Enabled

        EnableSortCriteria()

    End Sub

    ''' <summary>
    ''' Sort controls depend only on whether a list is selected; txtSortCriteria is hidden rather
    ''' than disabled.
    ''' </summary>
    Private Sub EnableSortCriteria()

        Dim bEnable As Boolean
        bEnable = Not SelectedList Is Nothing
        grpSortValue.Enabled = bEnable
        pnlSortValue.Enabled = bEnable
        cmbSortOrder.Enabled = bEnable
        cmdSortTechnical.Enabled = bEnable
        cmdSortFundamental.Enabled = bEnable
        txtSortCriteria.Visible = bEnable
        lblEditorSize.Enabled = bEnable

    End Sub

    ''' <summary>
    ''' Returns True if any of the first N rows (N = selection count) is unselected, meaning the
    ''' selection is not already packed at the top. Example: 5 rows with rows 0 and 1 selected
    ''' checks rows 0–1 and returns False. Rows 1 and 3 selected finds row 0 unselected and returns
    ''' True.
    ''' </summary>
    Private Function EnableMoveUp() As Boolean

        Dim i As Integer

        If lvCriteriaRules.SelectedIndices.Count > 0 Then

            For i = 0 To lvCriteriaRules.SelectedIndices.Count - 1
                If Not lvCriteriaRules.Items(i).Selected Then
                    EnableMoveUp = True
                    Exit Function
                End If
            Next
        End If

        EnableMoveUp = False

    End Function

    ''' <summary>
    ''' Mirror of EnableMoveUp over the last N rows. Example: 5 rows with rows 3 and 4 selected
    ''' checks rows 4 and 3 and returns False.
    ''' </summary>
    Private Function EnableMoveDown() As Boolean

        Dim i As Integer

        If lvCriteriaRules.SelectedIndices.Count > 0 Then

            For i = 0 To lvCriteriaRules.SelectedIndices.Count - 1
                If Not lvCriteriaRules.Items(lvCriteriaRules.Items.Count - i - 1).Selected Then
                    EnableMoveDown = True
                    Exit Function
                End If
            Next
        End If

        EnableMoveDown = False

    End Function

    ''' <summary>
    ''' Saving from the fundamental editor goes through the normal update path, with errors shown.
    ''' </summary>
    Private Sub mfrmFundamentalEditor_SaveToLibraryClick(ByRef oCriteriaRule As RaltaTra.CCriteriaRule) Handles mfrmFundamentalEditor.SaveToLibraryClick
        Dim sNativeInfo As String = String.Empty

        Try
            CriteriaRuleUpdated(oCriteriaRule)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The menu is rebuilt on every popup so it reflects the library's current contents.
    ''' </summary>
    Private Sub mnuLibrary_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLibrary.Popup
        Dim sNativeInfo As String = String.Empty

        Try
            mnuLibrary.MenuItems.Clear()
            mnuLibrary.MenuItems.AddRange(GetLibraryMenuItems())

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The clicked menu text is matched against library rule names, and only the first match is
    ''' used. The dialog starts at 15 minutes with an invalid session. When accepted, its choices
    ''' are written onto the library's own rule instance before it is applied.
    ''' </summary>
    Private Sub CriteriaLibraryRuleAdded(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNativeInfo As String = String.Empty

        Try
            Dim mnuItem As MenuItem = CType(sender, MenuItem)
            Dim oRule As CCriteriaRule

            For Each oRule In moCriteriaLibrary

                If oRule.Name = mnuItem.Text Then
                    Dim oPeriod As New CPeriod(enuPeriodicity.enuPeriodMinutes, enuIntradayCPeriod.Minutes15)
                    Dim nTradingSession As enuTradingSession = enuTradingSession.enuInvalid
                    Dim bUseCurrentSessionOnly As Boolean = False

                    If frmSelectTimeframeAndTradingSession.GetTimeframeAndTradingSession(moListTimeframes, oPeriod, nTradingSession, bUseCurrentSessionOnly) Then
                        oRule.Timeframe = oPeriod
                        oRule.TradingSession = nTradingSession
                        oRule.UseCurrentSessionOnly = bUseCurrentSessionOnly

                        ' CriteriaRuleUpdated copies oRule onto the rule at the first selected
                        ' row, or row 0 when none is selected.
                        If OnAddCriteriaRule(enuCriteriaRuleType.enuBlank) Then
                            'no need to call the filter on apply button...
                            CriteriaRuleUpdated(oRule)
                        End If
                    End If
                    ' Leaves after the first name match even when the dialog was cancelled.
                    Exit Sub
                End If

            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enforces a 312-pixel minimum width, shrinking the tree-view panel by the shortfall. Example:
    ''' width 300 shrinks pnlTreeViewControls by 12 and sets the panel back to 312. Any Resize
    ''' raised by that assignment then sees 312 and changes nothing.
    ''' </summary>
    Private Sub pnlListDefinition_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlListDefinition.Resize
        Dim sNativeInfo As String = String.Empty

        Try
            pnlTreeViewControls.Width = CInt(IIf(pnlListDefinition.Width < 312, pnlTreeViewControls.Width - (312 - pnlListDefinition.Width), pnlTreeViewControls.Width))
            pnlListDefinition.Width = Math.Max(pnlListDefinition.Width, 312)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Server mode shows the second and third columns at 65 each and hides the count column;
    ''' otherwise the third column is hidden and the count column shown, each visible side column
    ''' being 50. The first column takes the remaining width.
    ''' </summary>
    Private Sub lvCriteriaRules_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvCriteriaRules.Resize
        Dim sNativeInfo As String = String.Empty

        Try
            If gbServerScans Then
                lvCriteriaRules.Columns(0).Width = lvCriteriaRules.Width - 125
                lvCriteriaRules.Columns(1).Width = 65
                lvCriteriaRules.Columns(2).Width = 65
                lvCriteriaRules.Columns(3).Width = 0
            Else
                lvCriteriaRules.Columns(0).Width = lvCriteriaRules.Width - 100
                lvCriteriaRules.Columns(1).Width = 50
                lvCriteriaRules.Columns(2).Width = 0
                lvCriteriaRules.Columns(3).Width = 50
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' The move buttons appear only above 200 pixels of height. The group is held at a 150 minimum,
    ''' and grpStartLists shrinks by the shortfall; for example, height 140 takes 10 from
    ''' grpStartLists.
    ''' </summary>
    Private Sub grpCriteriaRules_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNativeInfo As String = String.Empty

        Try
            cmdMoveCriteriaDown.Visible = grpCriteriaRules.Height > 200
            cmdMoveCriteriaUp.Visible = grpCriteriaRules.Height > 200

            grpStartLists.Height = CInt(IIf(grpCriteriaRules.Height < 150, grpStartLists.Height - (150 - grpCriteriaRules.Height), grpStartLists.Height))
            grpCriteriaRules.Height = Math.Max(150, grpCriteriaRules.Height)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the start-lists group at a minimum height of 100.
    ''' </summary>
    Private Sub grpStartLists_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpStartLists.Resize
        Dim sNativeInfo As String = String.Empty
        Try
            grpStartLists.Height = Math.Max(100, grpStartLists.Height)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

End Class
