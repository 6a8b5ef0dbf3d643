' Implements the rule-editing commands of the partial ctlLanraFen control: buttons and menu items
' that add, edit, delete and reorder criteria rules on the selected list, plus handlers for events
' raised by the fundamental and technical formula editors. The add commands create a rule through
' OnAddCriteriaRule, open the matching editor on the last rule in SelectedList.CriteriaRules, and
' afterwards drop the rule again if it is still blank. Editor handlers copy the event's formula,
' symbol, timeframe and session settings into a CCriteriaRule and report the change through
' CriteriaRuleUpdated. The save paths write the formula to the shared rule library or
' named-formula manager, compile it, and decide from the compile result whether the editor closes
' or stays open. Every handler uses the same exception filter, which logs native exception
' details.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports EldeLin.modReflection
Imports EldeLin.modLocalize
Imports OSUtility

Partial Public Class ctlLanraFen
    Inherits EldeLin.ctlVB6UserControlBase

    ''' <summary>
    ''' Holds the save-as dialog while mfrmTechFormulaEditor_SaveToLibraryClick runs; it is created
    ''' there, and on the normal path it is disposed and set back to Nothing there.
    ''' </summary>
    Private WithEvents mfrmSaveAsDlg As OSVBA.frmSaveAs

#Region " Button Handlers "

    ''' <summary>
    ''' Adds a technical formula rule, opens the formula editor on it, and removes the rule if the
    ''' user left it blank.
    ''' </summary>
    Private Sub cmdAddTechRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddTechRule.Click
        
        ' Filled by the Catch filter below with native exception details, so that LogError can
        ' append them to the managed stack trace.
        Dim sErrorDescription As String = String.Empty
    
        Try
            ' Rules belong to a list, so every later step needs SelectedList; without one the user
            ' is warned and nothing changes.
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            ' A False result means no rule was added, so there is nothing to edit.
            If OnAddCriteriaRule(enuCriteriaRuleType.enuTechnicalFormula) = False Then
                Exit Sub
            End If
            
            ' Assumes the rule just added is the last entry in CriteriaRules; the editor is opened
            ' on that entry.
            OnEditTechnicalRule(SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1))

            ' After the editor returns, a rule still marked blank is removed from the model
            ' collection and from the list view row at the first selected index, which keeps both
            ' in the same order.
            If Not SelectedRule Is Nothing Then
                If SelectedRule.IsBlankRule Then
                    SelectedList.CriteriaRules.Remove(SelectedRule)
                    
                    lvCriteriaRules.Items.RemoveAt(lvCriteriaRules.SelectedIndices(0))
                End If
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Same add, edit and blank-cleanup flow as the technical button, but it creates a fundamental
    ''' range rule and opens the fundamental editor.
    ''' </summary>
    Private Sub cmdAddFundRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddFundRule.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            If OnAddCriteriaRule(enuCriteriaRuleType.enuFundamentalRangeBoth) = False Then
                Exit Sub
            End If

            ' Relies on OnAddCriteriaRule having appended the new rule, so index Count - 1 is that
            ' rule.
            OnEditFundamentalRule(SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1))

            If Not SelectedRule Is Nothing Then
                If SelectedRule.IsBlankRule Then
                    SelectedList.CriteriaRules.Remove(SelectedRule)
                    
                    lvCriteriaRules.Items.RemoveAt(lvCriteriaRules.SelectedIndices(0))
                End If
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Same add, edit and blank-cleanup flow, applied to a pattern rule and its editor.
    ''' </summary>
    Private Sub cmdAddPatternCriteria_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddPatternCriteria.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            If OnAddCriteriaRule(enuCriteriaRuleType.enuPattern) = False Then
                Exit Sub
            End If

            OnEditPatternRule(SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1))

            If Not SelectedRule Is Nothing Then
                If SelectedRule.IsBlankRule Then
                    SelectedList.CriteriaRules.Remove(SelectedRule)
                    
                    lvCriteriaRules.Items.RemoveAt(lvCriteriaRules.SelectedIndices(0))
                End If
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Checks that a list is selected, then leaves the removal itself to OnDeleteCriteriaRule.
    ''' </summary>
    Private Sub cmdDeleteRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteRule.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If

            OnDeleteCriteriaRule()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Checks that a list is selected before OnMoveCriteriaRuleUp reorders its rules; the matching
    ''' menu item calls the same method without this check.
    ''' </summary>
    Private Sub cmdMoveCriteriaUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveCriteriaUp.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If
            
            OnMoveCriteriaRuleUp()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Counterpart of the move-up button: the same list check, then OnMoveCriteriaRuleDown.
    ''' </summary>
    Private Sub cmdMoveCriteriaDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMoveCriteriaDown.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If SelectedList Is Nothing Then
                Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
                Exit Sub
            End If
            
            OnMoveCriteriaRuleDown()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub


#End Region

#Region " Fundamental Criteria Rule Editor "

    ''' <summary>
    ''' Handles the fundamental editor's update event; the rule is passed ByRef by the event
    ''' signature and forwarded unchanged to CriteriaRuleUpdated.
    ''' </summary>
    Private Sub FundamentalRuleUpdated(ByRef oCriteriaRule As CCriteriaRule) Handles mfrmFundamentalEditor.UpdateCriteriaRule
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            Call CriteriaRuleUpdated(oCriteriaRule)

            ' Clears the editor's SuspendUpdateEvent flag only after CriteriaRuleUpdated has
            ' returned; if that call throws, the flag is left as it was.
            mfrmFundamentalEditor.SuspendUpdateEvent = False
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

#End Region

#Region " Formula Builder "
    
    ''' <summary>
    ''' Apply writes the editor's current values into the selected rule without closing the editor.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_ApplyButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.ApplyButtonClick
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            Dim oRule As CCriteriaRule
        
            ' Acts only when exactly one row is selected; with zero or several rows the click does
            ' nothing.
            If lvCriteriaRules.SelectedIndices.Count = 1 Then

                ' The list view row index is used directly as the CriteriaRules index, so the two
                ' must stay in the same order.
                oRule = SelectedList.CriteriaRules(lvCriteriaRules.SelectedIndices(0))

                ' A formula that is empty or only whitespace is rejected, and the rule keeps its
                ' previous text.
                If e.FormulaText.Trim.Length = 0 Then
                    Call NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."), MsgBoxStyle.Question + MsgBoxStyle.OkOnly, TL("OmniScan Criteria Rule Update"))
                    Exit Sub
                End If

                ' A rule without a type becomes a technical formula; any existing type is kept.
                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuNone Then oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula

                ' RuleText and SQLText both receive the raw formula text.
                oRule.RuleText = e.FormulaText
                oRule.SQLText = e.FormulaText
                oRule.Symbol = e.Symbol
                ' Builds a new CPeriod from the event's periodicity and compression instead of
                ' storing the event's timeframe object.
                oRule.Timeframe = New CPeriod(e.Timeframe.Periodicity, e.Timeframe.Compression)
                oRule.UseCurrentSessionOnly = e.UseCurrentSessionOnly
                oRule.TradingSession = e.TradingSession
                
                Call CriteriaRuleUpdated(oRule)

            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' OK writes the editor values into the selected rule, including the description, which Apply
    ''' leaves out, and then decides whether the editor closes.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_OKButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.OKButtonClick
        
        Dim sErrorDescription As String = String.Empty
        Dim oRule As CCriteriaRule
        Dim bShowTechniclRule As Boolean
    
        Try
            ' Unlike Apply, any selection count above zero is accepted, and only the first
            ' selected row is updated.
            If lvCriteriaRules.SelectedIndices.Count > 0 Then

                oRule = SelectedList.CriteriaRules(lvCriteriaRules.SelectedIndices(0))

                If e.FormulaText.Trim.Length = 0 Then
                    Call NSMsgBox(TL("The Technical Formula is empty.  The Criteria Rule could not be updated."), MsgBoxStyle.Question + MsgBoxStyle.OkOnly, TL("OmniScan Criteria Rule Update"))
                    Exit Sub
                End If

                If oRule.CriteriaRuleType = enuCriteriaRuleType.enuNone Then oRule.CriteriaRuleType = enuCriteriaRuleType.enuTechnicalFormula
                
                oRule.Description = e.Description
                oRule.Symbol = e.Symbol
                oRule.Timeframe = New CPeriod(e.Timeframe.Periodicity, e.Timeframe.Compression)
                oRule.UseCurrentSessionOnly = e.UseCurrentSessionOnly
                oRule.TradingSession = e.TradingSession
                oRule.RuleText = e.FormulaText
                oRule.SQLText = e.FormulaText
                ' The Boolean returned by CriteriaRuleUpdated is read as a compile failure: True
                ' triggers the prompt below.
                bShowTechniclRule = CriteriaRuleUpdated(oRule)
            End If
            ' With no row selected the flag stays False, so the editor simply closes.
            If bShowTechniclRule Then
                ' Answering Yes resets DialogResult to None; in WinForms this keeps a modally
                ' shown form open so the user can keep editing. No closes the editor with the
                ' failed rule as it is.
                If NSMsgBox("The current Criteria Rule failed to compile.  Would you like to make changes before closing the form?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "OmniScan Formula Builder") = vbYes Then
                    mfrmTechFormulaEditor.DialogResult = DialogResult.None
                Else
                    mfrmTechFormulaEditor.Close()
                End If
            Else
                mfrmTechFormulaEditor.Close()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' Cancel only closes the editor; the selected rule is not touched.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_CancelButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.CancelButtonClick
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            mfrmTechFormulaEditor.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' Saves the editor's formula as a named rule in the shared library, compiles it, and either
    ''' closes the editor or leaves it open in Save mode when the user wants to fix compile errors.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveToLibraryClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveToLibraryClick
        
        Dim sErrorDescription As String = String.Empty
        Dim oLibrary As RaltaTra.CCriteriaRuleLibrary
        Dim oNamedFormulaMgr As OSVBA.CNamedFormulaMgr
        Dim oCriteriaRule As RaltaTra.CCriteriaRule
        Dim oFrm As frmSaveToLibrary
        Dim oNewCriteriaRule As RaltaTra.CCriteriaRule
        Dim sErrors As String
        Dim sErrorMsg As String

        Try
            ' Both managers are obtained through GetInstance, so the library and named-formula
            ' state written here is the same state other code reads.
            oLibrary = RaltaTra.CCriteriaRuleLibrary.GetInstance
            oNamedFormulaMgr = OSVBA.CNamedFormulaMgr.GetInstance

            oFrm = New frmSaveToLibrary

            ' The new rule starts with the formula as both rule text and SQL text and is typed as
            ' a technical formula; symbol, description and timeframe come from the editor event.
            oNewCriteriaRule = New RaltaTra.CCriteriaRule(e.FormulaText, e.FormulaText, Editor.Enums.enuCriteriaRuleType.enuTechnicalFormula)
            oNewCriteriaRule.Description = e.Description
            oNewCriteriaRule.Symbol = e.Symbol
            oNewCriteriaRule.Timeframe = New OSUtility.CPeriod(e.Timeframe.Periodicity, e.Timeframe.Compression)

            mfrmSaveAsDlg = New OSVBA.frmSaveAs

            ' Suggests a default name derived from "NewCriteria" and passes every existing name,
            ' which lets the dialog report IsOverriding when the user picks a name that is already
            ' taken.
            Call mfrmSaveAsDlg.Initialize(oNamedFormulaMgr.GetDefaultName("NewCriteria"), oNamedFormulaMgr.GetAllNames)
            ' Names must match the manager's ValidationPattern; the text shown is the message the
            ' dialog displays on a mismatch.
            Call mfrmSaveAsDlg.AddValidationSettings(oNamedFormulaMgr.ValidationPattern, "The new name must consist of one letter followed by alphanumeric characters (no spaces).")

            ' Cancelling the dialog skips the save entirely and goes straight to disposing the
            ' dialog.
            If mfrmSaveAsDlg.ShowDialog = DialogResult.OK Then
                oNewCriteriaRule.Name = mfrmSaveAsDlg.SelectedName
                oNewCriteriaRule.RuleText = e.FormulaText
                
                oCriteriaRule = oLibrary.GetRuleByName(mfrmSaveAsDlg.SelectedName)
                ' Overwriting an existing name depends on the rule kind: a non-technical library
                ' rule is deleted and replaced, while a technical one keeps its library entry and
                ' only its named formula is edited with the new text and description.
                If mfrmSaveAsDlg.IsOverriding And Not oCriteriaRule Is Nothing Then
                    If Not oCriteriaRule.IsTechnicalRule Then
                        Call oLibrary.DeleteRule(mfrmSaveAsDlg.SelectedName)
                        Call oLibrary.AddSavedRule(mfrmSaveAsDlg.SelectedName, oNewCriteriaRule, e.FormulaText)
                    Else
                        Call oNamedFormulaMgr.EditNamedFormula(mfrmSaveAsDlg.SelectedName, e.FormulaText, String.Empty, e.Description, EldeLin.enumVBAScriptType.enuNamedFormulas)
                    End If

                Else
                    ' A new name, or an overwrite where no library rule exists under that name,
                    ' adds the rule as a new library entry.
                    Call oLibrary.AddSavedRule(mfrmSaveAsDlg.SelectedName, oNewCriteriaRule, e.FormulaText)
                End If
                ' Compilation runs after the rule is stored. sErrors holds errors in this formula
                ' and sErrorMsg holds errors elsewhere; for example, sErrors = "" and sErrorMsg
                ' non-empty shows only the information box and then saves and closes normally.
                If Not oNamedFormulaMgr.CompileNamedFormula(oNewCriteriaRule.Name, sErrors, sErrorMsg) Then
                    ' Wraps any outside errors in an explanatory header, or turns them into an
                    ' empty string so they add nothing to the prompt.
                    sErrorMsg = CStr(IIf(sErrorMsg.Length > 0, "The following compile errors occured outside of the current" & vbNewLine & "formula, but will need to be fixed to successfully compile:" & vbNewLine & vbNewLine & sErrorMsg & vbNewLine & vbNewLine, ""))
                    If sErrors.Length > 0 Then
                        ' The default button is No. Answering No does not remove the stored rule;
                        ' it leaves the editor open, titled with the new name, in Save mode with
                        ' the symbol button hidden, so later saves go through the Save handler.
                        If NSMsgBox("The Criteria Rule had the following compile errors:" & vbNewLine & vbNewLine & sErrors & vbNewLine & vbNewLine & sErrorMsg & "Do you want to save the Criteria Rule anyways?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Compile Error") = vbNo Then
                            mfrmSaveAsDlg.Close()
                            mfrmSaveAsDlg.Dispose()
                            mfrmTechFormulaEditor.Text = "Formula Builder - " & oNewCriteriaRule.Name
                            Call mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
                            mfrmTechFormulaEditor.ShowSymbolButton = False
                            ' Passes False as the second argument here, unlike the normal
                            ' completion path below, which uses the one-argument call.
                            CriteriaRuleUpdated(oNewCriteriaRule, False)
                            mfrmTechFormulaEditor.Focus()
                            Exit Sub
                        End If
                    Else
                        Call NSMsgBox(sErrorMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Compile Errors")
                    End If
                
                End If
                ' The flag is set and the editor hidden before CriteriaRuleUpdated runs, so the
                ' update happens while the editor is off screen; Close then ends it.
                mfrmTechFormulaEditor.SkipMessageOnClose = True
                mfrmTechFormulaEditor.Hide()
                CriteriaRuleUpdated(oNewCriteriaRule)
                mfrmTechFormulaEditor.Close()
            End If

            ' Reached after a successful save or after the dialog is cancelled; the field is
            ' cleared so a later save creates a new dialog.
            mfrmSaveAsDlg.Close()
            mfrmSaveAsDlg.Dispose()
            mfrmSaveAsDlg = Nothing
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
    End Sub
    
    ''' <summary>
    ''' Saves edits to the selected named rule through the named-formula manager, then compiles and
    ''' closes using the same prompt logic as the library save.
    ''' </summary>
    Private Sub mfrmTechFormulaEditor_SaveButtonClick(ByVal sender As Object, ByVal e As OSVBA.FormulaBuilderEventArgs) Handles mfrmTechFormulaEditor.SaveButtonClick
        
        Dim sErrorDescription As String = String.Empty
        Dim oLibrary As CCriteriaRuleLibrary
        Dim oNamedFormulaMgr As OSVBA.CNamedFormulaMgr
        Dim sErrors As String
        Dim sErrorMsg As String
        Dim oCriteriaRule As CCriteriaRule

        Try
            oLibrary = RaltaTra.CCriteriaRuleLibrary.GetInstance
            oNamedFormulaMgr = OSVBA.CNamedFormulaMgr.GetInstance
            
            oCriteriaRule = SelectedRule
            ' A missing or unnamed rule has no named formula to write, so the editor just closes
            ' without saving.
            If oCriteriaRule Is Nothing OrElse Not oCriteriaRule.IsNamed Then
                mfrmTechFormulaEditor.Close()
                Exit Sub
            End If
            ' Adds the formula if the manager has none under this name and edits it otherwise. A
            ' failed add only shows a message, and execution still continues to the compile step.
            If oNamedFormulaMgr.GetNamedFormula(oCriteriaRule.Name) Is Nothing Then
                If oNamedFormulaMgr.AddNamedFormula(oCriteriaRule.Name, e.FormulaText, e.Description, "", EldeLin.enumVBAScriptType.enuNamedFormulas) Then
                    Call oNamedFormulaMgr.GetNamedFormula(oCriteriaRule.Name)
                Else
                    Call NSMsgBox("Unable to save changes to the current Criteria Rule.", MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Criteria Library")
                End If
            Else
                Call oNamedFormulaMgr.EditNamedFormula(oCriteriaRule.Name, e.FormulaText, String.Empty, e.Description, EldeLin.enumVBAScriptType.enuNamedFormulas)
            End If
            ' The wait cursor covers compilation; each exit below that returns normally resets it
            ' to Default.
            Cursor.Current = Cursors.WaitCursor
            ' Same split as the library save: sErrors means errors in this formula, sErrorMsg
            ' means errors outside it.
            If Not oNamedFormulaMgr.CompileNamedFormula(oCriteriaRule.Name, sErrors, sErrorMsg) Then
                sErrorMsg = CStr(IIf(sErrorMsg.Length > 0, "The following compile errors occured outside of the current" & vbNewLine & "formula, but will need to be fixed to successfully compile:" & vbNewLine & vbNewLine & sErrorMsg & vbNewLine & vbNewLine, ""))
                If sErrors.Length > 0 Then
                    ' Answering No keeps the editor open in Save mode with the written formula,
                    ' and the rule is still passed to CriteriaRuleUpdated so the list reflects it.
                    If NSMsgBox("The Criteria Rule had the following compile errors:" & vbNewLine & vbNewLine & sErrors & vbNewLine & vbNewLine & sErrorMsg & "Do you want to save the Criteria Rule anyways?", MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Compile Error") = vbNo Then
                        mfrmTechFormulaEditor.SkipMessageOnClose = True
                        mfrmTechFormulaEditor.Text = "Formula Builder - " & oCriteriaRule.Name
                        Call mfrmTechFormulaEditor.ChangeToSaveUI("Save", "Select to save changes.")
                        CriteriaRuleUpdated(oCriteriaRule)
                        mfrmTechFormulaEditor.Focus()
                        Cursor.Current = Cursors.Default
                        Exit Sub
                    End If
                Else
                    Call NSMsgBox(sErrorMsg, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, "Compile Errors")
                End If
                
            End If
            ' Normal completion: the rule has been saved and any outside errors reported, so the
            ' editor is hidden, the rule is reported as updated, and the editor closes.
            mfrmTechFormulaEditor.SkipMessageOnClose = True
            mfrmTechFormulaEditor.Hide()
            CriteriaRuleUpdated(oCriteriaRule)
            mfrmTechFormulaEditor.Close()
            Cursor.Current = Cursors.Default
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
    End Sub

#End Region

#Region " Edit "
    ''' <summary>
    ''' Context-menu edit: unlike the buttons, a missing list or a selection other than exactly one
    ''' row exits silently.
    ''' </summary>
    Private Sub mnuEditCriteriaRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditCriteriaRule.Click

        Dim sErrorDescription As String = String.Empty
        
        Try
            Dim oCriteriaRule As CCriteriaRule
            
            If SelectedList Is Nothing Then
                Exit Sub
            End If

            If lvCriteriaRules.SelectedIndices.Count <> 1 Then
                Exit Sub
            End If
            
            oCriteriaRule = SelectedList.CriteriaRules(lvCriteriaRules.SelectedIndices(0))
            
            ' OnEditCriteriaRule receives the rule at the selected row and handles opening the
            ' editor for it.
            Call OnEditCriteriaRule(oCriteriaRule)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
    
    End Sub

    ''' <summary>
    ''' Menu delete skips the list check that the delete button performs and calls
    ''' OnDeleteCriteriaRule directly.
    ''' </summary>
    Private Sub mnuDeleteCriteriaRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDeleteCriteriaRule.Click

        Dim sErrorDescription As String = String.Empty
    
        Try
            OnDeleteCriteriaRule()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' Menu version of move up, with no list check before OnMoveCriteriaRuleUp.
    ''' </summary>
    Private Sub mnuMoveCriteriaRuleUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveCriteriaRuleUp.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            OnMoveCriteriaRuleUp()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' Menu add of a fundamental range rule; unlike the button, it has no list check and no
    ''' blank-rule removal after editing.
    ''' </summary>
    Private Sub mnuAddFundamentalRangeRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddFundamentalRangeRule.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If Not OnAddCriteriaRule(enuCriteriaRuleType.enuFundamentalRangeBoth) Then
                Exit Sub
            End If

            ' Opens the fundamental editor on the last rule in CriteriaRules, the same index
            ' assumption the add button makes.
            Call OnEditFundamentalRule(SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Menu add of a technical formula rule; it has no list check and no blank-rule removal after
    ''' the editor returns.
    ''' </summary>
    Private Sub mnuAddTechFormulaRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAddTechFormulaRule.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            If OnAddCriteriaRule(enuCriteriaRuleType.enuTechnicalFormula) = False Then Exit Sub
            OnEditTechnicalRule(SelectedList.CriteriaRules(SelectedList.CriteriaRules.Count - 1))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try
        
    End Sub

    ''' <summary>
    ''' Menu version of move down, calling OnMoveCriteriaRuleDown with no list check.
    ''' </summary>
    Private Sub mnuMoveCriteriaRuleDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMoveCriteriaRuleDown.Click
        
        Dim sErrorDescription As String = String.Empty
    
        Try
            OnMoveCriteriaRuleDown()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sErrorDescription)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sErrorDescription, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the criteria library for the selected list. There is no Try block here, so any
    ''' exception goes back to the caller.
    ''' </summary>
    Private Sub OpenCriteriaLibrary()

        ' Warns and returns when no list is selected, so moCriteriaLibrary is shown only with a
        ' list in place.
        If SelectedList Is Nothing Then
            Call NSMsgBox("You must have a List selected before performing this action.", MsgBoxStyle.Exclamation, "OmniScan")
            Exit Sub
        End If

        Call moCriteriaLibrary.ShowCriteriaLibrary
    
    End Sub

#End Region

End Class
