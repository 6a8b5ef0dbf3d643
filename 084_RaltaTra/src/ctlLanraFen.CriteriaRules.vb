' Drives the symbol-list tree's context menus and the criteria-rules list view for the selected
' list. It sets list and folder menus from the list's kind, its folder and the user's
' authorizations. It moves a list node into a new or existing folder, in the manager first and
' then in the tree. It fills, adds, edits, deletes and moves criteria rules, sending each edit to
' a dialog chosen by rule type. The rows of lvCriteriaRules must stay aligned by index with
' SelectedList.CriteriaRules, because delete and move pass row indexes to the manager.
' IsProcessing guards the tree moves against re-entry, and gnAppWindow is pointed at each modal
' dialog while it is shown.
#Region " Imports "

Imports System.ComponentModel

Imports System.Security.Permissions

Imports Microsoft.Win32

Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modAPI
Imports EldeLin.modOTError
Imports EldeLin.Security

Imports OSUtility
Imports OSUtility.modGeneral

Imports OSVBA

Imports Editor.Enums

Imports arExUtil.ArrayUtil
#End Region

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase

#Region " Class Variables and Definitions "
#Region " Events "
    ''' <summary>
    ''' In this part it is raised by OnDeleteCriteriaRule with SelectedList.ListID, after the list
    ''' has been reanalyzed and the rows rebuilt.
    ''' </summary>
    Public Event ListRecalculated As ListRecalculatedEventHandler '-- Raised whenever a dynamic criteria symbollist has been recalculated

    ''' <summary>
    ''' Raised by MoveListToNewFolder after the new folder node has been inserted and the moved list
    ''' placed under it, just before the folder is selected and the rename starts.
    ''' </summary>
    Public Event FolderAdded As FolderAddedEventHandler '-- Raised when a new folder has been created via the folder context menu (so the browser knows to send back FolderID to apply custom theme if any has been assigned). This does not mean the folder has just been named, not fully flushed out yet

#End Region

#Region " Windows Constants "

#End Region

    '-- Local UI variables

    '-- Timeframe is not used with viewing symbol lists.  The control is retained as a hidden control though because it is an aggregator of timeframes.  So we have to capture something and have it ready for the comparative functions and time conversions.

    Private WithEvents mfrmTechFormulaEditor As frmFormulaBuilder
    ''' <summary>
    ''' The fundamental editor is created on first use and then reused for every later edit, while
    ''' the formula builder above is created and disposed on each edit.
    ''' </summary>
    Private WithEvents mfrmFundamentalEditor As frmFundamentalRuleEditor

#End Region

#Region " MenuItems "
#End Region

#Region " Windows Code "

#End Region

#Region " NSTreeView "

#Region "Folder Menu Items"
#End Region
#End Region

#Region " Folder Menu Item Code "
    ''' <summary>
    ''' Shows or enables each list context-menu item from the list's kind and from its folder. If
    ''' the folder cannot be found by the list's FolderID, no item is touched and the menu keeps its
    ''' previous state. Always returns True.
    ''' </summary>
    Private Function SetListMenuProperties(ByVal oSymbolList As CSymbolList) As Boolean

        Dim bIsOmniScan As Boolean = oSymbolList.IsOmniScan
        ' A list counts as a user list here only if it is also a scan-type list, so the Move items
        ' stay hidden for user lists of other kinds.
        Dim bIsUserList As Boolean = bIsOmniScan AndAlso oSymbolList.IsUserList
        Dim bIsStatic As Boolean = oSymbolList.IsStatic
        Dim bIsCustomGroup As Boolean = oSymbolList.IsCustomGroup

        ' A Nothing result skips every menu update below.
        Dim oFolder As CSymbolListFolder = goSymbolListManager.FindFolderByID(Nothing, oSymbolList.FolderID)

        If Not oFolder Is Nothing Then
            mnuList_AddGroup.Visible = oSymbolList.IsCustomGroup
            ' Add Group can only be enabled when it is visible and the user is authorized for
            ' group trading.
            mnuList_AddGroup.Enabled = (mnuList_AddGroup.Visible AndAlso goSecurity.AuthorizedGroupTrader)
            mnuList_AddStaticList.Visible = oSymbolList.IsStatic
            mnuList_AddStaticList.Enabled = True
            mnuList_AddScanList.Visible = bIsOmniScan
            ' Adding a scan list depends on whether the folder is editable, while Add Static List
            ' is always enabled once it is visible.
            mnuList_AddScanList.Enabled = oFolder.IsEditable

            ' Pair-trader items appear only in pair-trader folders and are enabled only with
            ' pair-trader authorization.
            mnulist_AddPairTrader.Visible = oFolder.IsPairTraderFolder
            mnulist_AddPairTrader.Enabled = oFolder.IsPairTraderFolder AndAlso _
                                            goSecurity.AuthorizedPairTrader

            ' The Save As items are always hidden for lists.
            mnuList_SaveAsSeparator.Visible = False
            mnuList_SaveSymbolsAs.Visible = False
            mnuList_MoveList.Visible = bIsUserList
            mnuList_MoveSeparator.Visible = bIsUserList
            mnuList_ImportSeparator.Visible = bIsOmniScan
            mnuList_Import.Visible = bIsOmniScan
            mnuList_Export.Visible = bIsOmniScan

            ' Import is gated by the folder's editability because it adds into the folder; Export
            ' is gated by the list's own editability.
            mnuList_Import.Enabled = oFolder.IsEditable
            mnuList_Export.Enabled = oSymbolList.IsEditable

            mnuList_DeleteList.Enabled = oSymbolList.IsDeletable
            mnuList_RenameList.Enabled = oSymbolList.IsEditable
            mnuList_CloneList.Enabled = oSymbolList.IsClonable

        End If

        Return True

    End Function

    ''' <summary>
    ''' Sets the folder context menu; New Folder is always enabled. Always returns True.
    ''' </summary>
    Private Function SetFolderMenuProperties(ByVal oFolder As CSymbolListFolder) As Boolean

        mnuFolder_NewFolder.Enabled = True

        ' Pair-trader folders can never be deleted or renamed, whatever IsEditable says; other
        ' folders follow IsEditable.
        If oFolder.IsPairTraderFolder Then
            mnuFolder_DeleteFolder.Enabled = False
            mnuFolder_RenameFolder.Enabled = False
        Else
            mnuFolder_DeleteFolder.Enabled = oFolder.IsEditable
            mnuFolder_RenameFolder.Enabled = oFolder.IsEditable
        End If

        mnuFolder_AddGroupList.Visible = oFolder.IsCustomGroupFolder
        mnuFolder_AddGroupList.Enabled = goSecurity.AuthorizedGroupTrader
        mnuFolder_AddScanList.Visible = oFolder.IsOmniScanFolder
        ' A scan list can only be added to a folder that is both editable and a user folder.
        mnuFolder_AddScanList.Enabled = (oFolder.IsEditable AndAlso oFolder.IsUserFolder)

        mnuFolder_AddPairTrader.Visible = oFolder.IsPairTraderFolder
        mnuFolder_AddPairTrader.Enabled = oFolder.IsPairTraderFolder AndAlso _
                                        goSecurity.AuthorizedPairTrader

        mnuFolder_AddStaticList.Visible = oFolder.IsStaticFolder
        ' Like the list menu, Add Static List is always enabled once it is visible.
        mnuFolder_AddStaticList.Enabled = True

        Return True

    End Function

    ''' <summary>
    ''' Creates a folder, moves the selected list into it in the manager, and only then changes the
    ''' tree. If AddFolder returns Nothing or MoveList fails, the method exits before any node
    ''' changes.
    ''' </summary>
    Private Sub MoveListToNewFolder()
        ' Ignored while another tree move is in progress.
        If IsProcessing Then Exit Sub

        ' The selected node is expected to be a list node, since it is cast directly to
        ' CNSTreeNodeSymbolList.
        Dim oSymbolList As CNSTreeNodeSymbolList = CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList)
        Dim oFolder As CSymbolListFolder

        oFolder = goSymbolListManager.AddFolder(Nothing)
        If oFolder Is Nothing Then Exit Sub

        If Not goSymbolListManager.MoveList(SelectedList, oFolder.FolderID) Then Exit Sub

        ' IsProcessing stays True while nodes move, so both move methods ignore calls made during
        ' the update.
        IsProcessing = True
        moTreeView.BeginUpdate()

        ' The new folder node is added to the tree's top-level nodes.
        Dim oNewTreeNode As TreeNode = Me.AddTreeNode_Folder(moTreeView.Nodes, oFolder, 0, 0)
        ' The list node is removed from its old parent first, because a WinForms TreeNode cannot
        ' be added to a second collection while it still belongs to one.
        oSymbolList.Remove()
        oNewTreeNode.Nodes.Add(oSymbolList)
        oNewTreeNode.Expand()

        ' Listeners get the new FolderID while the tree update is still suspended.
        RaiseEvent FolderAdded(oFolder.FolderID)
        moTreeView.SelectedNode = oNewTreeNode
        Me.ctlNSTreeview.RefreshSymbolCount(True)
        Me.ctlNSTreeview.EnsureSelectedNodeVisible(0)
        moTreeView.EndUpdate()
        ' IsProcessing is cleared and EndUpdate is called before the rename starts, with the new
        ' folder node selected.
        IsProcessing = False
        OnRenameFolder(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Finds the target node by comparing oNewFolder.FolderName with each top-level node's text,
    ''' ignoring case, rather than by folder ID; nested folders are never searched. The first
    ''' matching folder node wins.
    ''' </summary>
    Private Sub MoveListToFolder(ByVal oNewFolder As CSymbolListFolder)
        Dim oFolder As TreeNode
        Dim oExistingFolder As CNSTreeNodeSymbolList
        Dim oFolderNode As TreeNode = Nothing


        ' While IsProcessing is set, the call does nothing and shows no message.
        If Not IsProcessing Then

            oExistingFolder = CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList)

            For Each oFolder In moTreeView.Nodes
                If TypeOf (oFolder) Is CNSTreeNodeFolder AndAlso _
                        String.Compare(oFolder.Text, oNewFolder.FolderName, True) = 0 Then
                    oFolderNode = oFolder
                    Exit For
                End If
            Next
            ' AndAlso keeps MoveList from running when no matching node exists, and both failure
            ' cases show the same message.
            If Not oFolderNode Is Nothing AndAlso _
                    goSymbolListManager.MoveList(SelectedList, oNewFolder.FolderID) Then

                IsProcessing = True

                ' The node is detached before being re-added for the same single-parent reason as
                ' in MoveListToNewFolder.
                oExistingFolder.Remove()
                oFolderNode.Nodes.Add(oExistingFolder)
                oFolderNode.Expand()

                moTreeView.SelectedNode = oExistingFolder
                Me.ctlNSTreeview.RefreshSymbolCount(True)
                ' The moved node's index within its new folder is passed so it is scrolled into
                ' view.
                Me.ctlNSTreeview.EnsureSelectedNodeVisible(oExistingFolder.Index)
                IsProcessing = False

                oFolder = Nothing
                oFolderNode = Nothing
                oExistingFolder = Nothing
            Else
                NSMsgBox("Unable to move the list to the designated folder.", MsgBoxStyle.Exclamation, "OmniScan")
            End If

        End If

    End Sub
#End Region

#Region " CriteriaRules "
    ''' <summary>
    ''' Rebuilds every row from SelectedList.CriteriaRules in collection order, so row i always
    ''' shows rule i, which delete and move rely on. A named rule shows its name and any other rule
    ''' its rule text, followed by the session, short timeframe and symbol count. With no list
    ''' selected the view is left empty.
    ''' </summary>
    Private Sub PopulateCriteriaRules()

        lvCriteriaRules.BeginUpdate()
        lvCriteriaRules.Items.Clear()

        Dim oCriteriaRule As CCriteriaRule
        Dim oItem As ListViewItem

        If Not SelectedList Is Nothing Then

            ' One row is added per rule, blank rules included, keeping the row count equal to the
            ' rule count.
            For Each oCriteriaRule In SelectedList.CriteriaRules
                If oCriteriaRule.IsNamed Then
                    oItem = lvCriteriaRules.Items.Add(oCriteriaRule.Name)
                Else
                    oItem = lvCriteriaRules.Items.Add(oCriteriaRule.RuleDisplayText)
                End If
                oItem.SubItems.Add(oCriteriaRule.TradingSessionDisplay)
                oItem.SubItems.Add(oCriteriaRule.Timeframe.ShortDescriptionTL)
                oItem.SubItems.Add(oCriteriaRule.SymbolCountText)
            Next oCriteriaRule
        End If
        lvCriteriaRules.EndUpdate()
        oCriteriaRule = Nothing
        oItem = Nothing

    End Sub

    ''' <summary>
    ''' Adds an editing slot for a new rule of the given temporary type and selects its row. If the
    ''' list's last rule is already blank, that rule is reused by changing its temporary type, so at
    ''' most one trailing blank rule is created. Returns True on success and False when no list is
    ''' selected or the limit is reached; after a logged exception the function ends without a
    ''' Return and yields the default False.
    ''' </summary>
    Private Function OnAddCriteriaRule(ByVal nCriteriaRuleTypeTemp As enuCriteriaRuleType) As Boolean
        Dim sErrorDescription As String = String.Empty
        Try

            Dim oItem As ListViewItem
            Dim oCriteriaRule As CCriteriaRule

            If SelectedList Is Nothing Then Return False

            '-- Determine if rule is allowed.
            If SelectedList.NumTechnicalCriteria >= 3 Then
                ' Reached when NumTechnicalCriteria is 3 or more; for example, a list with three
                ' technical rules gets this message and nothing is added.
                NSMsgBox(TL("Maximum number of criteria rules has been reached. You can have up to three criteria rules."), MsgBoxStyle.Exclamation, Application.ProductName)
                Return False
            End If

            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            lvCriteriaRules.BeginUpdate()
            ' Every row is deselected so that only the blank row ends up selected.
            For Each oItem In lvCriteriaRules.Items
                oItem.Selected = False
            Next


            ' Reuse path: the last rule is blank, so only its temporary type changes and its
            ' existing row, assumed to be the last one, is selected.
            If Not SelectedList.LastCriteriaRule Is Nothing AndAlso _
                SelectedList.LastCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank Then

                SelectedList.LastCriteriaRule.CriteriaRuleTypeTemp = nCriteriaRuleTypeTemp
                lvCriteriaRules.Items(lvCriteriaRules.Items.Count - 1).Selected = True
                lvCriteriaRules.EndUpdate()
                Windows.Forms.Cursor.Current = Cursors.Default
                Return True

            Else

                ' The new blank rule is created through the manager for the list held by the
                ' selected tree node, and the row is built by hand instead of calling
                ' PopulateCriteriaRules.
                oCriteriaRule = goSymbolListManager.AddBlankRule(CType(moTreeView.SelectedNode, CNSTreeNodeSymbolList).SymbolList)
                oCriteriaRule.CriteriaRuleTypeTemp = nCriteriaRuleTypeTemp
                oItem = lvCriteriaRules.Items.Add(oCriteriaRule.RuleDisplayText)
                oItem.SubItems.Add(oCriteriaRule.TradingSessionDisplay)
                ' The timeframe column here uses Timeframe.ToString, and the symbol count starts
                ' at "0" because the blank rule has not been calculated.
                oItem.SubItems.Add(oCriteriaRule.Timeframe.ToString)
                oItem.SubItems.Add("0")

                lvCriteriaRules.Focus()
                lvCriteriaRules.Items(lvCriteriaRules.Items.Count - 1).Selected = True
                lvCriteriaRules.EndUpdate()
                Windows.Forms.Cursor.Current = Cursors.Default
                Return True

            End If
        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            ' The When filter runs before the stack unwinds, so the native exception pointers are
            ' still valid. Only exceptions the filter accepts are logged, with the text it
            ' produces appended after the managed stack trace; any other exception propagates to
            ' the caller.
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Function

    ''' <summary>
    ''' Opens the editor that matches the rule's type. For a blank rule the temporary type decides:
    ''' a technical formula goes to the formula builder and any other temporary type goes to the
    ''' fundamental editor.
    ''' </summary>
    Public Sub OnEditCriteriaRule(ByVal oCriteriaRule As CCriteriaRule)
        Dim sErrorDescription As String = String.Empty

        Try

            Select Case oCriteriaRule.CriteriaRuleType
                Case enuCriteriaRuleType.enuTechnicalFormula
                    OnEditTechnicalRule(oCriteriaRule)

                Case enuCriteriaRuleType.enuPattern
                    OnEditPatternRule(oCriteriaRule)


                Case enuCriteriaRuleType.enuFundamentalRangeUpperOnly, _
                        Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeLowerOnly, _
                        Editor.Enums.enuCriteriaRuleType.enuFundamentalRangeBoth

                    OnEditFundamentalRule(oCriteriaRule)

                Case Editor.Enums.enuCriteriaRuleType.enuBlank
                    If oCriteriaRule.CriteriaRuleTypeTemp = Editor.Enums.enuCriteriaRuleType.enuTechnicalFormula Then
                        OnEditTechnicalRule(oCriteriaRule)
                    Else
                        OnEditFundamentalRule(oCriteriaRule)
                    End If

                ' Fundamental formula rules have no editor here, so the call does nothing for
                ' them.
                Case Editor.Enums.enuCriteriaRuleType.enuFundamentalFormula

            End Select

        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub

    ''' <summary>
    ''' Named rules keep their formula, so only the timeframe, trading session and
    ''' current-session-only flag can change, through a small dialog. Unnamed rules open the full
    ''' formula builder.
    ''' </summary>
    Public Sub OnEditTechnicalRule(ByRef oCriteriaRule As CCriteriaRule)
        Dim sErrorDescription As String = String.Empty
        Dim nWindowHandle As IntPtr
        Try
            If oCriteriaRule.IsNamed Then
                '-- Known Timeframes, select display timeframes and update the CalculatedAverage
                Dim oTimeframe As OSUtility.CPeriod = oCriteriaRule.Timeframe
                Dim eTradingSession As EldeLin.enuTradingSession = oCriteriaRule.TradingSession
                Dim bUseCurrentSessionOnly As Boolean = oCriteriaRule.UseCurrentSessionOnly

                ' Locals are edited so the rule is changed only when the dialog returns True; on
                ' cancel the rule is left untouched and CriteriaRuleUpdated is not called.
                If Not frmSelectTimeframeAndTradingSession.GetTimeframeAndTradingSession(moListTimeframes, oTimeframe, eTradingSession, bUseCurrentSessionOnly) Then
                    Exit Sub
                End If
                oCriteriaRule.Timeframe = oTimeframe
                oCriteriaRule.TradingSession = eTradingSession
                oCriteriaRule.UseCurrentSessionOnly = bUseCurrentSessionOnly

                CriteriaRuleUpdated(oCriteriaRule)

            Else
                ' A fresh builder is created for each edit and disposed after its dialog closes,
                ' so no state carries over between edits.
                mfrmTechFormulaEditor = New frmFormulaBuilder

                ' With gbServerScans the builder also receives the list's timeframes and the
                ' rule's timeframe, session flag and session; otherwise it gets the plain
                ' initialization.
                If gbServerScans Then
                    mfrmTechFormulaEditor.InitializeWithTimeframes("CysaTro Formula Builder", "", True, moListTimeframes, oCriteriaRule.Timeframe, oCriteriaRule.UseCurrentSessionOnly, oCriteriaRule.TradingSession, Editor.Enums.UserType.NormalUser)
                Else
                    mfrmTechFormulaEditor.Initialize("OmniScan Formula Builder", "", True, False, Editor.Enums.UserType.NormalUser)
                End If
                With mfrmTechFormulaEditor
                    .ChangeToRegularUI()
                    .ShowSymbolButton = False
                    .ShowSaveToLibraryButton = True
                    ' A blank rule opens with empty formula text. IIf evaluates both arguments, so
                    ' RuleText is still read for blank rules.
                    .FormulaText = CStr(IIf(oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank, "", oCriteriaRule.RuleText))
                    .Description = oCriteriaRule.Description
                    .Symbol = oCriteriaRule.Symbol
                    ' A new CPeriod built from the rule's periodicity and compression is handed to
                    ' the editor instead of the rule's own Timeframe object.
                    .Timeframe = New OSUtility.CPeriod(oCriteriaRule.Timeframe.Periodicity, oCriteriaRule.Timeframe.Compression)

                    .AddBuildingBlocks(moCriteriaLibrary.GetTechnicalBlocks)
                    Try
                        ' gnAppWindow points at the modal dialog only while it is shown; the
                        ' Finally block restores the previous handle even if ShowDialog throws.
                        nWindowHandle = gnAppWindow
                        gnAppWindow = mfrmTechFormulaEditor.Handle
                        .ShowDialog()
                    Finally
                        gnAppWindow = nWindowHandle
                    End Try
                End With

                ' Because the parameter is ByRef, the caller's variable is replaced by the
                ' currently selected rule whenever one exists.
                If Not SelectedRule Is Nothing Then
                    oCriteriaRule = CType(SelectedRule, CCriteriaRule)
                End If

                mfrmTechFormulaEditor.Dispose()
                mfrmTechFormulaEditor = Nothing
            End If
        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub

    ''' <summary>
    ''' Pattern rules are edited only when gbServerScans is set; otherwise the call returns at once.
    ''' Named rules get the timeframe and session dialog, and unnamed rules get the pattern criteria
    ''' dialog seeded with the rule's current choices.
    ''' </summary>
    Public Sub OnEditPatternRule(ByRef oCriteriaRule As CCriteriaRule)
        Dim sErrorDescription As String = String.Empty
        Dim nWindowHandle As IntPtr
        Try

            Dim frmCriteria As New frmPatternCriteria
            Dim rPatterns As CPatternSettings()
            Dim rSelectedPatterns As CPatternSettings()
            Dim oTimeframe As CPeriod
            Dim oTradingSession As enuTradingSession
            Dim bUseCurrentSessionOnly As Boolean

            If Not gbServerScans Then
                Exit Sub
            End If

            ' Same path as for named technical rules: locals are edited and written back only when
            ' the dialog returns True.
            If oCriteriaRule.IsNamed Then
                '-- Known Timeframes, select display timeframes and update the CalculatedAverage
                oTimeframe = oCriteriaRule.Timeframe
                oTradingSession = oCriteriaRule.TradingSession
                bUseCurrentSessionOnly = oCriteriaRule.UseCurrentSessionOnly

                If Not frmSelectTimeframeAndTradingSession.GetTimeframeAndTradingSession(moListTimeframes, oTimeframe, oTradingSession, bUseCurrentSessionOnly) Then
                    Exit Sub
                End If
                oCriteriaRule.Timeframe = oTimeframe
                oCriteriaRule.TradingSession = oTradingSession
                oCriteriaRule.UseCurrentSessionOnly = bUseCurrentSessionOnly

                CriteriaRuleUpdated(oCriteriaRule)

            Else

                ' One entry per master pattern in matPatterns, each a Clone that starts disabled
                ' and is enabled only if the rule already uses it.
                ReDim rPatterns(matPatterns.Length - 1)
                With frmCriteria

                    Dim i As Integer, j As Integer
                    For i = 0 To matPatterns.Length - 1
                        rPatterns(i) = CType(matPatterns(i).Clone, CPatternSettings)
                        rPatterns(i).bEnabled = False
                        ' When the rule has no patterns, every entry stays disabled.
                        If Not oCriteriaRule.Patterns Is Nothing Then
                            For j = 0 To oCriteriaRule.Patterns.Length - 1
                                ' Patterns are matched by nId. On a match, each sub-pattern is
                                ' enabled exactly when the rule's pattern has a key of the same
                                ' name. For example, if the master has sub-patterns A, B and C and
                                ' the rule has A and C, then A and C are enabled and B is
                                ' disabled. The inner loop stops at the first match.
                                If rPatterns(i).nId = oCriteriaRule.Patterns(j).nId Then
                                    rPatterns(i).bEnabled = True
                                    For Each oSubPattern As CSubPatternSettings In rPatterns(i).colSubPatterns.Values
                                        rPatterns(i).colSubPatterns.Item(oSubPattern.Name).Enabled = oCriteriaRule.Patterns(j).colSubPatterns.ContainsKey(oSubPattern.Name)
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                    Next

                    ' The dialog also gets a pattern data file under AppPath, the list's
                    ' timeframes, a Clone of the rule's timeframe, and the rule's direction,
                    ' strength, term and bars-back settings.
                    .Initialize(AppPath() & "\CysaTro.otd", moListTimeframes, oCriteriaRule.Timeframe.Clone, rPatterns, oCriteriaRule.PatternDirection, oCriteriaRule.PatternStrength, oCriteriaRule.PatternTerm, oCriteriaRule.PatternBarsBack)
                    Try
                        nWindowHandle = gnAppWindow
                        gnAppWindow = frmCriteria.Handle
                        ' Any result other than OK disposes the form and leaves the rule
                        ' unchanged; the Finally block still restores gnAppWindow.
                        If .ShowDialog <> DialogResult.OK Then
                            frmCriteria.Dispose()
                            Exit Sub
                        End If
                    Finally
                        gnAppWindow = nWindowHandle
                    End Try
                End With

                ' A blank rule becomes a pattern rule only after the user confirms with OK.
                If oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuBlank Then
                    oCriteriaRule.CriteriaRuleType = enuCriteriaRuleType.enuPattern
                End If
                With frmCriteria
                    ' GetSettings receives the rule's timeframe and pattern properties together
                    ' with rSelectedPatterns, and rSelectedPatterns then replaces the rule's
                    ' Patterns.
                    .GetSettings(oCriteriaRule.Timeframe, oCriteriaRule.PatternDirection, oCriteriaRule.PatternStrength, oCriteriaRule.PatternTerm, oCriteriaRule.PatternBarsBack, rSelectedPatterns)
                End With
                oCriteriaRule.Patterns = rSelectedPatterns

                ' Called only after the type and settings are written, so the update sees the
                ' finished pattern rule.
                CriteriaRuleUpdated(oCriteriaRule)

                If Not SelectedRule Is Nothing Then
                    oCriteriaRule = CType(SelectedRule, CCriteriaRule)
                End If
                frmCriteria.Dispose()
            End If

        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the shared fundamental editor for the rule; the parameter is ByVal, so the caller's
    ''' variable is never replaced. The dialog's result is not checked here. A form closed after
    ''' ShowDialog is hidden rather than disposed, which is what allows the same instance to be
    ''' reused.
    ''' </summary>
    Public Sub OnEditFundamentalRule(ByVal oCriteriaRule As CCriteriaRule)
        Dim sErrorDescription As String = String.Empty
        Dim nWindowHandle As IntPtr
        Try

            If mfrmFundamentalEditor Is Nothing Then mfrmFundamentalEditor = New frmFundamentalRuleEditor

            With mfrmFundamentalEditor
                ' Initialize runs on every call, so the reused form is reloaded from the given
                ' rule each time.
                .Initialize(oCriteriaRule, False)
                Try
                    nWindowHandle = gnAppWindow
                    gnAppWindow = mfrmFundamentalEditor.Handle
                    .ShowDialog()
                Finally
                    gnAppWindow = nWindowHandle
                End Try
            End With
        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every selected rule, reanalyzes the list, rebuilds the rows and tells listeners that
    ''' the list was recalculated.
    ''' </summary>
    Private Sub OnDeleteCriteriaRule()
        Dim sErrorDescription As String = String.Empty
        Try

            Dim i As Integer
            Dim sCompileError As String

            goMouse.Busy()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If Not SelectedList Is Nothing Then

                lvCriteriaRules.BeginUpdate()
                ' Rows are walked from last to first so that removing row i does not shift the
                ' lower rows still to be visited. For example, with rows 0 to 3 and rows 1 and 3
                ' selected, rule 3 is deleted first and then rule 1; going forward, old row 3
                ' would have become row 2. DeleteRule uses the same index i, which relies on rows
                ' and rules being aligned.
                For i = lvCriteriaRules.Items.Count - 1 To 0 Step -1
                    If lvCriteriaRules.Items(i).Selected Then
                        goSymbolListManager.DeleteRule(SelectedList, i)
                        lvCriteriaRules.Items(i).Remove()
                    End If
                Next
                ' Compile errors are only displayed; the rows are still rebuilt and the event is
                ' still raised.
                If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sCompileError) Then DisplayCompileErrors(sCompileError)

                ' The rows are rebuilt from the rules so their text and counts reflect the
                ' reanalyzed list.
                PopulateCriteriaRules()

                Me.ctlNSTreeview.RefreshSymbolCount(False)

                ' The flag only ever turns on here: once True it stays True, and it is set when
                ' the edited list is a user list.
                mbUserListsChanged = (mbUserListsChanged Or SelectedList.IsUserList)
                RaiseEvent ListRecalculated(SelectedList.ListID)

                lvCriteriaRules.EndUpdate()
            End If

            Windows.Forms.Cursor.Current = Cursors.Default
            goMouse.Done()

        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub

    ''' <summary>
    ''' Moves each selected rule up one place in both the manager and the list view, then reanalyzes
    ''' the list and refreshes the display. Nothing happens when no list or no row is selected.
    ''' </summary>
    Private Sub OnMoveCriteriaRuleUp()
        Dim sErrorDescription As String = String.Empty
        Try

            Dim sOldText0 As String, sOldText1 As String, sOldText2 As String, i As Integer
            Dim bListChanged As Boolean = False
            Dim nStartIndex As Integer = lvCriteriaRules.Items.Count

            goMouse.Busy()
            Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If Not SelectedList Is Nothing AndAlso lvCriteriaRules.SelectedItems.Count > 0 Then
                lvCriteriaRules.BeginUpdate()

                ' Starting at 1 means row 0 never moves. A selected row moves only when the row
                ' above it is not selected, so a selected block shifts up by one. For example,
                ' with rows 2 and 3 selected: at i=2, row 2 swaps with row 1; at i=3, row 2 is no
                ' longer selected, so row 3 swaps too, leaving rows 1 and 2 selected.
                For i = 1 To lvCriteriaRules.Items.Count - 1
                    ' The blank check reads the rule at index i, not the row, and blank rules are
                    ' never moved. With exactly one row selected, reaching a blank rule beeps.
                    If SelectedList.CriteriaRules.Item(i).CriteriaRuleType = enuCriteriaRuleType.enuBlank Then
                        If lvCriteriaRules.SelectedItems.Count = 1 Then Beep()

                    ElseIf lvCriteriaRules.Items(i).Selected AndAlso Not lvCriteriaRules.Items(i - 1).Selected Then

                        ' The view is changed only if the manager accepted the move, keeping rows
                        ' and rules aligned.
                        If goSymbolListManager.MoveRuleUp(SelectedList, i) Then
                            sOldText0 = lvCriteriaRules.Items(i).SubItems(0).Text
                            sOldText1 = lvCriteriaRules.Items(i).SubItems(1).Text
                            sOldText2 = lvCriteriaRules.Items(i).SubItems(2).Text
                            ' Only the first two columns are swapped. The timeframe column is
                            ' cleared on both rows and left for the refresh below.
                            lvCriteriaRules.Items(i).SubItems(0).Text = lvCriteriaRules.Items(i - 1).SubItems(0).Text
                            lvCriteriaRules.Items(i).SubItems(1).Text = lvCriteriaRules.Items(i - 1).SubItems(1).Text
                            lvCriteriaRules.Items(i - 1).SubItems(0).Text = sOldText0
                            lvCriteriaRules.Items(i - 1).SubItems(1).Text = sOldText1
                            lvCriteriaRules.Items(i).SubItems(2).Text = ""
                            lvCriteriaRules.Items(i - 1).SubItems(2).Text = ""
                            lvCriteriaRules.Items(i).Selected = False
                            lvCriteriaRules.Items(i - 1).Selected = True
                            ' nStartIndex records the lowest row that moved. It starts at Count,
                            ' so no symbol count is cleared when nothing moved.
                            If i < nStartIndex Then nStartIndex = i
                            bListChanged = True
                        End If
                    End If
                Next i

                ' Symbol counts are cleared from the lowest moved row to the end of the list.
                For i = nStartIndex To lvCriteriaRules.Items.Count - 1
                    lvCriteriaRules.Items(i).SubItems(3).Text = ""
                Next
                lvCriteriaRules.EndUpdate()

                If bListChanged Then
                    Dim sCompileError As String

                    ' As in delete, compile errors are shown but do not stop the script update,
                    ' the count refresh or the row refresh.
                    If Not goSymbolListManager.AnalyzeList(SelectedList, True, True, True, sCompileError) Then DisplayCompileErrors(sCompileError)

                    goSymbolListManager.UpdateOmniScript(SelectedList, False)
                    Me.ctlNSTreeview.RefreshSymbolCount(False)

                    RefreshCriteriaRuleDisplay()
                    lvCriteriaRules.Focus()
                End If

            End If

            ' The cursor and the busy state are restored whether or not any rule moved.
            Windows.Forms.Cursor.Current = Cursors.Default
            goMouse.Done()

        Catch except As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sErrorDescription)
            LogError(except, Err.Number, Err.Description, except.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sErrorDescription, False)
        End Try

    End Sub
#End Region

End Class
