' Shows a library of saved named formulas (criteria rules) split over a technical and a
' fundamental tab, where each list item carries its CNamedFormula in Tag. Initialize picks a fresh
' or shared CNamedFormulaMgr, loads the collection for the script type, and restores the window
' and last tab from an INI file. Technical rules go through a frmFormulaBuilder. Its Save edits
' the selected rule in place. Its Save As passes an unnamed candidate through
' moNamedFormulaSaveCandidate to a frmSaveAs dialog, whose SaveButtonClick handler adds or
' replaces the rule, updates the lists and compiles it. Fundamental add and edit are raised as
' events for the host to handle.
Imports VB = Microsoft.VisualBasic

Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports EldeLin.modMain
Imports OSUtility.modAppUtils


''' <summary>
''' Initialize has to run before the form is used, because moNamedFormulaMgr and mnVBAScriptType are
''' only assigned there and the list, save, rename and clone handlers all use them.
''' </summary>
Public Class frmCriteriaLibrary

    ''' <summary>
    ''' Builds the designer controls only; no rules are loaded until Initialize runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Class Constants"
    ''' <summary>
    ''' Section and key under which the last selected tab index is written on closing and read back
    ''' in Initialize.
    ''' </summary>
    Private Const INI_SECTION As String = "CriteriaLibrary"
    Private Const INI_SELECTEDTAB As String = "SelectedTab"

    ''' <summary>
    ''' Tab indexes used by ActiveListView and the add and edit dispatchers. They assume the
    ''' technical page is first and the fundamental page second. That holds because
    ''' IncludeFundamentalTab only appends or removes the fundamental page.
    ''' </summary>
    Private Const TECHNICAL_TAB As Integer = 0
    Private Const FUNDAMENTAL_TAB As Integer = 1
#End Region

#Region "Class Member Variables"

    ''' <summary>
    ''' Assigned in Initialize, either a new manager or the shared GetInstance one. The adds, edits,
    ''' renames, clones, deletes and compiles in this form go through it, and the list views mirror
    ''' its contents.
    ''' </summary>
    Private moNamedFormulaMgr As CNamedFormulaMgr

    ''' <summary>
    ''' Backing field for IncludeFundamentalTab; the property setter also adds or removes the tab
    ''' page to match.
    ''' </summary>
    Private mbIncludeFundamentalTab As Boolean

    ''' <summary>
    ''' Declared WithEvents so the SaveButtonClick handler stays attached when the Save As code
    ''' assigns a new dialog instance to this field.
    ''' </summary>
    Private WithEvents mfrmSaveToLibraryDlg As frmSaveAs
    ''' <summary>
    ''' Formula editor for technical rules, whose SaveButtonClick and SaveAsButtonClick are handled
    ''' below. AddTechnicalRule always assigns a new instance, while EditTechnicalRule reuses any
    ''' existing one.
    ''' </summary>
    Private WithEvents mfrmTechFormulaEditor As frmFormulaBuilder
    Private mcolFundamentalRules As SortedList

    Private mbLongCondition As Boolean
    ''' <summary>
    ''' Formula waiting for a name. The Save As handlers create it with an empty name, the save
    ''' dialog handler gives it its final name, and it is then stored as the Tag of the new list
    ''' item, so the field and that item share one object.
    ''' </summary>
    Private moNamedFormulaSaveCandidate As CNamedFormula
    ''' <summary>
    ''' Script type set in Initialize. It selects which manager collection is loaded and is passed
    ''' to the manager's add, rename, clone and technical edit calls. HideInsertName reads it to
    ''' relabel the text insert button.
    ''' </summary>
    Private mnVBAScriptType As enumVBAScriptType

    ''' <summary>
    ''' True while AddFromNamedFormulasColl fills the lists, so both SelectedIndexChanged handlers
    ''' return at once if they fire during the bulk load.
    ''' </summary>
    Private mbLoadingRules As Boolean

    ''' <summary>
    ''' Raised by OnInsertRule after the form has closed. bText is True for the text-insert button
    ''' and False for the insert-rule button. The args carry the selected rule, which can be Nothing
    ''' on the text-only path.
    ''' </summary>
    Public Event InsertButtonClick(ByVal sender As Object, ByVal e As NamedFormulaEventArgs, ByVal bText As Boolean)
    Public Event CancelButtonClick(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' The host edits and creates fundamental rules itself: EditFundamentalClick carries the
    ''' selected rule's name and AddFundamentalClick carries no data. UpdateFundamentalFormulas lets
    ''' the host refresh the lists afterwards.
    ''' </summary>
    Public Event EditFundamentalClick(ByVal sRulename As String)
    Public Event AddFundamentalClick(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DeleteFundamentalRule(ByVal sRulename As String)

    Public Event RuleEdited(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event RuleRenamed(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event RuleDeleted(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event RuleAdded(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
#End Region

#Region "Events"

#Region "Object Events"

    ''' <summary>
    ''' Runs when the user confirms a name in the save dialog. With bOverriding and a name the
    ''' manager already holds, it replaces that rule according to the kinds of both rules. Otherwise
    ''' it rejects reserved names and adds a new rule. A technical result is then compiled, and
    ''' unless the user chooses to keep editing, both the save dialog and the formula builder are
    ''' closed.
    ''' </summary>
    Private Sub mfrmSaveToLibraryDlg_SaveButtonClick(ByVal sSelectedName As String, ByVal bOverriding As Boolean) _
                Handles mfrmSaveToLibraryDlg.SaveButtonClick

        Dim sCompileErrors As String
        Dim sDeclareErrors As String
        Dim sReservedReason As String
        ' Filled by FilterNativeException when the catch filter is evaluated, then appended to the
        ' stack trace passed to LogError.
        Dim sStackTrace As String = String.Empty

        Try

            Dim colListItems As ListViewItem
            Dim oSaveCandidate As CNamedFormula

            ' Local alias of the shared candidate; both refer to the same object. Setting
            ' FormulaName on the field below therefore also changes what
            ' oSaveCandidate.FormulaName returns to the compile step.
            oSaveCandidate = moNamedFormulaSaveCandidate

            ' Replacement is only considered when the dialog reports an override and the manager
            ' really holds that name; every other case falls to the add path, which checks
            ' reserved names first.
            If bOverriding AndAlso Not moNamedFormulaMgr.GetNamedFormula(sSelectedName) Is Nothing Then
                ' A rule whose IsEditable is False cannot be replaced. The Else branch warns and
                ' returns focus to the save dialog so another name can be chosen.
                If moNamedFormulaMgr.GetNamedFormula(sSelectedName).IsEditable Then

                    If MessageBox.Show(TL(String.Format("The Criteria '{0}' already exists.", sSelectedName)) + ChrW(13) + ChrW(10) + _
                        TL("Do you want to replace the existing Criteria?"), _
                        TL("Criteria Library"), MessageBoxButtons.YesNo, MessageBoxIcon.Warning) = Windows.Forms.DialogResult.No Then

                        ' Answering No leaves both the save dialog and the builder open, so a
                        ' different name can be entered.
                        mfrmSaveToLibraryDlg.Focus()
                        Exit Sub

                    Else

                        Dim bTechOrig As Boolean

                        ' Get current state of target index
                        bTechOrig = moNamedFormulaMgr.GetNamedFormula(sSelectedName).IsTechnical

                        ' The four branches cover each pairing of the candidate's IsTechnical with
                        ' the existing rule's. Same-kind pairs edit the rule in place. Mixed pairs
                        ' delete the rule and add it again so it moves to the other list. Example:
                        ' saving a technical candidate over fundamental rule Breakout takes the
                        ' last branch, removes Breakout from lvFundamental and appends it to the
                        ' active list.
                        If oSaveCandidate.IsTechnical AndAlso bTechOrig Then
                            ' Edit Technical that replaces a Technical

                            moNamedFormulaMgr.EditNamedFormula(sSelectedName, oSaveCandidate.FormulaText, oSaveCandidate.Symbol, oSaveCandidate.Description, mnVBAScriptType)

                            UnselectAllActiveListViewItems()
                            ' Giving the candidate the replaced rule's name makes the later
                            ' CompileNamedFormula call target that name.
                            moNamedFormulaSaveCandidate.FormulaName = sSelectedName

                            ' Case-insensitive match on the displayed name. The existing item's
                            ' text and formula column are refreshed, and its Tag is left as it
                            ' was.
                            For Each oListItem As ListViewItem In ActiveListView.Items
                                If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                    oListItem.Text = oSaveCandidate.FormulaName
                                    oListItem.SubItems(1).Text = oSaveCandidate.FormulaDisplayText
                                    oListItem.Selected = True
                                End If
                            Next

                        ElseIf (Not oSaveCandidate.IsTechnical) AndAlso (Not bTechOrig) Then
                            ' Edit Fundamental - replaces Fundamental

                            moNamedFormulaMgr.EditNamedFormula(sSelectedName, oSaveCandidate.FormulaText, oSaveCandidate.Symbol, oSaveCandidate.Description, enumVBAScriptType.enuNamedFormulas)

                            UnselectAllActiveListViewItems()
                            moNamedFormulaSaveCandidate.FormulaName = sSelectedName

                            For Each oListItem As ListViewItem In ActiveListView.Items
                                If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                    oListItem.Text = oSaveCandidate.FormulaName
                                    oListItem.SubItems(1).Text = oSaveCandidate.FormulaDisplayText
                                    oListItem.Selected = True
                                    oListItem.EnsureVisible()
                                End If
                            Next

                        ElseIf (Not oSaveCandidate.IsTechnical) AndAlso (bTechOrig) Then
                            ' Add a Fundamental that replaces a Technical

                            moNamedFormulaMgr.DeleteNamedFormula(sSelectedName)
                            ' The old rule has just been deleted from the manager so an add under
                            ' the same name can succeed. The list views are only changed when the
                            ' add returns True.
                            If moNamedFormulaMgr.AddNamedFormula(sSelectedName, oSaveCandidate.FormulaText, oSaveCandidate.Description, oSaveCandidate.Symbol, mnVBAScriptType) Then
                                For Each oListItem As ListViewItem In lvTechnical.Items
                                    If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                        Dim oTempNamedFormula As CNamedFormula = CType(oListItem.Tag, CNamedFormula)
                                        oListItem.Remove()
                                    End If
                                Next

                                UnselectAllActiveListViewItems()
                                moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                                ' The fundamental item gets only the name and display-text
                                ' columns, matching the two lvFundamental headers that
                                ' TranslateForm sets.
                                colListItems = lvFundamental.Items.Add(sSelectedName)
                                colListItems.SubItems.Add(oSaveCandidate.FormulaDisplayText)
                                colListItems.Tag = moNamedFormulaSaveCandidate
                                colListItems.Selected = True
                                colListItems.EnsureVisible()
                            End If

                        ElseIf (oSaveCandidate.IsTechnical) AndAlso (Not bTechOrig) Then
                            ' Add a Technical that replaces a Fundamental

                            moNamedFormulaMgr.DeleteNamedFormula(sSelectedName)
                            If moNamedFormulaMgr.AddNamedFormula(sSelectedName, oSaveCandidate.FormulaText, oSaveCandidate.Description, oSaveCandidate.Symbol, mnVBAScriptType) Then
                                For Each oListItem As ListViewItem In lvFundamental.Items
                                    If String.Compare(oListItem.Text, sSelectedName, True) = 0 Then
                                        Dim oTempNamedFormula As CNamedFormula = CType(oListItem.Tag, CNamedFormula)
                                        oListItem.Remove()
                                    End If
                                Next

                                UnselectAllActiveListViewItems()
                                moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                                ' The technical item is added with all four columns to
                                ' ActiveListView, so it lands in whichever tab is current.
                                colListItems = ActiveListView.Items.Add(sSelectedName)
                                colListItems.SubItems.Add(oSaveCandidate.FormulaDisplayText)
                                colListItems.SubItems.Add(oSaveCandidate.Symbol)
                                colListItems.SubItems.Add(oSaveCandidate.Description)
                                colListItems.Tag = moNamedFormulaSaveCandidate
                                colListItems.Selected = True
                                colListItems.EnsureVisible()
                            End If
                        End If

                    End If


                Else
                    MessageBox.Show(TL(String.Format("The Criteria Rule '{0}' already exists.", sSelectedName)) + ChrW(13) + ChrW(10) + _
                        TL("The existing Criteria Rule is protected and cannot be replaced."), _
                        TL("Criteria Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    mfrmSaveToLibraryDlg.Focus()
                    Exit Sub
                End If

            Else
                ' The manager fills sReservedReason with where the clashing function name is
                ' defined, and the warning shows it.
                If moNamedFormulaMgr.IsReservedName(sSelectedName, sReservedReason) Then
                    MessageBox.Show(TL(String.Format("The name '{0}' conflicts with a function name in '{1}'.", sSelectedName, sReservedReason)) + ChrW(13) + ChrW(10) + _
                        TL("The function name is protected and cannot be replaced."), _
                        TL("Criteria Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)

                    mfrmSaveToLibraryDlg.Focus()
                    Exit Sub
                ElseIf moNamedFormulaMgr.AddNamedFormula(sSelectedName, oSaveCandidate.FormulaText, oSaveCandidate.Description, oSaveCandidate.Symbol, mnVBAScriptType) Then

                    UnselectAllActiveListViewItems()
                    moNamedFormulaSaveCandidate.FormulaName = sSelectedName
                    colListItems = ActiveListView.Items.Add(sSelectedName)
                    colListItems.SubItems.Add(oSaveCandidate.FormulaDisplayText)
                    colListItems.SubItems.Add(oSaveCandidate.Symbol)
                    colListItems.SubItems.Add(oSaveCandidate.Description)
                    colListItems.Tag = moNamedFormulaSaveCandidate
                    colListItems.Selected = True
                    colListItems.EnsureVisible()
                End If
            End If

            ' Only technical candidates are compiled. The step runs after both the add and the
            ' replace paths and uses the name given to the candidate above.
            If oSaveCandidate.IsTechnical Then
                If Not moNamedFormulaMgr.CompileNamedFormula(oSaveCandidate.FormulaName, sDeclareErrors, sCompileErrors) Then

                    ' Errors from outside the formula get an explanatory header and blank lines
                    ' around them. If there are none, the text becomes empty, so only the rule's
                    ' own errors are shown.
                    sCompileErrors = IIf(sCompileErrors.Length > 0, _
                        "The following compile errors occured outside of the current" + ChrW(13) + ChrW(10) + _
                        "formula, but will need to be fixed to successfully compile:" + _
                        ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10) + sCompileErrors + ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10), "")

                    ' Errors in the rule itself give the user a choice. Yes keeps the builder
                    ' open, retitled with the saved name and switched to plain Save, so the next
                    ' save goes to mfrmTechFormulaEditor_SaveButtonClick and edits the rule just
                    ' selected. No falls through and closes both dialogs.
                    If sDeclareErrors.Length > 0 Then
                        If MessageBox.Show("The Criteria Rule had the following compile errors:" & vbNewLine & vbNewLine & sDeclareErrors & vbNewLine & vbNewLine & sCompileErrors & _
                            "Do you want to continue editing the formula?", _
                            "Compile Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then

                            mfrmSaveToLibraryDlg.Close()
                            mfrmTechFormulaEditor.Text = "Formula Builder - " + oSaveCandidate.FormulaName
                            mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
                            mfrmTechFormulaEditor.Focus()
                            Exit Sub
                        End If
                    Else
                        ' With no errors in the rule itself, only the outside-formula text is
                        ' shown, and the save still finishes by closing both dialogs.
                        MessageBox.Show(sCompileErrors, "Compile Errors", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If
                End If
            End If

            ' Only the local alias is cleared here; moNamedFormulaSaveCandidate still refers to
            ' the saved object, which is also the new item's Tag.
            oSaveCandidate = Nothing

            mfrmSaveToLibraryDlg.Close()
            mfrmTechFormulaEditor.Close()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub
#End Region

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' Maps the selected tab index to its list view. Any other index, such as -1 when no page is
    ''' selected, gives Nothing, so callers rely on a tab being selected.
    ''' </summary>
    Private ReadOnly Property ActiveListView() As ListView
        Get
            Select Case tabMain.SelectedIndex
                Case TECHNICAL_TAB
                    Return lvTechnical

                Case FUNDAMENTAL_TAB
                    Return lvFundamental

                Case Else
                    Return Nothing

            End Select
        End Get
    End Property

    ''' <summary>
    ''' Setting True appends the fundamental page only when it is absent, and False removes it only
    ''' when present, so repeated sets neither duplicate nor fail. With the page removed, technical
    ''' is the only page.
    ''' </summary>
    Public Property IncludeFundamentalTab() As Boolean
        Get
            Dim sStackTrace As String = String.Empty

            Try
                Return mbIncludeFundamentalTab

            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbIncludeFundamentalTab = Value

            If mbIncludeFundamentalTab Then
                If Not tabMain.TabPages.Contains(tabFundamental) Then
                    tabMain.TabPages.Add(tabFundamental)
                End If
            Else
                If tabMain.TabPages.Contains(tabFundamental) Then
                    tabMain.TabPages.Remove(tabFundamental)
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the Tag of the single selected item in the active list. With none or several
    ''' selected it returns Nothing, so edit, clone, rename and the description label treat a
    ''' multi-selection like no selection.
    ''' </summary>
    Private ReadOnly Property SelectedRule() As CNamedFormula
        Get
            If ActiveListView.SelectedIndices.Count = 1 Then
                Return CType(ActiveListView.SelectedItems(0).Tag, CNamedFormula)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Flag kept for callers; this form only stores and returns it.
    ''' </summary>
    Public Property LongCondition() As Boolean
        Get
            Dim sStackTrace As String = String.Empty

            Try
                Return mbLongCondition

            Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbLongCondition = Value
        End Set
    End Property

    ''' <summary>
    ''' Switches the button row to text-insert-only mode: the insert-rule button is hidden and Close
    ''' takes its place. Because OnInsertRule tests cmdInsertRule.Visible, the text button then
    ''' closes the form with DialogResult OK even when no rule is selected. Reads mnVBAScriptType,
    ''' so call it after Initialize.
    ''' </summary>
    Public Sub HideInsertName()
        Dim sStackTrace As String = String.Empty

        Try
            cmdInsertRule.Visible = False
            cmdCancel.Left = cmdInsertRule.Left

            Select Case mnVBAScriptType
                ' The market-state caption is longer, so Close and the text button move 25 pixels
                ' left and the button widens to 100 pixels. The other cases only change the
                ' caption, and an unlisted type keeps the designer text.
                Case enumVBAScriptType.enuNamedFormulaMarketState
                    cmdInsertText.Text = "Add MarketState"
                    cmdCancel.Left -= 25
                    cmdInsertText.Left -= 25
                    cmdInsertText.Width = 100
                Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                    cmdInsertText.Text = "Add Filter"
                Case enumVBAScriptType.enuNamedFormulaTradeRanking
                    cmdInsertText.Text = "Add Ranker"
                Case Else
            End Select

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

#End Region

#Region "Class Methods"
    ''' <summary>
    ''' Copies the Tags of the selected items in the active list into the caller's array, growing it
    ''' by one per item with ReDim Preserve. Example: three selected items give indexes 0 to 2. With
    ''' nothing selected, the array is not touched and keeps whatever the caller passed, including
    ''' Nothing.
    ''' </summary>
    Public Sub GetValues(ByRef aoNamedFormulas() As CNamedFormula)
        Dim sStackTrace As String = String.Empty

        Try
            For nIndex As Integer = 0 To ActiveListView.SelectedIndices.Count - 1
                ReDim Preserve aoNamedFormulas(nIndex)
                aoNamedFormulas(nIndex) = CType(ActiveListView.SelectedItems(nIndex).Tag, CNamedFormula)
            Next

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Sets up the form for one script type. bReset True gives this form its own new
    ''' CNamedFormulaMgr; False uses the shared GetInstance object. Either way, the manager is
    ''' initialised for nVBAScriptType before its matching collection is loaded into the two lists.
    ''' </summary>
    Public Sub Initialize(ByVal bReset As Boolean, ByVal nVBAScriptType As enumVBAScriptType, ByVal bIncludeFundamentalTab As Boolean)
        Dim oIni As OSUtility.CIni
        Dim sStackTrace As String = String.Empty

        Try
            ' Settings file under the user application path. It is used to restore the window and
            ' last tab, and is disposed at the end of the Try block.
            oIni = New OSUtility.CIni(UserAppPath & "\\OmniScanRT.otd", "INI")

            ' Applied first so that the fundamental page exists, or is gone, when the saved tab
            ' index is checked against the page count below.
            IncludeFundamentalTab = bIncludeFundamentalTab

            mnVBAScriptType = nVBAScriptType

            If bReset Then
                moNamedFormulaMgr = New CNamedFormulaMgr()

            Else
                moNamedFormulaMgr = CNamedFormulaMgr.GetInstance()

            End If

            moNamedFormulaMgr.Initialize(nVBAScriptType)

            ' Only one collection is loaded; an unlisted script type leaves both lists empty.
            Select Case mnVBAScriptType
                Case enumVBAScriptType.enuNamedFormulas
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaCollection)
                Case enumVBAScriptType.enuNamedFormulaMarketState
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaMarketStateCollection)
                Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeFilteringCollection)
                Case enumVBAScriptType.enuNamedFormulaTradeRanking
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeRankingCollection)
                Case Else
            End Select

            oIni.RestoreFormPosition(DirectCast(Me, Windows.Forms.Form), Me.Name, _
                Me.Location, Me.Size)

            ' Falls back to the technical tab when nothing is stored. Example: a stored 1 with the
            ' fundamental tab included gives two pages; 1 is less than 2, so fundamental is
            ' selected. With the tab excluded, the stored value is ignored and technical stays
            ' current.
            Dim nSelectedTab As Integer = oIni.LoadData(INI_SECTION, INI_SELECTEDTAB, TECHNICAL_TAB)

            If IncludeFundamentalTab AndAlso nSelectedTab < tabMain.TabPages.Count Then
                tabMain.SelectedIndex = nSelectedTab
            End If

            ' Preselecting the first rule raises the list's SelectedIndexChanged. mbLoadingRules
            ' is False by now, so the buttons and description are set up for that rule.
            If ActiveListView.Items.Count > 0 Then
                ActiveListView.Items.Item(0).Selected = True
            End If

            ActiveListView.Focus()

            oIni.Dispose()
            oIni = Nothing

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Appends each formula of the SortedList, in key order, to the technical or fundamental list
    ''' according to its IsTechnical flag. Neither list is cleared first; UpdateFundamentalFormulas
    ''' clears them before calling this. Each item keeps the formula object in Tag, which
    ''' SelectedRule, GetValues and the delete code read back.
    ''' </summary>
    Private Sub AddFromNamedFormulasColl(ByVal colNamedFormulas As SortedList)
        mbLoadingRules = True

        For nIndex As Integer = 0 To colNamedFormulas.Count - 1
            Dim colNamedFormula As CNamedFormula = CType(colNamedFormulas.GetByIndex(nIndex), CNamedFormula)

            Dim colListItems As ListViewItem

            If colNamedFormula.IsTechnical Then
                colListItems = lvTechnical.Items.Add(colNamedFormula.FormulaName)
            Else
                colListItems = lvFundamental.Items.Add(colNamedFormula.FormulaName)
            End If

            ' Subitems 1 to 3 hold display text, symbol and description; the Save handler later
            ' updates them by these same indexes.
            colListItems.SubItems.Add(colNamedFormula.FormulaDisplayText)
            colListItems.SubItems.Add(colNamedFormula.Symbol)
            colListItems.SubItems.Add(colNamedFormula.Description)
            colListItems.Tag = colNamedFormula
        Next

        mbLoadingRules = False

    End Sub

    ''' <summary>
    ''' Clears the active list's selection so a newly added or cloned item can become the only
    ''' selection, which SelectedRule needs.
    ''' </summary>
    Private Sub UnselectAllActiveListViewItems()
        For Each oItem As ListViewItem In ActiveListView.Items
            oItem.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Recomputes button states from the active list's selection. With exactly one item, edit and
    ''' rename follow IsEditable, duplicate follows IsClonable, and both insert buttons are enabled.
    ''' Delete is enabled when at least one selected rule is deletable. Example: three selected with
    ''' one deletable enables delete and disables the rest.
    ''' </summary>
    Private Sub SetButtonProperties()

        ' True for exactly one selected item, on either tab, whatever the variable name says.
        Dim bFundamentalSelected As Boolean = (ActiveListView.SelectedIndices.Count = 1)
        Dim bMultipleSelected As Boolean = (ActiveListView.SelectedIndices.Count > 1)
        Dim bEnabled As Boolean = False

        ' Returning here also keeps SelectedRule, which is Nothing without a selection, from being
        ' dereferenced below.
        If ActiveListView.SelectedIndices.Count = 0 Then
            cmdEdit.Enabled = False
            cmdClone.Enabled = False
            cmdRename.Enabled = False
            cmdInsertRule.Enabled = False
            cmdInsertText.Enabled = False
            cmdDelete.Enabled = False

            Exit Sub
        End If

        ' SelectedRule is only read when exactly one item is selected, because AndAlso stops at a
        ' False count check.
        cmdEdit.Enabled = bFundamentalSelected AndAlso SelectedRule.IsEditable
        cmdClone.Enabled = bFundamentalSelected AndAlso SelectedRule.IsClonable
        cmdRename.Enabled = bFundamentalSelected AndAlso SelectedRule.IsEditable
        cmdInsertRule.Enabled = bFundamentalSelected
        cmdInsertText.Enabled = bFundamentalSelected

        If bFundamentalSelected Or bMultipleSelected Then
            For nIndex As Integer = 0 To ActiveListView.SelectedIndices.Count - 1
                If DirectCast(ActiveListView.SelectedItems(nIndex).Tag, CNamedFormula).IsDeletable Then
                    bEnabled = True
                    Exit For
                End If
            Next
        End If


        cmdDelete.Enabled = bEnabled

    End Sub

    ''' <summary>
    ''' Shows the selected rule's description in lblDesc, a placeholder when the description is
    ''' empty, and clears the label when zero or several items are selected.
    ''' </summary>
    Private Sub SetDescription()
        Dim oSelectedRule As CNamedFormula

        oSelectedRule = SelectedRule

        If Not oSelectedRule Is Nothing Then
            If oSelectedRule.Description.Length > 0 Then
                lblDesc.Text = TL(SelectedRule.Description)
            Else
                lblDesc.Text = TL("No description available...")
            End If
        Else
            lblDesc.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Ends the dialog and hands the chosen rule to listeners through InsertButtonClick. In
    ''' text-only mode, with the insert-rule button hidden, the text button closes with DialogResult
    ''' OK and raises the event whatever the selection. Otherwise the event is raised only when
    ''' exactly one rule is selected. The form closes before the event is raised.
    ''' </summary>
    Private Sub OnInsertRule(ByVal bText As Boolean)
        Dim oSelectedRule As CNamedFormula

        oSelectedRule = SelectedRule

        If bText AndAlso Not cmdInsertRule.Visible Then
            Me.DialogResult = DialogResult.OK
            Me.Close()

            RaiseEvent InsertButtonClick(Me, New NamedFormulaEventArgs(oSelectedRule), bText)

        ElseIf Not oSelectedRule Is Nothing Then

            Me.Hide()
            Me.Close()

            RaiseEvent InsertButtonClick(Me, New NamedFormulaEventArgs(oSelectedRule), bText)


        End If
    End Sub

    ''' <summary>
    ''' Opens a new formula builder modally in Save As mode with empty text and description.
    ''' Confirming there goes to mfrmTechFormulaEditor_SaveAsButtonClick and then to the save
    ''' dialog. Any earlier builder reference is replaced.
    ''' </summary>
    Public Sub AddTechnicalRule()
        Dim sStackTrace As String = String.Empty

        Try
            mfrmTechFormulaEditor = New frmFormulaBuilder
            mfrmTechFormulaEditor.Initialize("Formula Builder", "", False)
            mfrmTechFormulaEditor.Description = ""
            mfrmTechFormulaEditor.ChangeToSaveUI("Save As...", "Select to save changes.")
            mfrmTechFormulaEditor.ShowSymbolButton = True
            mfrmTechFormulaEditor.ShowDialog()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Opens the builder modally on the single selected rule in Save mode, so confirming goes to
    ''' mfrmTechFormulaEditor_SaveButtonClick, which edits SelectedRule in place. Needs exactly one
    ''' selected item, because SelectedRule is dereferenced without a check. An existing builder is
    ''' reused and reinitialised with this rule's name, text, description and trimmed symbol.
    ''' </summary>
    Public Sub EditTechnicalRule()
        Dim sStackTrace As String = String.Empty

        Try
            If mfrmTechFormulaEditor Is Nothing Then
                mfrmTechFormulaEditor = New frmFormulaBuilder
            End If

            mfrmTechFormulaEditor.Initialize("Formula Builder - " + SelectedRule.FormulaName, SelectedRule.FormulaText, False)
            mfrmTechFormulaEditor.Description = SelectedRule.Description
            mfrmTechFormulaEditor.Text = "Formula Builder - " + SelectedRule.FormulaName
            'Managed tech uses Save button
            mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
            mfrmTechFormulaEditor.ShowSymbolButton = True
            mfrmTechFormulaEditor.Symbol = SelectedRule.Symbol.Trim()
            mfrmTechFormulaEditor.ShowDialog()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking goes through the same edit dispatch as the Edit button and menu item.
    ''' </summary>
    Private Sub lvTechnical_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles lvTechnical.DoubleClick
        Dim sStackTrace As String = String.Empty

        Try
            OnEditCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    Private Sub lvTechnical_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles lvTechnical.SelectedIndexChanged
        Dim sStackTrace As String = String.Empty

        Try
            ' Skips button and description updates while AddFromNamedFormulasColl is filling the
            ' lists.
            If mbLoadingRules Then Exit Sub

            SetButtonProperties()
            SetDescription()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Applies a builder edit to the rule that was selected when the builder opened. The manager is
    ''' updated first; only when that succeeds are the formula object, its list columns and the
    ''' description label updated. A compile follows, and choosing to keep editing after errors in
    ''' the rule returns without closing the builder.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs) _
            Handles mfrmTechFormulaEditor.SaveButtonClick
        Dim sStackTrace As String = String.Empty

        Try
            Dim oNamedFormula As CNamedFormula
            Dim sCompileErrors As String
            Dim sDeclareErrors As String

            oNamedFormula = SelectedRule

            ' Busy cursor for the edit and compile; Done is called before any message box and
            ' again at the end.
            goMouse.Busy()
            mfrmTechFormulaEditor.SkipMessageOnClose = True

            If moNamedFormulaMgr.EditNamedFormula(oNamedFormula, e.FormulaText, e.Symbol, e.Description, mnVBAScriptType) Then

                ' The manager has the new values; the object in the list item's Tag is updated
                ' with them too, so FormulaDisplayText and later reads agree.
                oNamedFormula.FormulaText = e.FormulaText
                oNamedFormula.Symbol = e.Symbol
                oNamedFormula.Description = e.Description

                ActiveListView.SelectedItems(0).SubItems(1).Text = oNamedFormula.FormulaDisplayText

                ActiveListView.SelectedItems(0).SubItems(2).Text = oNamedFormula.Symbol

                ActiveListView.SelectedItems(0).SubItems(3).Text = oNamedFormula.Description

                ActiveListView.SelectedItems(0).Tag = oNamedFormula

                lblDesc.Text = oNamedFormula.Description

                ' Compiled by name after the edit. Errors from outside this formula are wrapped
                ' with a header, as in the save dialog handler.
                If Not moNamedFormulaMgr.CompileNamedFormula(oNamedFormula.FormulaName, sDeclareErrors, sCompileErrors) Then
                    goMouse.Done()

                    sCompileErrors = IIf(sCompileErrors.Length > 0, _
                        "The following compile errors occured outside of the current" + ChrW(13) + ChrW(10) + _
                        "formula, but will need to be fixed to successfully compile:" + _
                        ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10) + sCompileErrors + ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10), "")

                    If sDeclareErrors.Length > 0 Then
                        If MessageBox.Show("The Criteria Rule had the following compile errors:" & vbNewLine & vbNewLine & sDeclareErrors & vbNewLine & vbNewLine & sCompileErrors & _
                            "Do you want to continue editing the current formula?", _
                            "Compile Error", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) = Windows.Forms.DialogResult.Yes Then

                            ' Leaving here skips Close, so the builder stays open with the user's
                            ' text for another try.
                            Exit Sub
                        End If
                    Else
                        MessageBox.Show(sCompileErrors, "Compile Errors", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    End If

                End If

            End If
            mfrmTechFormulaEditor.Close()
            goMouse.Done()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Turns the builder's text into an unnamed technical candidate and opens the save dialog
    ''' modally; the name is assigned and the rule stored in mfrmSaveToLibraryDlg_SaveButtonClick.
    ''' The dialog gets the manager's validation pattern, a default name built from NewCriteria, and
    ''' all existing names.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveAsButtonClick(ByVal sender As Object, ByVal e As FormulaBuilderEventArgs) _
            Handles mfrmTechFormulaEditor.SaveAsButtonClick
        Dim sStackTrace As String = String.Empty

        Try
            moNamedFormulaSaveCandidate = New CNamedFormula("", "", e.FormulaText, e.Description, e.Symbol)
            moNamedFormulaSaveCandidate.IsTechnical = True
            mfrmTechFormulaEditor.SkipMessageOnClose = True

            ' A new dialog is created for each save; WithEvents reconnects the SaveButtonClick
            ' handler to it.
            mfrmSaveToLibraryDlg = New frmSaveAs()

            mfrmSaveToLibraryDlg.AddValidationSettings(moNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")

            Dim sDefaultName As String = moNamedFormulaMgr.GetDefaultName("NewCriteria")
            mfrmSaveToLibraryDlg.Initialize(sDefaultName, moNamedFormulaMgr.GetAllNames())
            mfrmSaveToLibraryDlg.ShowDialog()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "Fundamental Implementation"

    ''' <summary>
    ''' Fundamental rules are created by the host that handles AddFundamentalClick; this form only
    ''' raises the event.
    ''' </summary>
    Public Sub AddFundamentalRule()

        Dim sStackTrace As String = String.Empty

        Try

            RaiseEvent AddFundamentalClick(Me, New EventArgs)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)

        End Try
    End Sub

    ''' <summary>
    ''' Asks the host to edit the selected rule by name. Needs exactly one selection, because
    ''' SelectedRule is dereferenced here.
    ''' </summary>
    Public Sub EditFundamentalRule()
        Dim sStackTrace As String = String.Empty

        Try
            RaiseEvent EditFundamentalClick(SelectedRule.FormulaName)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds both lists from the manager, then selects and scrolls to the fundamental item whose
    ''' name matches sSelectedRule. The match is case-sensitive and only the fundamental list is
    ''' searched, so an unknown name leaves nothing selected.
    ''' </summary>
    Public Sub UpdateFundamentalFormulas(ByVal sSelectedRule As String)
        Dim sStackTrace As String = String.Empty

        Try

            ' Holds off redrawing the fundamental list until EndUpdate while it is cleared and
            ' refilled.
            lvFundamental.BeginUpdate()

            lvFundamental.Items.Clear()
            lvTechnical.Items.Clear()

            Select Case mnVBAScriptType
                Case enumVBAScriptType.enuNamedFormulas
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaCollection)
                Case enumVBAScriptType.enuNamedFormulaMarketState
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaMarketStateCollection)
                Case enumVBAScriptType.enuNamedFormulaTradeFiltering
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeFilteringCollection)
                Case enumVBAScriptType.enuNamedFormulaTradeRanking
                    AddFromNamedFormulasColl(moNamedFormulaMgr.NamedFormulaTradeRankingCollection)
                Case Else
            End Select

            For Each oItem As ListViewItem In lvFundamental.Items()
                If String.Compare(oItem.Text, sSelectedRule) = 0 Then
                    oItem.Selected = True
                    oItem.EnsureVisible()
                End If
            Next

            lvFundamental.EndUpdate()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try
    End Sub

    Private Sub lvFundamental_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles lvFundamental.DoubleClick
        Dim sStackTrace As String = String.Empty

        Try
            OnEditCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    Private Sub lvFundamental_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles lvFundamental.SelectedIndexChanged
        Dim sStackTrace As String = String.Empty

        Try
            If mbLoadingRules Then Exit Sub

            SetButtonProperties()
            SetDescription()
        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Builds a save candidate from plain text, description and symbol, and opens the save dialog
    ''' the same way the technical Save As handler does. That includes setting IsTechnical and
    ''' SkipMessageOnClose on the builder, so mfrmTechFormulaEditor must already be assigned.
    ''' </summary>
    Private Sub FundamentalSaveAsButtonClick(ByVal sFormulaText As String, ByVal sDescription As String, ByVal sSymbol As String)
        moNamedFormulaSaveCandidate = New CNamedFormula("", "", sFormulaText, sDescription, sSymbol)
        moNamedFormulaSaveCandidate.IsTechnical = True
        mfrmTechFormulaEditor.SkipMessageOnClose = True

        mfrmSaveToLibraryDlg = New frmSaveAs()

        mfrmSaveToLibraryDlg.AddValidationSettings(moNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters or underscores.")

        Dim sDefaultName As String = moNamedFormulaMgr.GetDefaultName("NewCriteria")
        mfrmSaveToLibraryDlg.Initialize(sDefaultName, moNamedFormulaMgr.GetAllNames())
        mfrmSaveToLibraryDlg.ShowDialog()
    End Sub
#End Region

#Region "Form Object Events"

    ''' <summary>
    ''' Writes the window position and current tab index to the same file, section and key that
    ''' Initialize reads, so the next Initialize reopens on this tab.
    ''' </summary>
    Private Sub frmCriteriaRuleLibrary_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim sStackTrace As String = String.Empty

        Try
            Dim oIni As OSUtility.CIni
            oIni = New OSUtility.CIni(UserAppPath & "\\OmniScanRT.otd", "INI")


            oIni.SaveFormPosition(DirectCast(Me, Windows.Forms.Form), Me.Name)
            oIni.SaveData(INI_SECTION, INI_SELECTEDTAB, tabMain.SelectedIndex)
            oIni.Dispose()
            oIni = Nothing

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Insert-rule button: raises InsertButtonClick with bText False, and only when one rule is
    ''' selected.
    ''' </summary>
    Private Sub cmdInsertRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmdInsertRule.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnInsertRule(False)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub
    ''' <summary>
    ''' Text button: raises InsertButtonClick with bText True; OnInsertRule covers the text-only
    ''' mode.
    ''' </summary>
    Private Sub cmdInsertText_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
         Handles cmdInsertText.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnInsertRule(True)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a form shown with ShowDialog closes it, so no explicit Close is
    ''' needed.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sStackTrace As String = String.Empty

        Try

            Me.DialogResult = DialogResult.Cancel

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Because SelectedRule is Nothing for several selections as well as none, a tab showing a
    ''' multi-selection also gets its first item added to that selection.
    ''' </summary>
    Private Sub tabMain_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles tabMain.SelectedIndexChanged
        'select first item if no selected item
        Dim sStackTrace As String = String.Empty

        Try
            If SelectedRule Is Nothing Then
                If ActiveListView.Items.Count > 0 Then
                    ActiveListView.Items.Item(0).Selected = True
                End If
            End If

            ' Focus, buttons and description follow the tab change, so they reflect the list now
            ' shown rather than the previous one.
            ActiveListView.Focus()

            SetButtonProperties()

            SetDescription()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

#End Region

#Region "Criteria Rule Library Handlegs"
    ''' <summary>
    ''' The technical tab opens the formula builder, and the fundamental tab defers to the host; any
    ''' other index does nothing.
    ''' </summary>
    Private Sub OnAddCriteriaRule()
        Select Case tabMain.SelectedIndex()
            Case TECHNICAL_TAB
                AddTechnicalRule()

            Case FUNDAMENTAL_TAB
                AddFundamentalRule()

        End Select
    End Sub

    ''' <summary>
    ''' Dispatches the edit by tab when anything is selected. Both targets read SelectedRule, which
    ''' needs a single selection.
    ''' </summary>
    Private Sub OnEditCriteriaRule()
        If ActiveListView.SelectedItems.Count > 0 Then
            Select Case tabMain.SelectedIndex()
                Case TECHNICAL_TAB
                    EditTechnicalRule()
                Case FUNDAMENTAL_TAB
                    EditFundamentalRule()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Confirms once, with No as the default button. It then deletes each selected deletable rule
    ''' from the manager and removes its item only when the manager reports success. Protected rules
    ''' are collected by name and listed afterwards.
    ''' </summary>
    Private Sub OnDeleteCriteriaRule()
        Dim nIndex As Integer
        Dim oNamedFormula As CNamedFormula
        Dim sReadOnly As String = ""

        If ActiveListView.SelectedItems.Count > 0 Then
            If Windows.Forms.MessageBox.Show(TL("Are you sure you want to delete the selected Criteria Rules?"), _
                    Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2) <> Windows.Forms.DialogResult.Yes Then

                Exit Sub
            End If

            ' Walks the selection backwards because removing an item shrinks SelectedItems. With
            ' three selected it visits 2, 1 and 0, so each index still points at an item not yet
            ' visited.
            For nIndex = ActiveListView.SelectedItems.Count - 1 To 0 Step -1
                oNamedFormula = CType(ActiveListView.SelectedItems(nIndex).Tag, CNamedFormula)

                If oNamedFormula.IsDeletable Then

                    If moNamedFormulaMgr.DeleteNamedFormula(oNamedFormula.FormulaName) Then
                        ActiveListView.SelectedItems(nIndex).Remove()
                    End If
                Else
                    ' Each protected name is followed by a line break, so the warning lists one
                    ' name per line.
                    sReadOnly += oNamedFormula.FormulaName + ChrW(13) + ChrW(10)
                End If

            Next

            If sReadOnly.Length > 0 Then
                MessageBox.Show(TL("The following Criteria Rules are protected and are not able to be deleted:" & ChrW(13) + ChrW(10) + ChrW(13) + ChrW(10) + TL(sReadOnly)), Me.Text, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

            End If

        End If
    End Sub

    ''' <summary>
    ''' Turns on label editing only for this edit and starts it on the first selected item. The
    ''' AfterLabelEdit handlers turn it off again, so a click alone cannot start a rename.
    ''' </summary>
    Private Sub OnRenameCriteriaRule()
        If ActiveListView.SelectedItems.Count > 0 Then
            ActiveListView.LabelEdit = True
            ActiveListView.SelectedItems(0).BeginEdit()
        End If

    End Sub

    ''' <summary>
    ''' Asks the manager to clone the single selected rule for the current script type. The copy is
    ''' appended with its four columns to the active list, made the only selection, and put straight
    ''' into a rename. Nothing happens when no single rule is selected or the manager returns
    ''' Nothing.
    ''' </summary>
    Private Sub OnCloneCriteriaRule()
        Dim oNamedFormula As CNamedFormula
        Dim oCloned As CNamedFormula

        oNamedFormula = SelectedRule

        If Not oNamedFormula Is Nothing Then
            oCloned = moNamedFormulaMgr.CloneNamedFormula(oNamedFormula, mnVBAScriptType)

            If Not oCloned Is Nothing Then
                Dim colListItems As ListViewItem

                colListItems = ActiveListView.Items.Add(oCloned.FormulaName)
                colListItems.SubItems.Add(oCloned.FormulaDisplayText)
                colListItems.SubItems.Add(oCloned.Symbol)
                colListItems.SubItems.Add(oCloned.Description)
                colListItems.Tag = oCloned

                UnselectAllActiveListViewItems()

                colListItems.Selected = True

                OnRenameCriteriaRule()
            End If
        End If
    End Sub

    ''' <summary>
    ''' e.Label is Nothing when the user cancels the edit, and then nothing is saved. Otherwise a
    ''' False result from SaveRenamedRule cancels the edit, and the item shows its old text again.
    ''' </summary>
    Private Sub lvTechnical_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) _
            Handles lvTechnical.AfterLabelEdit
        Dim sStackTrace As String = String.Empty

        Try
            If Not e.Label Is Nothing Then
                e.CancelEdit = Not SaveRenamedRule(e.Label)
            End If
            lvTechnical.LabelEdit = False

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Same rename handling as the technical list, applied to fundamental items.
    ''' </summary>
    Private Sub lvFundamental_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) _
            Handles lvFundamental.AfterLabelEdit
        Dim sStackTrace As String = String.Empty

        Try
            If Not e.Label Is Nothing Then
                e.CancelEdit = Not SaveRenamedRule(e.Label)
            End If
            lvFundamental.LabelEdit = False

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Validates and applies a rename of the single selected rule, returning whether the new label
    ''' may stay. Checks run in order: same name, blank after trimming, name already known to the
    ''' manager, CIDE.IsDalrizaKeyword, then the manager rename. Each failing check after the first
    ''' shows a warning and returns False. Example: renaming to three spaces trims to length 0 and
    ''' returns False.
    ''' </summary>
    Private Function SaveRenamedRule(ByVal sNewName As String) As Boolean
        Dim oNamedFormula As CNamedFormula

        oNamedFormula = SelectedRule

        If Not oNamedFormula Is Nothing Then
            ' An unchanged name returns False without a message, so the edit is cancelled with the
            ' same text still shown.
            If sNewName = oNamedFormula.FormulaName Then
                Return False
            ElseIf sNewName.Trim().Length = 0 Then
                MessageBox.Show(TL("The new name must consist of one or more alphanumeric characters."), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf moNamedFormulaMgr.NameExists(sNewName) Then
                MessageBox.Show(TL(String.Format("The name '{0}' already exists.  The new name must be unique.", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf CIDE.IsDalrizaKeyword(sNewName) Then
                MessageBox.Show(TL(String.Format("The name '{0}' is a reserved keyword in OmniLanguage", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            ElseIf Not moNamedFormulaMgr.RenameNamedFormula(oNamedFormula.FormulaName, sNewName, mnVBAScriptType) Then
                MessageBox.Show(TL(String.Format("The Rename operation failed for unknown reasons.", sNewName)), TL("Criteria Rule Library"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            Else
                Return True
            End If
        Else
            Return False

        End If

    End Function

    ''' <summary>
    ''' New button: adds a rule for the current tab through OnAddCriteriaRule.
    ''' </summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnAddCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Edit button: same edit dispatch as double-click and the context menu.
    ''' </summary>
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnEditCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Delete button: confirms, then deletes deletable selected rules.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnDeleteCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Rename button: starts an in-place label edit of the first selected item.
    ''' </summary>
    Private Sub cmdRename_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRename.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnRenameCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Duplicate button: clones the single selected rule and starts renaming the copy.
    ''' </summary>
    Private Sub cmdClone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClone.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnCloneCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Copies the current button states onto the menu items as the menu opens, so the context menu
    ''' offers the same actions SetButtonProperties allowed for the buttons.
    ''' </summary>
    Private Sub mnuRuleContext_Popup(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles mnuRuleContext.Popup
        Dim sStackTrace As String = String.Empty

        Try
            mnuEditRule.Enabled = cmdEdit.Enabled
            mnuDeleteRule.Enabled = cmdDelete.Enabled
            mnuRenameRule.Enabled = cmdRename.Enabled
            mnuCloneRule.Enabled = cmdClone.Enabled

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Menu edit: same path as the Edit button.
    ''' </summary>
    Private Sub mnuEditRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditRule.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnEditCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Menu delete: same path as the Delete button.
    ''' </summary>
    Private Sub mnuDeleteRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDeleteRule.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnDeleteCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Menu rename: same path as the Rename button.
    ''' </summary>
    Private Sub mnuRenameRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRenameRule.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnRenameCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Menu duplicate: same path as the Duplicate button.
    ''' </summary>
    Private Sub mnuCloneRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCloneRule.Click
        Dim sStackTrace As String = String.Empty

        Try
            OnCloneCriteriaRule()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sStackTrace)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)

        End Try
    End Sub

    ''' <summary>
    ''' Overrides the base form's hook to set the captions, column headers and tooltips below
    ''' through TL. Only the first two lvFundamental headers are set here, matching the two columns
    ''' filled for fundamental items in the save dialog handler.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("Criteria Rule Library")
        Me.grpCriteriaRules.Text = TL("Saved Criteria Rules")
        Me.lblDescriptionTitle.Text = TL("Description:")
        Me.cmdAdd.Text = TL("&New")
        Me.cmdEdit.Text = TL("&Edit")
        Me.cmdDelete.Text = TL("&Delete")
        Me.cmdRename.Text = TL("&Rename")
        Me.cmdClone.Text = TL("Du&plicate")
        Me.cmdInsertRule.Text = TL("&Insert Rule")
        Me.cmdCancel.Text = TL("&Close")
        Me.tabTechnical.Text = TL("Technical Rules")
        Me.tabFundamental.Text = TL("Fundamental Rules")
        Me.lvTechnical.Columns(0).Text = TL("Criteria Name")
        Me.lvTechnical.Columns(1).Text = TL("Criteria Text")
        Me.lvTechnical.Columns(2).Text = TL("Symbol")
        Me.lvTechnical.Columns(3).Text = TL("Description")
        Me.lvFundamental.Columns(0).Text = TL("Criteria Name")
        Me.lvFundamental.Columns(1).Text = TL("Criteria Text")

        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdAdd, TL("Add a new Criteria to the Library."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdEdit, TL("Edit the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdDelete, TL("Delete the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdRename, TL("Rename the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdInsertRule, TL("Insert the selected Criteria."))
        Me.ttCriteriaRulelibrary.SetToolTip(Me.cmdCancel, TL("Close the Criteria Library form."))

    End Sub

#End Region

End Class
