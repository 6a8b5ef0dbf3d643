' Lets the user edit a fundamental range criteria rule, keeping a working copy that the range
' control and the description box change, and a last-applied copy used to roll listeners back.
' Edits reach the host through the UpdateCriteriaRule and UpdateDescription events. This happens
' at once when instant update is on, or otherwise on Apply, on OK and at the close prompt.
' SuspendUpdateEvent defers these updates and replays one when it is lifted. In named-rule mode
' the buttons switch to Save or Save As, and saving goes through the criteria library, with a Save
' As dialog whose SaveButtonClick arrives in SaveToLibrarySuccess. Initialize must run before the
' form is used, since it builds both rule copies and reads the stored settings that the Closing
' handler writes back.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports EldeLin.modGlobals
Imports EldeLin.modMain
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils
Imports EldeLin.modLocalize
Imports OSIndicators.modInstanceLib

Public Class frmFundamentalRuleEditor
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Section and key names in CysaTro.otd, read in Initialize and written in the Closing
    ''' handler; renaming them loses the saved settings.
    ''' </summary>
    Private Const INI_FUNDRULE_SECTION As String = "FundamentalRuleEditor"
    Private Const INI_INSTANTUPDATE As String = "InstantUpdate"
    Private Const INI_USINGPERCENT As String = "UsingPercent"

    ''' <summary>
    ''' Declared WithEvents so the dialog's SaveButtonClick reaches SaveToLibrarySuccess; it holds a
    ''' dialog only while a Save As dialog is open and is cleared after ShowDialog returns.
    ''' </summary>
    Private WithEvents mfrmSaveAsDlg As OSVBA.frmSaveAs

    ''' <summary>
    ''' Backing flag for IsDirty; that property's setter also enables or disables Apply, so set it
    ''' through the property to keep the button in step.
    ''' </summary>
    Private mbRuleDirty As Boolean
    ''' <summary>
    ''' Working copy that every edit goes into; it is what listeners receive on a normal update and
    ''' what gets stored in the library.
    ''' </summary>
    Private moCurrentCriteriaRule As CCriteriaRule
    ''' <summary>
    ''' Snapshot of the rule as last applied or saved; Cancel and the close prompt's No answer send
    ''' it back out to undo updates that listeners already received.
    ''' </summary>
    Private moAppliedCriteriaRule As CCriteriaRule

    ''' <summary>
    ''' While this is True, RaiseUpdateEvent only records in mbUpdateEventNeeded that an update is
    ''' owed; clearing it through SuspendUpdateEvent replays that update once.
    ''' </summary>
    Private mbSuspendUpdateEvent As Boolean
    Private mbUpdateEventNeeded As Boolean
    ''' <summary>
    ''' True while Initialize fills the form, so that putting the rule's description into the text
    ''' box there is not taken as a user edit.
    ''' </summary>
    Private mbLoadingCriteriaRule As Boolean

    Private mbIsDirty As Boolean
    ''' <summary>
    ''' Set once an UpdateCriteriaRule event has actually been raised; Cancel and the close prompt
    ''' send the applied snapshot back only when listeners may hold a newer rule.
    ''' </summary>
    Private mbEverUpdated As Boolean
    ''' <summary>
    ''' When True the Closing handler skips its save prompt; the closing buttons set it, and
    ''' Initialize sets it for named-rule mode.
    ''' </summary>
    Private mbClosingOnPurpose As Boolean

    ''' <summary>
    ''' Carries the rule that listeners should apply: normally the working copy, or the applied
    ''' snapshot when changes are rolled back.
    ''' </summary>
    Public Event UpdateCriteriaRule(ByRef oCriteriaRule As CCriteriaRule)
    Public Event UpdateDescription(ByRef oCriteriaRule As CCriteriaRule)
    Public Event SaveToLibraryClick(ByRef oCriteriaRule As CCriteriaRule)
    Public Event SavedRuleUpdated(ByRef oCriteriaRule As CCriteriaRule)
    Public Event NewRuleSaved(ByRef oCriteriaRule As CCriteriaRule)

    ''' <summary>
    ''' Builds fresh working and applied rules from the caller's rule rather than editing that
    ''' object, loads the stored settings and the range control, and switches to save buttons when
    ''' bAddEditNamedRule is True.
    ''' </summary>
    Public Sub Initialize(ByRef oCriteriaRule As CCriteriaRule, ByVal bAddEditNamedRule As Boolean)

        Dim sBuffer As String = String.Empty

        Try

            Dim iniAppSettings As New OSUtility.CIni(UserAppPath & "\" & "CysaTro.otd", "INI")

            Dim bUsingPercent As Boolean

            ' Raised before the description box is filled so txtDescription_TextChanged returns
            ' early instead of marking the rule edited.
            mbLoadingCriteriaRule = True
            mbClosingOnPurpose = False
            ' IsDirty starts True, which also enables Apply, so an untouched rule can be applied
            ' at once and closing it through the window still brings up the save prompt.
            Me.IsDirty = True

            ' Both stored settings fall back to True when the settings file has no value for them.
            ctlFundamentalRange.IsInstantRuleUpdateOn = iniAppSettings.LoadData(INI_FUNDRULE_SECTION, _
                                                                            INI_INSTANTUPDATE, True)
            bUsingPercent = iniAppSettings.LoadData(INI_FUNDRULE_SECTION, _
                                                                            INI_USINGPERCENT, True)
            iniAppSettings.RestoreFormPosition(Me, MyBase.Name, MyBase.Location, MyBase.Size)
            ' Disposed right after reading; the Closing handler opens its own instance to write
            ' the values back.
            iniAppSettings.Dispose()

            txtDescription.Text = oCriteriaRule.Description

            Me.CurrentCriteriaRule = New CCriteriaRule("")
            Me.AppliedCriteriaRule = New CCriteriaRule("")

            ' Both copies start out identical, so until an Apply or a save the rollback target is
            ' the rule the editor was opened with.
            oCriteriaRule.CopyTo(Me.CurrentCriteriaRule, True)
            oCriteriaRule.CopyTo(Me.AppliedCriteriaRule, True)

            Me.SetFormTitle()
            ctlFundamentalRange.Initialize()
            ' The percentage choice comes from the stored setting, not from the rule; UpdateRule
            ' later copies the control's choice back onto the working rule.
            ctlFundamentalRange.LoadCriteriaRule(Me.CurrentCriteriaRule, bUsingPercent)

            ' In named-rule mode every close counts as intended from the start, so Save and the
            ' window's close button skip the prompt. A rule that already has a name gets a plain
            ' Save, and an unnamed one gets Save As.
            mbClosingOnPurpose = bAddEditNamedRule
            If mbClosingOnPurpose Then
                Me.ChangeToSaveUI(Not Me.CurrentCriteriaRule.IsNamed)
            End If
            mbLoadingCriteriaRule = False

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, False)
        End Try

    End Sub

    ''' <summary>
    ''' Switches the form to named-rule mode: OK, Apply, Save To Library and the instant-update
    ''' option are hidden, and the save button becomes the Accept button so Enter saves. With
    ''' bUseSaveAs True its caption is Save As and a click opens the naming dialog.
    ''' </summary>
    Private Sub ChangeToSaveUI(ByVal bUseSaveAs As Boolean)

        cmdOK.Visible = False
        cmdApply.Visible = False
        cmdAddToLibrary.Visible = False
        ctlFundamentalRange.ShowInstantRuleUpdate = False

        cmdSaveNamedRule.Text = CStr(IIf(bUseSaveAs, TL("Save As..."), TL("Save")))
        cmdSaveNamedRule.Visible = True
        Me.AcceptButton = cmdSaveNamedRule

    End Sub

    Private Sub SetFormTitle()

        Dim sTitleSuffix As String

        ' For a rule named Growth the suffix is " - Growth" and is passed to TL as its %1
        ' argument; an unnamed rule gets an empty suffix, leaving the bare caption.
        sTitleSuffix = CStr(IIf(moCurrentCriteriaRule.IsNamed, " - " & moCurrentCriteriaRule.Name, ""))
        Me.Text = TL("Fundamental Criteria Editor%1", sTitleSuffix)

    End Sub

    ''' <summary>
    ''' Whichever rule is passed, the working copy's description is refreshed from the text box
    ''' first, so the description is current even when the applied snapshot is what gets sent.
    ''' </summary>
    Private Sub RaiseUpdateEvent(ByRef oCriteria As CCriteriaRule)
        goMouse.Busy()
        If Me.SuspendUpdateEvent Then
            mbUpdateEventNeeded = True
        Else
            mbUpdateEventNeeded = False
            Me.CurrentCriteriaRule.Description = txtDescription.Text
            RaiseEvent UpdateCriteriaRule(oCriteria)
            mbEverUpdated = True
        End If
        goMouse.Done()
    End Sub

    ''' <summary>
    ''' Copies the control's percentage choice onto the working rule, then hands the working rule to
    ''' UpdateRule_Range together with the control's rule type, field short and display names, and
    ''' lower and upper bounds.
    ''' </summary>
    Private Sub UpdateRule(ByVal oCriteria As CCriteriaRule)

        Me.CurrentCriteriaRule.IsUsingPercentage = ctlFundamentalRange.IsUsingPercentages

        oCriteria = goSymbolListManager.UpdateRule_Range(Me.CurrentCriteriaRule, _
                                                         ctlFundamentalRange.CriteriaRuleType, _
                                                         ctlFundamentalRange.FieldShortName, _
                                                         ctlFundamentalRange.FieldDisplayName, _
                                                         ctlFundamentalRange.LowerValue, _
                                                         ctlFundamentalRange.UpperValue)

    End Sub

    ''' <summary>
    ''' Every change marks the rule dirty, but only in instant mode is it sent out straight away;
    ''' otherwise it waits for Apply, OK or the close prompt.
    ''' </summary>
    Private Sub ctlFundamentalRange_CriteriaRuleChanged(ByVal sender As Object, _
                                                     ByVal e As System.EventArgs) _
                                       Handles ctlFundamentalRange.CriteriaRuleChanged

        Dim sBuffer As String = String.Empty

        Try

            Me.IsDirty = True
            If ctlFundamentalRange.IsInstantRuleUpdateOn Then
                UpdateRule(Me.CurrentCriteriaRule)
                RaiseUpdateEvent(Me.CurrentCriteriaRule)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try
    End Sub

    ''' <summary>
    ''' Save button for named-rule mode. A named rule is written back to the library under its own
    ''' name, SavedRuleUpdated is raised and the form closes with OK. An unnamed rule first needs a
    ''' name from the Save As dialog.
    ''' </summary>
    Private Sub cmdSaveNamedRule_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSaveNamedRule.Click

        Dim sBuffer As String = String.Empty
        Dim oLib As CCriteriaRuleLibrary

        Try

            Dim oFormula As OSVBA.CNamedFormulaMgr = OSVBA.CNamedFormulaMgr.GetInstance
            oLib = CCriteriaRuleLibrary.GetInstance
            Dim dlgSaveToLibrary As New frmSaveToLibrary

            ' Folds the control values and description into the working rule before either branch,
            ' so the library receives the current edits.
            UpdateRule(moCurrentCriteriaRule)
            Me.CurrentCriteriaRule.Description = txtDescription.Text

            If Me.CurrentCriteriaRule.IsNamed Then

                oLib.UpdateRule(Me.CurrentCriteriaRule.Name, Me.CurrentCriteriaRule)

                RaiseEvent SavedRuleUpdated(Me.CurrentCriteriaRule)

                Me.DialogResult = Windows.Forms.DialogResult.OK
                ' Close runs the Closing handler, which skips its prompt because Initialize
                ' already set mbClosingOnPurpose for this mode, and then stores the settings.
                Me.Close()

            Else

                ' The named formula manager supplies the default name, the names already taken and
                ' the validation pattern, so criteria names are checked against that same set.
                oFormula.Initialize(EldeLin.enumVBAScriptType.enuNamedFormulas)
                mfrmSaveAsDlg = New OSVBA.frmSaveAs
                mfrmSaveAsDlg.Initialize( _
                        oFormula.GetDefaultName("NewCriteria"), _
                        oFormula.GetAllNames())
                mfrmSaveAsDlg.AddValidationSettings( _
                        oFormula.ValidationPattern, _
                        "The new name must consist of one letter followed by alphanumeric characters or underscores.")
                ' Modal. If the user picks a name, SaveToLibrarySuccess runs during this call and
                ' closes both forms; the field is cleared only afterwards because that handler
                ' still uses it.
                mfrmSaveAsDlg.ShowDialog()
                mfrmSaveAsDlg.Dispose()
                mfrmSaveAsDlg = Nothing

            End If

            dlgSaveToLibrary.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub


    ''' <summary>
    ''' Sends the working rule out and only then copies it into the applied snapshot, so a later
    ''' Cancel rolls back to this point; clearing IsDirty also disables Apply until the next edit.
    ''' </summary>
    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click

        Dim sBuffer As String = String.Empty

        Try
            Me.CurrentCriteriaRule.Description = txtDescription.Text
            UpdateRule(Me.CurrentCriteriaRule)
            RaiseUpdateEvent(Me.CurrentCriteriaRule)
            Me.CurrentCriteriaRule.CopyTo(Me.AppliedCriteriaRule, True)
            Me.IsDirty = False
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sends the edits only if some are pending, since after an Apply there is nothing new; it then
    ''' marks the close as intended so no save prompt appears, and hides the form.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sBuffer As String = String.Empty

        Try
            If Me.IsDirty Then
                Me.CurrentCriteriaRule.Description = txtDescription.Text
                UpdateRule(Me.CurrentCriteriaRule)
                RaiseUpdateEvent(Me.CurrentCriteriaRule)
            End If
            mbClosingOnPurpose = True
            Me.Hide()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub

    ''' <summary>
    ''' If there are changes since the last Apply and listeners have already received an update, the
    ''' applied snapshot is resent. For example, moving a bound in instant mode and then cancelling
    ''' puts the earlier bounds back at the listeners. Setting DialogResult closes a modal form, and
    ''' mbClosingOnPurpose keeps the Closing handler from prompting.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sBuffer As String = String.Empty

        Try
            If Me.IsDirty AndAlso mbEverUpdated Then
                RaiseUpdateEvent(Me.AppliedCriteriaRule)
            End If
            mbClosingOnPurpose = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Save To Library in normal mode: folds the control values into the working rule and opens the
    ''' Save As dialog; storing, closing and the SaveToLibraryClick event all happen in
    ''' SaveToLibrarySuccess.
    ''' </summary>
    Private Sub cmdAddToLibrary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddToLibrary.Click


        Dim sBuffer As String = String.Empty
        Dim oFormula As OSVBA.CNamedFormulaMgr

        Try

            oFormula = OSVBA.CNamedFormulaMgr.GetInstance
            oFormula.Initialize(EldeLin.enumVBAScriptType.enuNamedFormulas)
            UpdateRule(moCurrentCriteriaRule)

            mfrmSaveAsDlg = New OSVBA.frmSaveAs
            mfrmSaveAsDlg.Initialize( _
                    oFormula.GetDefaultName("NewCriteria"), _
                    oFormula.GetAllNames())
            mfrmSaveAsDlg.AddValidationSettings( _
                    oFormula.ValidationPattern, _
                    "The new name must consist of one letter followed by alphanumeric characters or underscores.")
            mfrmSaveAsDlg.ShowDialog()
            mfrmSaveAsDlg.Dispose()
            mfrmSaveAsDlg = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub


    ''' <summary>
    ''' Runs when the Save As dialog confirms a name; bIsOverriding means the name is already taken
    ''' and needs the user's consent.
    ''' </summary>
    Private Sub SaveToLibrarySuccess(ByVal sSelectedName As String, ByVal bIsOverriding As Boolean) Handles mfrmSaveAsDlg.SaveButtonClick

        Dim sBuffer As String = String.Empty
        Dim oLib As CCriteriaRuleLibrary
        Dim oRule As CCriteriaRule
        Dim oFormula As OSVBA.CNamedFormulaMgr
        Dim oNamedFormula As OSVBA.CNamedFormula

        Try

            oLib = CCriteriaRuleLibrary.GetInstance
            oRule = oLib.GetRuleByName(sSelectedName)
            oFormula = OSVBA.CNamedFormulaMgr.GetInstance

            If bIsOverriding Then

                If MessageBox.Show(
                        TL(String.Format("The Criteria '{0}' already exists.", sSelectedName)) &
                        vbCrLf & TL("Do you want to replace the existing Criteria?"),
                        TL("Criteria Library"),
                        MessageBoxButtons.YesNo,
                        MessageBoxIcon.Warning) = DialogResult.No Then

                    ' Answering No returns focus to the still-open dialog and changes nothing, so
                    ' the user can pick another name.
                    mfrmSaveAsDlg.Focus()
                    Exit Sub
                End If
                Me.CurrentCriteriaRule.Name = sSelectedName
                ' An existing technical rule under that name is deleted, together with its formula
                ' text when a named formula exists, and then re-added as this rule. An existing
                ' non-technical rule is updated in place. A taken name with no library rule is
                ' simply added.
                If Not oRule Is Nothing Then
                    If oRule.IsTechnicalRule Then
                        oNamedFormula = oFormula.GetNamedFormula(sSelectedName)
                        If oNamedFormula Is Nothing Then
                            oLib.DeleteRule(sSelectedName)
                        Else
                            oLib.DeleteRule(sSelectedName, oNamedFormula.FormulaText)
                        End If
                        oLib.AddSavedRule(sSelectedName, Me.CurrentCriteriaRule)
                    Else
                        oLib.UpdateRule(sSelectedName, Me.CurrentCriteriaRule)
                    End If
                Else
                    oLib.AddSavedRule(sSelectedName, Me.CurrentCriteriaRule)
                End If
            Else
                Me.CurrentCriteriaRule.Name = sSelectedName
                oLib.AddSavedRule(sSelectedName, Me.CurrentCriteriaRule)
            End If
            ' With the rule stored, the title shows the new name, listeners are told, the snapshot
            ' and dirty flag are synced, and both forms close; mbClosingOnPurpose is set before
            ' Close so no prompt appears.
            Me.SetFormTitle()
            RaiseEvent SaveToLibraryClick(Me.CurrentCriteriaRule)
            Me.CurrentCriteriaRule.CopyTo(Me.AppliedCriteriaRule, True)
            Me.IsDirty = False
            mbClosingOnPurpose = True
            mfrmSaveAsDlg.Close()
            Me.Close()
            oLib = Nothing

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Ignores changes made while Initialize fills the box. Each user edit marks the rule dirty,
    ''' and in instant mode only the description is sent, through UpdateDescription, without running
    ''' UpdateRule.
    ''' </summary>
    Private Sub txtDescription_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDescription.TextChanged

        Dim sBuffer As String = String.Empty

        Try

            If mbLoadingCriteriaRule Then Exit Sub

            Me.IsDirty = True
            If ctlFundamentalRange.IsInstantRuleUpdateOn Then
                Me.CurrentCriteriaRule.Description = txtDescription.Text
                RaiseEvent UpdateDescription(Me.CurrentCriteriaRule)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try
    End Sub


    ''' <summary>
    ''' Asks whether to save only when no button started the close and changes are unapplied, for
    ''' example after an edit followed by the window's close button. DialogResult is set to Cancel
    ''' beforehand, so the caller sees Cancel whichever answer is given.
    ''' </summary>
    Private Sub frmFundamentalRuleEditor_Closing(ByVal sender As Object, _
                                ByVal e As System.ComponentModel.CancelEventArgs) _
                                    Handles MyBase.Closing

        Dim sBuffer As String = String.Empty

        Try

            'save INI data
            Dim iniAppSettings As New OSUtility.CIni(UserAppPath & "\" & "CysaTro.otd", "INI")
            Dim res As MsgBoxResult

            If Not mbClosingOnPurpose AndAlso Me.IsDirty Then

                Me.DialogResult = Windows.Forms.DialogResult.Cancel

                res = NSMsgBox("Would you like to save the changes made to the Criteria Rule?", _
                        MsgBoxStyle.OkCancel Or MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Question, _
                        Me.Text)

                Select Case res

                    ' Yes sends the working rule, No resends the applied snapshot if listeners saw
                    ' newer values, and Cancel keeps the form open; any other answer closes it
                    ' without an update.
                    Case MsgBoxResult.Yes
                        UpdateRule(Me.CurrentCriteriaRule)
                        RaiseUpdateEvent(Me.CurrentCriteriaRule)

                    Case MsgBoxResult.No
                        If mbEverUpdated Then
                            RaiseUpdateEvent(Me.AppliedCriteriaRule)
                        End If

                    Case MsgBoxResult.Cancel
                        e.Cancel = True

                End Select

            End If

            ' The settings are written only when the close goes ahead, and the next Initialize
            ' restores them together with the form position.
            If Not e.Cancel Then

                iniAppSettings.SaveData(INI_FUNDRULE_SECTION, _
                                        INI_INSTANTUPDATE, _
                                        ctlFundamentalRange.IsInstantRuleUpdateOn)
                iniAppSettings.SaveData(INI_FUNDRULE_SECTION, _
                                        INI_USINGPERCENT, _
                                        ctlFundamentalRange.IsUsingPercentages)
                iniAppSettings.SaveFormPosition(Me, MyBase.Name)
            End If

            iniAppSettings.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, True)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the Apply button's Enabled state equal to the dirty flag on every set.
    ''' </summary>
    Private Property IsDirty() As Boolean
        Get
            Return mbRuleDirty
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Enabled = bValue
            mbRuleDirty = bValue
        End Set
    End Property

    Private Property RequiresFullUpdate() As Boolean
        Get
            Return mbRuleDirty
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Enabled = bValue
            mbRuleDirty = bValue
        End Set
    End Property

    ''' <summary>
    ''' Lets the host read the working rule, for example from an UpdateCriteriaRule handler.
    ''' </summary>
    Public Property CurrentCriteriaRule() As CCriteriaRule
        Get
            Dim sBuffer As String = String.Empty
            Try
                Return moCurrentCriteriaRule
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, False)
            End Try
            Return Nothing
        End Get
        Set(ByVal value As CCriteriaRule)
            moCurrentCriteriaRule = value
        End Set
    End Property

    Private Property AppliedCriteriaRule() As CCriteriaRule
        Get
            Return moAppliedCriteriaRule
        End Get
        Set(ByVal value As CCriteriaRule)
            moAppliedCriteriaRule = value
        End Set
    End Property

    ''' <summary>
    ''' Setting True only stores the flag. If two control changes arrive while it is True, each one
    ''' just records that an update is owed; setting it back to False then runs UpdateRule and
    ''' raises one UpdateCriteriaRule event. Clearing it with nothing owed does nothing.
    ''' </summary>
    Public Property SuspendUpdateEvent() As Boolean
        Get
            Dim sBuffer As String = String.Empty
            Try
                Return mbSuspendUpdateEvent
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, False)
            End Try
            Return False
        End Get
        Set(ByVal bValue As Boolean)
            mbSuspendUpdateEvent = bValue
            If Not mbSuspendUpdateEvent AndAlso mbUpdateEventNeeded Then
                UpdateRule(Me.CurrentCriteriaRule)
                RaiseUpdateEvent(Me.CurrentCriteriaRule)
            End If
        End Set
    End Property


    ''' <summary>
    ''' Lets the host show or hide the button; in named-rule mode ChangeToSaveUI hides it, along
    ''' with Apply.
    ''' </summary>
    Public Property ShowSaveToLibraryButton() As Boolean
        Get
            Dim sBuffer As String = String.Empty
            Try
                Return cmdAddToLibrary.Visible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, False)
            End Try
            Return False
        End Get
        Set(ByVal bValue As Boolean)
            cmdAddToLibrary.Visible = bValue
        End Set
    End Property

    Public Property ShowApplyButton() As Boolean
        Get
            Dim sBuffer As String = String.Empty
            Try
                Return cmdApply.Visible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sBuffer)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sBuffer, False)
            End Try
            Return False
        End Get
        Set(ByVal bValue As Boolean)
            cmdApply.Visible = bValue
        End Set
    End Property
    ''' <summary>
    ''' Captions and tooltips go through TL; the save button's caption is set in ChangeToSaveUI
    ''' instead, because it depends on whether the rule is named.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        cmdApply.Text = TL("&Apply")
        cmdOK.Text = TL("&OK")
        cmdCancel.Text = TL("&Cancel")
        cmdAddToLibrary.Text = TL("&Save To Library")
        grpDescription.Text = TL("Description (Optional)")
        grpCriteriaRule.Text = TL("Define Criteria Rule")

        ToolTip1.SetToolTip(cmdOK, TL("Apply the changes and close."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made since last Apply."))
        ToolTip1.SetToolTip(cmdAddToLibrary, TL("Apply the changes and save to Criteria Library."))
        ToolTip1.SetToolTip(cmdApply, TL("Apply the changes."))

    End Sub

    Protected Overrides Sub InitializeNSComponents()
    End Sub

End Class
