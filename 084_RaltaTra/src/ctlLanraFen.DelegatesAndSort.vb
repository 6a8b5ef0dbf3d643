' Sort-criteria handling and event delegates for the list-manager user control. The editor text
' box is created lazily, sized from a hidden label, and re-fitted whenever that label resizes.
' Edits to sort order, top-member count or the criteria text are written into SelectedList and
' then pushed through goSymbolListManager to rebuild the list's script. Apply runs
' SortCriteriaRuleUpdated, which analyzes the list, refreshes counts and raises ListRecalculated.
' Whether the script is rebuilt before or after analysis depends on the global gbServerScans flag.
Option Strict Off
Option Explicit On

Imports Editor
Imports OSUtility
Imports RaltaTra.Trading.OSTrading
Imports System.Drawing.Text
Imports oomodTreeView = RaltaTra.modTreeView
Imports EldeLin.Mediator
Imports RaltaTra.Common_A
Imports EldeLin
Imports EldeLin.Logging
Imports EldeLin.Math
Imports EldeLin.Tree
Imports EldeLin.String
Imports EldeLin.Common


Partial Public Class ctlLanraFen

    Inherits ctlVB6UserControlBase

    ''' <summary>
    ''' Event signatures the control raises to its host; most carry only the string ID of the
    ''' affected list or folder.
    ''' </summary>
    Public Delegate Sub BeforeAddListEventHandler()
    Public Delegate Sub BeforeDeleteListEventHandler()
    Public Delegate Sub CopySymbolsToListEventHandler(ByVal sSourceListID As String, ByVal sDestListID As String)
    Public Delegate Sub EditListEventHandler(ByVal sListID As String)
    Public Delegate Sub FolderAddedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub FolderDeletedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub FolderRenamedEventHandler(ByVal sFolderID As String)
    Public Delegate Sub ListAddedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListCheckStateChangedEventHandler(ByVal sListID As String, ByVal bChecked As Boolean)
    Public Delegate Sub ListDeletedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListRecalculatedEventHandler(ByVal sListID As String)
    ''' <summary>
    ''' bErrors is ByRef so a handler can report back whether recompiling the list produced errors.
    ''' </summary>
    Public Delegate Sub ListRecompileEventHandler(ByVal sListID As String, ByRef bErrors As Boolean)
    Public Delegate Sub ListRenamedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListSelectedEventHandler(ByVal sListID As String)
    Public Delegate Sub ListUpdateFrequencyChangedEventHandler(ByVal sListID As String)
    ''' <summary>
    ''' nResult is ByRef so the host shows the message and hands the chosen button back to the
    ''' control.
    ''' </summary>
    Public Delegate Sub MessageBoxEventHandler(ByVal sMessage As String, ByVal nButtons As Integer, ByVal sTitle As String, ByRef nResult As Integer)
    Public Delegate Sub ReOpenDatabaseObjectsEventHandler()
    Public Delegate Sub ReleaseDatabaseObjectsEventHandler()
    Public Delegate Sub RestoreListsEventHandler()
    Public Delegate Sub StaticSymbolAddedEventHandler(ByVal sListID As String, ByVal sStaticSymbol As String)
    Public Delegate Sub StaticSymbolDeletedEventHandler(ByVal sListID As String, ByVal sStaticSymbol As String)
    Public Delegate Sub UpdateSymbolCountEventHandler(ByVal sListID As String)

    ''' <summary>
    ''' Writes a criteria rule into SelectedList, re-analyzes the list and, for a non-blank rule,
    ''' refreshes counts and raises ListRecalculated. A blank rule clears the list's criteria and
    ''' returns False after analysis, skipping the refresh and the event.
    ''' </summary>
    Private Function SortCriteriaRuleUpdated(ByVal oCriteriaRule As CCriteriaRule, ByVal bDisplayErrors As Boolean) As Boolean

        Dim sAnalysisErrors As String = ""
        ' Receives the last ByRef argument of AnalyzeList; the function returns this flag, not
        ' AnalyzeList's own result.
        Dim SortCriteriaRuleUpdated_ruleUpdated As Boolean
        goMouse.Busy()
        Cursor.Current = Cursors.WaitCursor

        If (Not oCriteriaRule.IsBlankRule) Then
            oCriteriaRule.CopyTo(SelectedList.SortCriteria, True)

            ' Named rules show their name in the editor; unnamed ones show their formula display
            ' text.
            If oCriteriaRule.IsNamed Then
                txtSortCriteria.Text = oCriteriaRule.Name
            Else
                txtSortCriteria.Text = oCriteriaRule.RuleDisplayText
            End If
        Else
            SelectedList.SortCriteria = Nothing
        End If

        ' With server scans the script is rebuilt before analysis; otherwise it is rebuilt after,
        ' and only for a non-blank rule.
        If gbServerScans Then
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
            goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
        End If

        If goSymbolListManager.AnalyzeList(SelectedList, True, True, sAnalysisErrors, -1, True, False, SortCriteriaRuleUpdated_ruleUpdated) = False Then
            ' Errors gathered into sAnalysisErrors are shown only when the caller asks for them.
            If bDisplayErrors Then DisplayCompileErrors(sAnalysisErrors)
        End If

        ' Busy state is cleared here too, because this early return skips the cleanup at the end.
        If oCriteriaRule.IsBlankRule Then
            goMouse.Done()
            Cursor.Current = Cursors.Default
            Return False
        End If

        If Not gbServerScans Then
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
            goSymbolListManager.LoadOmniScript(SelectedList.Script, SelectedList, False)
        End If
        ctlNSTreeview.RefreshSymbolCount(False)
        ' The Or keeps the flag True once any user list has changed; editing a non-user list never
        ' resets it.
        mbUserListsChanged = (mbUserListsChanged Or SelectedList.IsUserList)

        RaiseEvent ListRecalculated(SelectedList.ListID)

        Cursor.Current = Cursors.Default
        goMouse.Done()

        Return SortCriteriaRuleUpdated_ruleUpdated

    End Function
#Region "Sort Criteria"

    ''' <summary>
    ''' Creates the sort-criteria editor only on first call, so repeated calls do not stack editors
    ''' in grpSortValue.
    ''' </summary>
    Private Sub AddEditorControl()

        If txtSortCriteria Is Nothing Then
            txtSortCriteria = New Editor.TextEditorControl(True, modAppUtils.AppPath, msLanguageDll, True, True)
            grpSortValue.Controls.Add(txtSortCriteria)
            InitializeEditorControl(txtSortCriteria, lblEditorSize)
            txtSortCriteria.Show()
        End If

    End Sub

    ''' <summary>
    ''' Applies the fixed editor setup: anchored on all sides, no icon bar or line numbers, vertical
    ''' ruler shown, code completion enabled. The catch only runs when FilterNativeException accepts
    ''' the exception; the native detail it fills into sNatExceptionInfo is appended to the log.
    ''' </summary>
    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, ByRef lblSizeGuide As Label)

        Dim sNatExceptionInfo As String = String.Empty

        Try

            With txtIDEControl
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .AllowDrop = True
                .BorderStyle = BorderStyle.FixedSingle
                .IsIconBarVisible = False
                ' Places the editor over the label's bounds before the scroll margin is computed
                ' from its width and height.
                Call ResizeEditorControl(txtIDEControl, lblSizeGuide)
                .ShowVRuler = False
                .TabStop = False
                .TextEditorProperties.VerticalRulerRow = 599
                .ShowHRuler = False
                ' This later assignment overrides the False set a few lines above, so the vertical
                ' ruler ends up visible.
                .ShowVRuler = True
                .Intellisense() 'Adds event handlers for code completion.
                .ShowLineNumbers = False
                .AutoScrollMargin = New Size(0, 0)
                ' Under Option Strict Off the halves are Doubles implicitly converted to Integer
                ' with banker's rounding, e.g. a width of 301 gives 150.5, which becomes 150.
                .SetAutoScrollMargin(.Width / 2, .Height / 2) 'Fixes the scrollbar issues.
            End With
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, False)
        End Try

    End Sub
    ''' <summary>
    ''' Copies the label's location and size onto the editor, so the label acts as an invisible
    ''' layout placeholder.
    ''' </summary>
    Public Sub ResizeEditorControl(ByRef txtIDEControl As TextEditorControl, ByRef lblSizeGuide As Label)

        Dim sNatExceptionInfo As String = String.Empty

        Try
            ' The label can resize before AddEditorControl has created txtSortCriteria, so a
            ' Nothing editor is ignored.
            If txtIDEControl Is Nothing Then
                Exit Sub
            End If

            With txtIDEControl
                .Location = lblSizeGuide.Location
                .Size = lblSizeGuide.Size
            End With
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, False)
        End Try

    End Sub
    Private Sub lblEditorSize_Resize(sender As Object, e As EventArgs) Handles lblEditorSize.Resize

        Dim sNatExceptionInfo As String = String.Empty

        Try
            Call ResizeEditorControl(txtSortCriteria, lblEditorSize)
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' SelectedIndex 0 maps to "ASC"; any other index, including -1 with nothing selected, maps to
    ''' "DESC".
    ''' </summary>
    Private Sub cmbSortOrder_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbSortOrder.SelectedIndexChanged

        Dim sNatExceptionInfo As String = String.Empty

        Try
            If SelectedList Is Nothing Then Exit Sub
            SelectedList.SortOrder = (TIIf(cmbSortOrder.SelectedIndex = 0, "ASC", "DESC"))
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
            ' In server-scan mode ListRecalculated is not raised after a sort-order change.
            If Not gbServerScans Then
                RaiseEvent ListRecalculated(SelectedList.ListID)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, True)
        End Try
    End Sub

    Private Sub numTopMembers_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles numTopMembers.ValueChanged

        Dim sNatExceptionInfo As String = String.Empty

        Try
            If SelectedList Is Nothing Then Exit Sub
            ' NumericUpDown.Value is Decimal; CInt rounds any fraction to the nearest integer,
            ' with halves going to the even value.
            SelectedList.TopSymbolsCount = CInt(numTopMembers.Value)
            goSymbolListManager.UpdateOmniScript(SelectedList, False)
            If Not gbServerScans Then
                RaiseEvent ListRecalculated(SelectedList.ListID)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the selected list's sort settings from the editor, combo and numeric box, then runs
    ''' SortCriteriaRuleUpdated with error display on. Static lists are left untouched.
    ''' </summary>
    Private Sub cmdApplySort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdApplySort.Click

        Dim sNatExceptionInfo As String = String.Empty
        Dim objSymbolList As CSymbolList
        Dim sFundamentalField As String
        Dim sFundamentalLabel As String

        Try
            objSymbolList = SelectedList
            If objSymbolList Is Nothing OrElse objSymbolList.IsStatic Then Exit Sub
            ' Text recognised as a fundamental field goes through AddFundamentalSortCriteria;
            ' anything else is stored as a technical-formula rule with an empty second argument.
            If IsFundamentalField(txtSortCriteria.Text, sFundamentalField, sFundamentalLabel) Then
                Call AddFundamentalSortCriteria(sFundamentalField, sFundamentalLabel)
            Else
                objSymbolList.SortCriteria = New CCriteriaRule(txtSortCriteria.Text, "", enuCriteriaRuleType.enuTechnicalFormula)
            End If
            objSymbolList.SortOrder = (TIIf(cmbSortOrder.SelectedIndex = 0, "ASC", "DESC"))
            objSymbolList.TopSymbolsCount = CInt(numTopMembers.Value)
            goSymbolListManager.UpdateOmniScript(objSymbolList, False)
            ' A True result from SortCriteriaRuleUpdated, the flag returned by AnalyzeList,
            ' triggers the compile-failure message.
            If SortCriteriaRuleUpdated(objSymbolList.SortCriteria, True) = True Then
                NSMsgBox("The sort criteria failed to compile.", MsgBoxStyle.Exclamation, "OmniScan Formula Builder")
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNatExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNatExceptionInfo, True)
        End Try
    End Sub

#End Region

End Class
