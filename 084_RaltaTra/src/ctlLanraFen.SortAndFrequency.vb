' Lets the user edit a symbol list's sort criteria and automatic-update interval, and saves and
' restores which tree nodes are expanded. Most handlers read the list through SelectedList, change
' it, persist it with goSymbolListManager.UpdateOmniScript and, for update settings, raise
' ListUpdateFrequencyChanged with the list's ID. The mbUISetFromCode flag is set while
' PopulateUpdateInterval loads controls from a list, so the change handlers ignore those
' programmatic edits. Technical sort formulas are edited in a modal formula builder created by
' cmdSortTechnical_Click, whose Apply, OK and Cancel events are handled at the end of the class.
' The sort text before editing is saved in msSortCriteriaBeforeEdit so Cancel can roll back to it.
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports OSUtility
Imports OSUtility.modUtility

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase

    ''' <summary>
    ''' Raised with the list's ListID after the update interval or the automatic-update choice is
    ''' applied to the selected list.
    ''' </summary>
    Public Event ListUpdateFrequencyChanged As ListUpdateFrequencyChangedEventHandler

    ''' <summary>
    ''' Holds the formula builder only while cmdSortTechnical_Click shows it; WithEvents routes its
    ''' Apply, OK and Cancel events to the handlers below, and setting it to Nothing afterwards
    ''' detaches them.
    ''' </summary>
    Private WithEvents mfrmTechFormulaEditorSort As OSVBA.frmFormulaBuilder

#Region "Sort Criteria"
    ''' <summary>
    ''' Walks the tree under oParent depth first and unchecks every node except oExceptThisNode. The
    ''' excepted node's own descendants are still visited and unchecked. Each node must be a
    ''' CNSTreeNodeBase, or the CType throws InvalidCastException.
    ''' </summary>
    Private Sub UncheckAllNodes( _
    ByVal oParent As TreeNode, _
    ByVal oExceptThisNode As TreeNode _
    )

        If Not oParent.Nodes Is Nothing AndAlso oParent.Nodes.Count <> 0 Then
            Dim oNode As TreeNode
            For Each oNode In oParent.Nodes
                If oNode IsNot oExceptThisNode Then
                    ' Both the node's own state and the tree view's display of it are set, so they
                    ' stay in step.
                    CType(oNode, CNSTreeNodeBase).CheckBoxState = enuCheckBoxState.enuUnchecked
                    ctlNSTreeview.SetTreeNodeState(oNode, enuCheckBoxState.enuUnchecked)
                End If
                UncheckAllNodes(oNode, oExceptThisNode)
            Next oNode
        End If

    End Sub

    ''' <summary>
    ''' Only assigns DialogResult.OK to the apply button while the criteria box has focus. On a
    ''' modal form, clicking a button with that result also closes the form.
    ''' </summary>
    Private Sub txtSortCriteria_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSortCriteria.Enter
        Dim sNativeStack As String = String.Empty

        Try
            cmdApplySort.DialogResult = System.Windows.Forms.DialogResult.OK

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Leaving the box commits the typed text as the rule text of the current sort criteria and
    ''' persists the list. Nothing happens when no list is selected.
    ''' </summary>
    Private Sub txtSortCriteria_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSortCriteria.Leave
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = SelectedList
            If oList Is Nothing Then Exit Sub

            oList.SortCriteria.RuleText = txtSortCriteria.Text
            goSymbolListManager.UpdateOmniScript(oList, False)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enter applies the sort immediately. Marking the key handled keeps it from being processed
    ''' further, and the KeyEventArgs is passed on as the EventArgs for cmdApplySort_Click.
    ''' </summary>
    Private Sub txtSortCriteria_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSortCriteria.KeyDown
        Dim sNativeStack As String = String.Empty

        Try
            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                cmdApplySort_Click(sender, e)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Looks in the two-level fundamentals menu for a child item whose display text or Tag equals
    ''' sFieldName, ignoring case. The first match wins: sField receives its Tag and sFieldDisplay
    ''' its text. On no match it returns False and leaves both ByRef outputs unchanged. For example,
    ''' a child with Tag "F" and text "Field" matches either "f" or "FIELD".
    ''' </summary>
    Private Function IsFundamentalField( _
        ByVal sFieldName As String, _
        ByRef sField As String, _
        ByRef sFieldDisplay As String _
        ) _
        As Boolean

        Dim oMenu As MenuItem
        Dim oChild As MenuItem

        For Each oMenu In mnuSortFundamentals.MenuItems
            For Each oChild In oMenu.MenuItems
                If String.Compare(sFieldName, oChild.Text, True) = 0 OrElse _
                    String.Compare(sFieldName, CStr(oChild.Tag), True) = 0 Then
                    sField = CStr(oChild.Tag)
                    sFieldDisplay = oChild.Text
                    Return True
                End If
            Next

        Next

        Return False
    End Function

    ''' <summary>
    ''' Replaces the selected list's sort criteria with a rule for a fundamentals field, persists
    ''' it, and then shows the display name in the text box. A list must be selected, because
    ''' SelectedList is used here without a Nothing check.
    ''' </summary>
    Private Sub AddFundamentalSortCriteria( _
        ByVal sField As String, _
        ByVal sDisplay As String _
        )

        Dim oList As CSymbolList = SelectedList
        oList.SortCriteria = New CCriteriaRule(sField, sDisplay)

        goSymbolListManager.UpdateOmniScript(oList, False)

        txtSortCriteria.Text = sDisplay

    End Sub

    ''' <summary>
    ''' Opens the formula builder modally so the sort criteria can be edited as a technical formula.
    ''' Changes reach the list only through the builder's event handlers, which run while ShowDialog
    ''' is open.
    ''' </summary>
    Private Sub cmdSortTechnical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSortTechnical.Click
        Dim gnOldAppWindow As IntPtr
        Dim sNativeStack As String = String.Empty

        Try
            Dim oList As CSymbolList = SelectedList
            If oList Is Nothing Then
                NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            ' Snapshot for the Cancel handler, which compares it with the text box to decide
            ' whether to roll back.
            msSortCriteriaBeforeEdit = txtSortCriteria.Text

            mfrmTechFormulaEditorSort = New OSVBA.frmFormulaBuilder
            ' With server scans, the builder is given the list timeframes and the rule's
            ' timeframe, session flag and trading session, or daily/1, False and RTH when the list
            ' has no rule. Without server scans it gets the plain initializer.
            If gbServerScans Then
                If oList.SortCriteria Is Nothing Then
                    'Initialize with defaults
                    mfrmTechFormulaEditorSort.InitializeWithTimeframes( _
                        TL("CysaTro Formula Builder"), _
                        "", True, moListTimeframes, New OSUtility.CPeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1), False, EldeLin.enuTradingSession.enuRTH, Editor.Enums.UserType.Master)
                Else
                    mfrmTechFormulaEditorSort.InitializeWithTimeframes( _
                        TL("CysaTro Formula Builder"), _
                        "", True, moListTimeframes, oList.SortCriteria.Timeframe, oList.SortCriteria.UseCurrentSessionOnly, oList.SortCriteria.TradingSession, Editor.Enums.UserType.Master)
                End If
            Else
                mfrmTechFormulaEditorSort.Initialize(TL("OmniScan Formula Builder"), "", False, False, Editor.Enums.UserType.Master)
            End If


            With mfrmTechFormulaEditorSort
                .ChangeToRegularUI()
                .ShowSymbolButton = False
                .ShowSaveToLibraryButton = False
                If Not oList.SortCriteria Is Nothing Then
                    ' A rule that names a fundamentals field is not a formula, so the editor opens
                    ' blank on a daily, compression 1 timeframe; only a formula rule is copied
                    ' into it.
                    If Not IsFundamentalField(oList.SortCriteria.RuleText, "", "") Then
                        .FormulaText = oList.SortCriteria.RuleText
                        .Description = oList.SortCriteria.Description
                        .Symbol = oList.SortCriteria.Symbol
                        ' A new CPeriod is built from the values instead of handing over the
                        ' rule's own period object.
                        .Timeframe = New CPeriod(oList.SortCriteria.Timeframe.Periodicity, oList.SortCriteria.Timeframe.Compression)
                    Else
                        .Timeframe = New CPeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1)
                        .FormulaText = ""
                        .Description = ""
                        .Symbol = ""
                    End If
                Else
                    .Timeframe = New CPeriod(EldeLin.enuPeriodicity.enuPeriodDaily, 1)
                    .FormulaText = ""
                    .Description = ""
                    .Symbol = ""
                End If
                .AddBuildingBlocks(moCriteriaLibrary.GetTechnicalBlocks())
                Try
                    ' gnAppWindow points at the builder while it is modal, and the Finally block
                    ' restores the previous handle even if ShowDialog throws.
                    gnOldAppWindow = gnAppWindow
                    gnAppWindow = mfrmTechFormulaEditorSort.Handle
                    .ShowDialog(Me)
                Finally
                    gnAppWindow = gnOldAppWindow
                End Try
            End With

            ' Disposing and clearing the field after the dialog closes means a later click builds
            ' a fresh builder.
            mfrmTechFormulaEditorSort.Dispose()
            mfrmTechFormulaEditorSort = Nothing

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the default sort settings by creating a throwaway list named "TEMP" and calling
    ''' SetDefaultSortProperties. Those defaults are copied into the controls and applied through
    ''' the normal apply path.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sNativeStack As String = String.Empty

        Try
            Dim oTempList As CSymbolList

            oTempList = New CSymbolList("TEMP")
            oTempList.SetDefaultSortProperties()
            txtSortCriteria.Text = oTempList.SortCriteria.RuleText
            numTopMembers.Value = oTempList.TopSymbolsCount
            ' A sort order beginning with "A" selects index 0; any other value selects index 1.
            cmbSortOrder.SelectedIndex = TIIf(oTempList.SortOrder.StartsWith("A"), 0, 1)

            cmdApplySort_Click(sender, e)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Empties the criteria and applies it. Refresh and DoEvents let the cleared box repaint before
    ''' the apply runs, and DoEvents also processes any other pending messages at this point.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        Dim sNativeStack As String = String.Empty

        Try
            txtSortCriteria.Text = ""
            txtSortCriteria.Refresh()
            System.Windows.Forms.Application.DoEvents()

            cmdApplySort_Click(sender, e)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub
#End Region

#Region "Update Frequency"
    ''' <summary>
    ''' Loads a list's update settings into the controls with mbUISetFromCode raised, so the change
    ''' handlers skip these assignments. The interval is stored in seconds and split into minutes
    ''' and seconds, each clamped to its control's range. For example, 150 gives 150 \ 60 = 2
    ''' minutes and 150 Mod 60 = 30 seconds. The interval controls are loaded only when the list is
    ''' editable.
    ''' </summary>
    Private Sub PopulateUpdateInterval(ByVal oList As CSymbolList)
        mbUISetFromCode = True

        optDontUpdateAutomatically.Checked = Not oList.UpdatePeriodically
        optAutomaticListUpdate.Checked = oList.UpdatePeriodically

        If oList.IsEditable Then
            Dim numMinutes As Decimal = oList.UpdateInterval \ 60
            If numMinutes < upDownUpdateIntervalMinutes.Minimum Then
                numMinutes = upDownUpdateIntervalMinutes.Minimum
            End If
            If numMinutes > upDownUpdateIntervalMinutes.Maximum Then
                numMinutes = upDownUpdateIntervalMinutes.Maximum
            End If
            upDownUpdateIntervalMinutes.Value = numMinutes

            Dim numSeconds As Decimal = (oList.UpdateInterval Mod 60)
            If numSeconds < upDownUpdateIntervalSeconds1.Minimum Then
                numSeconds = upDownUpdateIntervalSeconds1.Minimum
            End If
            If numSeconds > upDownUpdateIntervalSeconds1.Maximum Then
                numSeconds = upDownUpdateIntervalSeconds1.Maximum
            End If
            upDownUpdateIntervalSeconds1.Value = numSeconds
        End If

        mbUISetFromCode = False
    End Sub

    Private Sub upDownUpdateIntervalMinutes_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles upDownUpdateIntervalMinutes.ValueChanged
        'Do nothing.  Leave" does everything.
        Dim sProcName As String = ""

    End Sub

    ''' <summary>
    ''' Minute changes are committed when the control loses focus. The interval is rebuilt in
    ''' seconds, so 2 minutes and 30 seconds gives 2 * 60 + 30 = 150. The list is persisted and the
    ''' event raised only when this differs from the stored value.
    ''' </summary>
    Private Sub upDownUpdateIntervalMinutes_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles upDownUpdateIntervalMinutes.Leave
        Dim sNativeStack As String = String.Empty

        Try
            If mbUISetFromCode Then Exit Sub

            Dim oList As CSymbolList
            oList = Me.SelectedList
            If oList Is Nothing Then Exit Sub
            Dim newInterval As Integer = (upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value
            If oList.UpdateInterval <> newInterval Then
                oList.UpdateInterval = newInterval
                goSymbolListManager.UpdateOmniScript(oList, False)
                RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Seconds are committed on every value change, using the same minutes * 60 + seconds formula.
    ''' The list is persisted, but ListUpdateFrequencyChanged is not raised here.
    ''' </summary>
    Private Sub upDownUpdateIntervalSeconds_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles upDownUpdateIntervalSeconds1.ValueChanged
        Dim sNativeStack As String = String.Empty

        Try
            If mbUISetFromCode Then Exit Sub

            Dim oList As CSymbolList
            oList = Me.SelectedList
            If oList Is Nothing Then Exit Sub
            oList.UpdateInterval = (upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value
            goSymbolListManager.UpdateOmniScript(oList, False)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes both the interval and the automatic-update choice to the list and raises the event,
    ''' whether or not anything changed. It does not call UpdateOmniScript itself.
    ''' </summary>
    Private Sub btnApplyUpdateFrequency_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApplyUpdateFrequency.Click
        Dim sNativeStack As String = String.Empty

        Try
            If mbUISetFromCode Then Exit Sub

            Dim oList As CSymbolList
            oList = SelectedList
            If oList Is Nothing Then Exit Sub
            oList.UpdateInterval = CInt((upDownUpdateIntervalMinutes.Value * 60) + upDownUpdateIntervalSeconds1.Value)
            oList.UpdatePeriodically = optAutomaticListUpdate.Checked

            RaiseEvent ListUpdateFrequencyChanged(oList.ListID)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The two radio buttons mirror each other, so one click fires both CheckedChanged handlers.
    ''' Whichever runs second finds UpdatePeriodically already matching and does nothing, so the
    ''' list is persisted and the event raised once.
    ''' </summary>
    Private Sub optDontUpdateAutomatically_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optDontUpdateAutomatically.CheckedChanged
        Dim sNativeStack As String = String.Empty

        Try
            If mbUISetFromCode Then Exit Sub

            Dim oList As CSymbolList
            oList = SelectedList
            If oList Is Nothing Then Exit Sub
            If oList.UpdatePeriodically <> Not optDontUpdateAutomatically.Checked Then
                oList.UpdatePeriodically = Not optDontUpdateAutomatically.Checked
                goSymbolListManager.UpdateOmniScript(oList, False)
                RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same logic as the handler above, but without the inversion: checked means update
    ''' periodically.
    ''' </summary>
    Private Sub optAutomaticListUpdate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optAutomaticListUpdate.CheckedChanged
        Dim sNativeStack As String = String.Empty

        Try
            If mbUISetFromCode Then Exit Sub

            Dim oList As CSymbolList
            oList = SelectedList
            If oList Is Nothing Then Exit Sub
            If oList.UpdatePeriodically <> optAutomaticListUpdate.Checked Then
                oList.UpdatePeriodically = optAutomaticListUpdate.Checked

                goSymbolListManager.UpdateOmniScript(oList, False)

                RaiseEvent ListUpdateFrequencyChanged(oList.ListID)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Rebuilds the expanded-node section from scratch. Deleting it first drops nodes that have
    ''' been collapsed since the last save. The "_Nodes_Saved_" marker is written after the nodes,
    ''' and restore acts only when it is present.
    ''' </summary>
    Public Sub SaveNodeExpandedCollapsedStatus(ByVal oIni As OSUtility.CIni)
        Dim sNativeStack As String = String.Empty

        Try
            oIni.DeleteSection("OmniScan_Expanded_Nodes")

            SaveNodeExpandedCollapsedStatus(ctlNSTreeview.Nodes, oIni)

            oIni.SaveData("OmniScan_Expanded_Nodes", "_Nodes_Saved_", True)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Recursively stores a True entry keyed by the trimmed text of each expanded node; collapsed
    ''' nodes get no entry. Nodes anywhere in the tree with the same trimmed text share one key.
    ''' </summary>
    Private Sub SaveNodeExpandedCollapsedStatus( _
    ByVal colNodes As TreeNodeCollection, _
    ByVal oIni As OSUtility.CIni _
    )

        Dim oNode As TreeNode
        For Each oNode In colNodes
            If oNode.IsExpanded Then
                oIni.SaveData("OmniScan_Expanded_Nodes", oNode.Text.TrimEnd(), True)
            End If

            If Not oNode.Nodes Is Nothing Then
                'Now do any child Folders
                SaveNodeExpandedCollapsedStatus(oNode.Nodes, oIni)
            End If
        Next

    End Sub

    ''' <summary>
    ''' If the marker is absent, for example before any save, the tree is left as it is.
    ''' </summary>
    Public Sub RestoreExpandedCollapsedNodeStatus(ByVal oIni As OSUtility.CIni)
        Dim sNativeStack As String = String.Empty

        Try
            If oIni.LoadData("OmniScan_Expanded_Nodes", "_Nodes_Saved_", False) Then

                RestoreExpandedCollapsedNodeStatus(ctlNSTreeview.Nodes, oIni)
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' A node with a saved entry is expanded, and any other node is collapsed. Collapse(True)
    ''' leaves its children alone, because the recursion that follows sets each child from its own
    ''' entry.
    ''' </summary>
    Private Sub RestoreExpandedCollapsedNodeStatus( _
    ByVal colNodes As TreeNodeCollection, _
    ByVal oIni As OSUtility.CIni _
    )

        Dim oNode As TreeNode
        For Each oNode In colNodes
            If oIni.LoadData("OmniScan_Expanded_Nodes", oNode.Text.TrimEnd(), False) Then
                oNode.Expand()
            Else
                oNode.Collapse(True)
            End If

            If Not oNode.Nodes Is Nothing Then
                'Now do any child Folders
                RestoreExpandedCollapsedNodeStatus(oNode.Nodes, oIni)
            End If
        Next

    End Sub

#Region "Form Builder Event Handlers"
    ''' <summary>
    ''' Apply replaces the sort criteria with a technical-formula rule that uses the formula text as
    ''' both its rule and its display. The timeframe and session are not copied here. An empty or
    ''' blank formula changes nothing.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_ApplyButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditorSort.ApplyButtonClick
        Dim sNativeStack As String = String.Empty

        Try
            If e.FormulaText.Trim.Length = 0 Then
                NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."), MsgBoxStyle.Question, TL("OmniScan Criteria Rule Update"))
                Exit Sub
            End If

            SelectedList.SortCriteria = New CCriteriaRule(e.FormulaText, e.FormulaText, enuCriteriaRuleType.enuTechnicalFormula)

            ' A True result from SortCriteriaRuleUpdated is treated as a compile failure. The
            ' builder stays open either way.
            If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
                NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' If the text box no longer matches the pre-edit snapshot (ignoring case), the old criteria
    ''' are rebuilt: through AddFundamentalSortCriteria when the snapshot names a fundamentals
    ''' field, otherwise as a technical formula. The resulting rule is then revalidated, even when
    ''' nothing was rolled back.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_CancelButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditorSort.CancelButtonClick
        'Roll back to previous
        Dim sNativeStack As String = String.Empty

        Dim sField As String
        Dim sFieldDisplay As String

        Try
            If String.Compare(txtSortCriteria.Text, msSortCriteriaBeforeEdit, True) <> 0 Then
                If IsFundamentalField(msSortCriteriaBeforeEdit, sField, sFieldDisplay) Then
                    AddFundamentalSortCriteria(sField, sFieldDisplay)
                Else
                    SelectedList.SortCriteria = New CCriteriaRule(msSortCriteriaBeforeEdit, msSortCriteriaBeforeEdit, enuCriteriaRuleType.enuTechnicalFormula)
                End If
            End If

            If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
                NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' OK commits the formula together with the builder's timeframe, session flag and trading
    ''' session. As in Apply, a blank formula is rejected before anything changes.
    ''' </summary>
    Private Sub mfrmTechFormulaEditorSort_OKButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditorSort.OKButtonClick
        Dim sNativeStack As String = String.Empty

        Try
            If e.FormulaText.Trim.Length = 0 Then
                NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."), MsgBoxStyle.Question, TL("OmniScan Criteria Rule Update"))
                Exit Sub
            End If

            SelectedList.SortCriteria = New CCriteriaRule(e.FormulaText, e.FormulaText, enuCriteriaRuleType.enuTechnicalFormula)
            SelectedList.SortCriteria.Timeframe = New CPeriod(e.Timeframe.Periodicity, e.Timeframe.Compression)
            SelectedList.SortCriteria.UseCurrentSessionOnly = e.UseCurrentSessionOnly
            SelectedList.SortCriteria.TradingSession = e.TradingSession

            ' On a compile failure the user chooses: Yes sets the builder's DialogResult to None,
            ' which keeps the modal form open for more edits, and No closes it with the uncompiled
            ' rule already stored. On success the builder closes.
            If SortCriteriaRuleUpdated(SelectedList.SortCriteria, True) Then
                'There is an error compiling the formula
                If NSMsgBox("The sort criteria failed to compile. Would you like to make changes before closing the form?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "OmniScan Formula Builder") = MsgBoxResult.Yes Then
                    mfrmTechFormulaEditorSort.DialogResult = System.Windows.Forms.DialogResult.None
                Else
                    mfrmTechFormulaEditorSort.Close()
                End If
            Else
                mfrmTechFormulaEditorSort.Close()
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub
#End Region


End Class
