' Hosts a script editor window: a tree of project folders and script files, a code editor, a
' toolbox of insertable building blocks, and tabs for build, debug and runtime-error output.
' SetFiles fills the tree from the folders under UserAppPath\VBA and from a list of script paths,
' and records each file name's full path in moFilePathTable. Selecting a node runs SaveCode on the
' open file and then DisplaySelection to load the new one, with msFileName and msCode holding the
' open file and its last saved text. The new-file, delete and compile handlers call SaveCode
' before they change the selection or raise Compile. Compiling happens outside the form: it raises
' Compile and reads back an error string. Layout, toolbox options and tree state are kept in a
' settings file through CIni.
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class frmIDE
    Implements IDockable

    ''' <summary>
    ''' InitializeComponent builds the designer controls. The code editor is not one of them: it
    ''' exists only after InitializeEditorControl runs, so moTextEditorControl is Nothing until
    ''' then.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Cap on appended debug messages between resets. ShowDebugMessage appends one extra notice
    ''' when the counter reaches this value and drops everything after it.
    ''' </summary>
    Const MAXLINESDEBUG As Integer = 100
    ''' <summary>
    ''' Same cap for the runtime-error tab, enforced by ShowRuntimeMessage. With 100, a reset plus
    ''' 99 appends fills the tab, and the next append adds only the overflow notice.
    ''' </summary>
    Const MAXLINESRUNTIME As Integer = 100

    ''' <summary>
    ''' The editor hosted in pnlTopFill. It is Friend so other code can reach it directly, and
    ''' GetEditor exposes it publicly. Most handlers here dereference it without a null check, so
    ''' InitializeEditorControl must run before the form is used.
    ''' </summary>
    Friend moTextEditorControl As Editor.TextEditorControl
    ''' <summary>
    ''' Passed as the first constructor argument of the editor in InitializeEditorControl, so it
    ''' must hold its final value before that call.
    ''' </summary>
    Private mbADVANCDEDMODE As Boolean
    ''' <summary>
    ''' SortedList keyed by bare file name, so a file name can map to only one path across all
    ''' projects. SetFiles keeps the first path seen for a duplicate name, and CreateNewFile refuses
    ''' names already present. ProcessErrorLine relies on this table to turn a file name in an error
    ''' message back into a full path.
    ''' </summary>
    Private moFilePathTable As New SortedList   ' full path is the value, and file name is the key
    ''' <summary>
    ''' Text of the tree node last shown by DisplaySelection, or "" for none.
    ''' SaveTreeViewNodesExpandedAndSelected writes it to settings, and
    ''' SetTreeViewNodesExpandedAndSelected reads it back to reselect by text.
    ''' </summary>
    Private msSelectedNode As String
    ''' <summary>
    ''' SaveCode, DeleteVBAFile and Save As set this flag. SetFiles and a completed SaveAndCompile
    ''' clear it.
    ''' </summary>
    Private mbDirty As Boolean                  ' code in the editor has been modified and compiled
    ''' <summary>
    ''' An empty string means no editable file is open. The menu popups and OnKeyDown test its
    ''' length to decide whether file commands are allowed, and SaveCode writes nothing unless it is
    ''' non-empty or the save is forced.
    ''' </summary>
    Private msFileName As String = ""           ' name of the .vba file currently in the editor
    ''' <summary>
    ''' Baseline for change detection. SaveCode writes only when the editor text differs from this
    ''' value, and LoadCode and SaveCode reset it. Save As restores the editor to it so that the old
    ''' file is left unchanged.
    ''' </summary>
    Private msCode As String                        ' code in the editor, so user can cancel changes
    ''' <summary>
    ''' Built by a non-append call to ShowDebugMessage and extended by later append calls. Append
    ''' calls therefore expect an earlier reset call to have created it.
    ''' </summary>
    Private msDebugMsg As System.Text.StringBuilder

#Region "+ Initialization "

    ''' <summary>
    ''' Creates the editor and docks it inside pnlTopFill with a 4-pixel margin on every side. For
    ''' example, a 400x300 panel gives an editor at (4,4) sized 392x292. The four-way anchor keeps
    ''' that margin as the panel resizes. SuspendLayout and ResumeLayout bracket the property
    ''' changes so layout runs once at the end.
    ''' </summary>
    Sub InitializeEditorControl()
        Dim sNativeStack As String = String.Empty
        ' Every guarded block in this form uses the same pattern. The When filter runs
        ' FilterNativeException before the stack unwinds, while Marshal.GetExceptionPointers still
        ' describes the active exception. Only exceptions the filter accepts are caught and passed
        ' to LogError, with the native stack text it fills in added to the managed trace.
        Try
            ' The editor is constructed with the advanced-mode flag, the application path and the
            ' language resource path. Construction has to come first because every following line
            ' configures this instance.
            moTextEditorControl = New Editor.TextEditorControl(mbADVANCDEDMODE, AppPath, msLanguageDll, True, True)

            moTextEditorControl.SuspendLayout()

            moTextEditorControl.Name = "TextEditorControl"

            ' The editor is added to the panel before it is positioned, so that its size can be
            ' computed from the panel's current client dimensions.
            Me.pnlTopFill.Controls.Add(moTextEditorControl)
            moTextEditorControl.Location = New System.Drawing.Point(4, 4)
            moTextEditorControl.Size = New System.Drawing.Size(pnlTopFill.Width - 8, pnlTopFill.Height - 8)
            moTextEditorControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                         Or System.Windows.Forms.AnchorStyles.Left) _
                                         Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            moTextEditorControl.IsIconBarVisible = False
            moTextEditorControl.ShowVRuler = True
            moTextEditorControl.TabStop = False
            moTextEditorControl.TextEditorProperties.VerticalRulerRow = 599
            moTextEditorControl.ShowLineNumbers = True

            ' Ends the batched layout started by SuspendLayout. The editor is then shown already
            ' configured, with the line numbers on, the icon bar hidden and tab stop off.
            moTextEditorControl.ResumeLayout()
            moTextEditorControl.Show()


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
        End Try
    End Sub

#End Region

#Region "+ Events "

    ''' <summary>
    ''' Raised to ask the host to compile. sErrors is ByRef, so a handler can return error text
    ''' through it, and SaveAndCompile treats an empty string afterwards as success. If no handler
    ''' is attached, sErrors stays as passed in.
    ''' </summary>
    Public Event Compile(ByVal sender As Object, ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bForce As Boolean, ByRef sErrors As String)
    ''' <summary>
    ''' Raised by DeleteVBAFile with the full path of the script just removed from the tree, after
    ''' the editor has been cleared.
    ''' </summary>
    Public Event Delete(ByVal sFileName As String)

#End Region

#Region "+ Properties "

    ''' <summary>
    ''' Gives outside code the editor instance. If the catch path runs, the getter ends without a
    ''' Return and yields Nothing.
    ''' </summary>
    Public ReadOnly Property GetEditor() As Editor.TextEditorControl
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return moTextEditorControl
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

#End Region

#Region "+ Control Events "

    ''' <summary>
    ''' OK stores the window layout and toolbox settings, saves any unsaved edit under a busy
    ''' cursor, and hides the form instead of closing it. It does not compile. The inner Finally
    ''' makes sure goMouse.Done runs even if SaveCode throws.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeStack As String = String.Empty

        Try
            SaveUI()

            goMouse.Busy()
            Try
                SaveCode(False)
            Finally
                goMouse.Done()
            End Try

            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Cancels the close so the form instance survives and is only hidden, after the same save of
    ''' layout and code that OK performs.
    ''' </summary>
    Private Sub frmIDE_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim sNativeStack As String = String.Empty


        Try
            ' Setting Cancel before the work means the close stays cancelled even if a later step
            ' throws into the catch block.
            e.Cancel = True

            SaveUI()

            goMouse.Busy()
            Try
                SaveCode(False)
            Finally
                goMouse.Done()
            End Try

            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the menu shortcuts that OnKeyDown later compares against, and hides both
    ''' new-measurement commands. The bAuthorizedPro argument is not read here.
    ''' </summary>
    Private Sub InitShortcutMenus(ByVal bAuthorizedPro As Boolean)
        ' File 
        mnuFilePrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP

        mnuFileSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS

        ' Edit

        mnuEditCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        mnuEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        mnuEditPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        mnuEditDelete.Shortcut = System.Windows.Forms.Shortcut.Del
        mnuEditGoTo.Shortcut = System.Windows.Forms.Shortcut.CtrlG
        mnuEditSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA

        mnuEditUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        mnuEditRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY

        ' Help
        mnuHelpContents.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF1
        mnuHelpIndex.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF2
        mnuHelpSearch.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF3

        mnuFileNewMeasurement.Visible = False
        mnuPopupNewMeasurement.Visible = False
    End Sub

    ''' <summary>
    ''' Handles form-level keys. Tab outside the editor moves focus to the next control. Any other
    ''' key combination is matched against the menu shortcuts and routed to the matching click
    ''' handler. The file commands run only when a file is open.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim sNativeStack As String = String.Empty
        Try
            ' The Tab key is left to the editor when it has focus, so it can indent code.
            If (e.KeyData = Keys.Tab) And Not (Me.ActiveControl Is moTextEditorControl) Then
                Me.SelectNextControl(Me.ActiveControl, True, True, False, True)
            Else
                Dim bFileLoaded As Boolean = msFileName.Length > 0

                ' KeyCode and Modifiers are cast to Shortcut and ORed together. Shortcut values
                ' use the same bit layout as Keys, so Ctrl+S becomes Shortcut.CtrlS and can be
                ' compared directly with mnuFileSave.Shortcut. Select Case takes the first
                ' matching case.
                Select Case CType(e.KeyCode, System.Windows.Forms.Shortcut) Or CType(e.Modifiers, System.Windows.Forms.Shortcut)
                    Case mnuFileSave.Shortcut
                        If bFileLoaded Then
                            mnuFileSave_Click(mnuFileSave, New System.EventArgs)
                        End If
                    Case mnuFilePrint.Shortcut
                        If bFileLoaded Then
                            mnuFilePrint_Click(mnuFilePrint, New System.EventArgs)
                        End If
                    Case mnuEditGoTo.Shortcut
                        If bFileLoaded Then
                            mnuEditGoTo_Click(mnuEditGoTo, New System.EventArgs)
                        End If
                    Case mnuEditSelectAll.Shortcut
                        If bFileLoaded Then
                            mnuEditSelectAll_Click(mnuEditSelectAll, New System.EventArgs)
                        End If

                    ' The build and help shortcuts are not gated on a loaded file, since they do
                    ' not need one.
                    Case mnuBuildReCompileCurrent.Shortcut
                        mnuBuildCompile_Click(mnuBuildReCompileCurrent, New System.EventArgs)
                    Case mnuBuildReCompileAll.Shortcut
                        mnuBuildCompileAll_Click(mnuBuildReCompileAll, New System.EventArgs)

                    Case mnuHelpContents.Shortcut
                        mnuHelpContents_Click(mnuHelpContents, New System.EventArgs)
                    Case mnuHelpIndex.Shortcut
                        mnuHelpIndex_Click(mnuHelpIndex, New System.EventArgs)
                    Case mnuHelpSearch.Shortcut
                        mnuHelpSearch_Click(mnuHelpSearch, New System.EventArgs)

                End Select
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the File menu items that act on the open file only while msFileName is non-empty.
    ''' The same check runs in OnKeyDown, so the menu and the shortcut keys agree.
    ''' </summary>
    Private Sub mnuFile_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFile.Popup
        Dim sNativeStack As String = String.Empty
        Try
            Dim bFileLoaded As Boolean = msFileName.Length > 0

            mnuFileDelete.Enabled = bFileLoaded
            mnuFilePrint.Enabled = bFileLoaded
            mnuFileSave.Enabled = bFileLoaded
            mnuFileSaveAs.Enabled = bFileLoaded

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same gating for the tree's context menu. TreeView1_MouseUp selects the clicked node before
    ''' showing it, so this test reflects the node under the mouse.
    ''' </summary>
    Private Sub mnuPopup_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPopup.Popup
        Dim sNativeStack As String = String.Empty
        Try
            Dim bFileLoaded As Boolean = msFileName.Length > 0

            mnuPopupDelete.Enabled = bFileLoaded
            mnuPopupPrint.Enabled = bFileLoaded
            mnuPopupSave.Enabled = bFileLoaded
            mnuPopupSaveAs.Enabled = bFileLoaded

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Close compiles without forcing, then stores the layout and hides the form. SaveAndCompile
    ''' saves the open file first.
    ''' </summary>
    Private Sub mnuFileClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileClose.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(False)
            SaveUI()
            Me.Hide()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Save and the context-menu Save share this handler. SaveCode(False) writes only when the
    ''' editor text differs from the last saved text.
    ''' </summary>
    Private Sub mnuFileSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click, mnuPopupSave.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveCode(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The Compile button runs the same unforced save-and-compile-all as the menu and context-menu
    ''' Compile commands.
    ''' </summary>
    Private Sub cmdCompile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCompile.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuPopupCompile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuPopupCompile.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Save As copies the editor text into a newly created file. The editor is first reset to
    ''' msCode, so the selection change inside CreateNewFile, which calls SaveCode, finds nothing
    ''' changed and leaves the old file untouched. If creation is refused or cancelled, the editor
    ''' is left showing the old saved text.
    ''' </summary>
    Private Sub mnuFileSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileSaveAs.Click, mnuPopupSaveAs.Click
        Dim sNativeStack As String = String.Empty
        Dim sCurrentText As String
        Dim nScriptType As enumVBAScriptType


        Try
            sCurrentText = moTextEditorControl.GetCurrentText()

            ' Restore the code to the original program
            moTextEditorControl.Text = msCode

            ' The new file gets the script type inferred from the current file's path, so its
            ' template directive matches the original.
            nScriptType = CIDE.DetermineScriptType(msFileName)

            If CreateNewFile(nScriptType) Then

                ' Set this text inside the new program
                moTextEditorControl.Text = sCurrentText

                ' A forced save writes the copied text over the template that CreateNewFile has
                ' just saved into the new file.
                SaveCode(True)

                ' This is to allow programs to be recompiled 
                ' even though the current program being viewed hasn't changed
                mbDirty = True
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each New handler saves the open file before CreateNewFile prompts and changes the selection,
    ''' so a pending edit is kept.
    ''' </summary>
    Private Sub mnuFileNewIndicator_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewIndicator.Click, mnuPopupNewIndicator.Click
        Dim sNativeStack As String = String.Empty

        Try
            SaveCode(False)

            CreateNewFile(enumVBAScriptType.enuIndicator)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuFileNewSystem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewSystem.Click, mnuPopupNewSystem.Click
        Dim sNativeStack As String = String.Empty

        Try
            SaveCode(False)

            CreateNewFile(enumVBAScriptType.enuSystem)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuFileNewStop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewStop.Click, mnuPopupNewStop.Click
        Dim sNativeStack As String = String.Empty

        Try
            SaveCode(False)

            CreateNewFile(enumVBAScriptType.enuStop)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuFileNewMeasurement_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewMeasurement.Click, mnuPopupNewMeasurement.Click
        Dim sNativeStack As String = String.Empty

        Try
            SaveCode(False)

            CreateNewFile(enumVBAScriptType.enuMeasurement)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Creates an empty project folder under UserAppPath\VBA and adds it as a top-level node.
    ''' Selecting that node runs DisplaySelection with a parentless node, which disables the editor
    ''' until a file is created.
    ''' </summary>
    Private Sub mnuFileNewProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileNewProject.Click, mnuPopupNewProject.Click
        Dim sNativeStack As String = String.Empty
        Dim sFileName As String
        Dim sName As String
        Dim oNode As System.Windows.Forms.TreeNode

        Try
            SaveCode(False)

            sFileName = InputBox(TL("Enter the name for the project."), TL("New Project"), "").Trim

            ' An empty or cancelled InputBox returns "", which ends the command without changes.
            If Len(sFileName) = 0 Then Exit Sub

            ' FileNameFixup is used as a validator here: if it changes the trimmed name in any
            ' way, the name is rejected rather than silently corrected.
            sName = FileNameFixup(sFileName)
            If sName <> sFileName Then
                MsgBox(TL("'%1' is an invalid project name! Projects cannot include the characters \/:?*" & Chr(34) & "<>|", sFileName), MsgBoxStyle.Exclamation, TL("Invalid project name"))
                Exit Sub
            End If

            ' An existing folder of the same name is refused. On Windows the check is
            ' case-insensitive.
            If Directory.Exists(UserAppPath & "\VBA\" & sName) Then
                MsgBox(TL("A project with this name already exists! Please enter a unique name."), MsgBoxStyle.Exclamation, TL("Not unique file name: %1", UserAppPath & "\VBA\" & sName))
                Exit Sub
            End If

            Directory.CreateDirectory(UserAppPath & "\VBA\" & sName)

            oNode = TreeView1.Nodes.Add(sName)
            TreeView1.SelectedNode = oNode


        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuFileDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFileDelete.Click, mnuPopupDelete.Click
        Dim sNativeStack As String = String.Empty
        Dim sFile As String
        Dim sDirectory As String
        Dim sPath As String

        Try
            SaveCode(False)

            ' Deletion needs a file node. A top-level node is a project, and its Parent is
            ' Nothing.
            If TreeView1.SelectedNode Is Nothing Then
                System.Windows.Forms.MessageBox.Show(TL("Select a file to delete"), TL("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            If TreeView1.SelectedNode.Parent Is Nothing Then
                System.Windows.Forms.MessageBox.Show(TL("Select a valid file to be deleted"), TL("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            sFile = TreeView1.SelectedNode.Text
            sDirectory = TreeView1.SelectedNode.Parent.Text
            ' The path is rebuilt from the node texts, so it assumes that the file sits directly
            ' inside the project folder named by its parent node.
            sPath = UserAppPath & "\VBA\" & sDirectory & "\" & sFile            'vba file with full path

            If Windows.Forms.MessageBox.Show(TL("Are you sure you want to delete '%1'?", sFile), TL("File Delete"), MessageBoxButtons.OKCancel, MessageBoxIcon.Question) <> DialogResult.OK Then Exit Sub

            ' DeleteVBAFile updates the tree, clears the editor, raises Delete and reselects. This
            ' handler only confirms with the user.
            DeleteVBAFile(sPath)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Prints the editor text, titled with the file's folder name and file name. For example, a
    ''' path ending in \VBA\Proj\a.txt gives the title Proj\a.txt.
    ''' </summary>
    Private Sub mnuFilePrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFilePrint.Click, mnuPopupPrint.Click
        Dim sNativeStack As String = String.Empty

        Try
            Dim o As New CPrintText
            Dim sFile As String

            sFile = System.IO.Path.GetFileName(System.IO.Path.GetDirectoryName(msFileName)) & "\" & System.IO.Path.GetFileName(msFileName)
            o.Print(sFile, "", moTextEditorControl.Text)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the Edit menu each time it opens. Every child item is first enabled or disabled by
    ''' whether a file is open. Then undo, redo, cut, copy, paste and delete are narrowed by the
    ''' editor's undo stack, its selection and the clipboard. The order matters: running the loop
    ''' last would undo the narrowing.
    ''' </summary>
    Private Sub mnuEdit_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEdit.Popup
        Dim sNativeStack As String = String.Empty
        Try
            Dim bFileLoaded As Boolean = msFileName.Length > 0
            Dim bSomethingSelected As Boolean = moTextEditorControl.ActiveTextAreaControl.SelectionManager.HasSomethingSelected
            Dim dataObject As System.Windows.Forms.IDataObject
            Dim bClipboardContainsText As Boolean

            dataObject = System.Windows.Forms.Clipboard.GetDataObject()
            ' GetDataObject can return Nothing, so the text-format test only runs on a real
            ' object.
            bClipboardContainsText = Not (dataObject Is Nothing) AndAlso dataObject.GetDataPresent(System.Windows.Forms.DataFormats.Text)

            For Each oChild As MenuItem In mnuEdit.MenuItems
                oChild.Enabled = bFileLoaded
            Next

            mnuEditUndo.Enabled = bFileLoaded AndAlso moTextEditorControl.Document.UndoStack.CanUndo
            mnuEditRedo.Enabled = bFileLoaded AndAlso moTextEditorControl.Document.UndoStack.CanRedo

            mnuEditCut.Enabled = If(Not bFileLoaded, False, bSomethingSelected)
            mnuEditCopy.Enabled = If(Not bFileLoaded, False, bSomethingSelected)
            mnuEditPaste.Enabled = If(Not bFileLoaded, False, bClipboardContainsText)
            mnuEditDelete.Enabled = If(Not bFileLoaded, False, bSomethingSelected)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditUndo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditUndo.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.Undo()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditRedo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditRedo.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.Redo()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditCut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditCut.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.CutText()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditCopy.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.CopyText()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditPaste.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.PasteText()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditDelete.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.Delete()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditComment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditComment.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.AddCommentBlock()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditUncomment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditUncomment.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.RemoveCommentBlock()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditIncreaseIndent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditIncreaseIndent.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.IncreaseLineIndent()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditDecreaseIndent_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditDecreaseIndent.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.DecreaseLineIndent()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub mnuEditSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditSelectAll.Click
        Dim sNativeStack As String = String.Empty
        Try
            moTextEditorControl.SelectAll()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Prompts for a 1-based line number and moves the caret to that line. Input is converted to
    ''' the editor's 0-based index: on a 50-line file, 10 gives index 9, 80 is clamped to 49 and -5
    ''' to 0. Empty input from Cancel leaves the caret unchanged.
    ''' </summary>
    Private Sub mnuEditGoTo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditGoTo.Click
        Dim sNativeStack As String = String.Empty
        Dim sLine As String
        Dim nMaxLine As Integer
        Dim nLine As Integer

        Try
            ' The editor is disabled when nothing is open or a read-only default file is shown.
            ' The command does nothing in that state.
            If Not moTextEditorControl.Enabled Then Exit Sub

            nMaxLine = moTextEditorControl.Document.TotalNumberOfLines
            nLine = moTextEditorControl.ActiveTextAreaControl.Caret.Line + 1

            sLine = InputBox(TL("Line number (1 - %1)", nMaxLine), TL("Go To Line"), nLine.ToString)

            If sLine.Length > 0 Then
                ' IsNumeric lets through values such as "12.5". CInt then rounds them, while the
                ' range checks use CSng of the raw text.
                If Not IsNumeric(sLine) Then
                    MsgBox("You must enter a numeric value!", MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                nLine = CInt(sLine) - 1

                If CSng(sLine) < 0 Then
                    nLine = 0
                ElseIf CSng(sLine) > (nMaxLine - 1) Then
                    nLine = nMaxLine - 1
                End If

                ' Focus is set and the selection cleared before the caret moves, so that
                ' ScrollToCaret brings the new line into view with no stale highlight.
                With moTextEditorControl
                    .Focus()
                    .ActiveTextAreaControl.SelectionManager.ClearSelection()
                    .ActiveTextAreaControl.Caret.Line = nLine
                    .ActiveTextAreaControl.ScrollToCaret()
                End With

            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Compile from the Build menu, the same unforced compile of all projects as the Compile
    ''' button.
    ''' </summary>
    Private Sub mnuBuildCompile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBuildCompile.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Recompiles one project with force. The project is the selected node itself when it is
    ''' top-level, or its parent when a file is selected. A folder that CIDE.IsGlobalDirectory
    ''' recognizes is compiled as the global project with an empty project name.
    ''' </summary>
    Private Sub mnuBuildCompileCurrent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuildReCompileCurrent.Click
        Dim sNativeStack As String = String.Empty
        Dim sProject As String
        Dim sErrors As String

        Try
            If TreeView1.SelectedNode.Parent Is Nothing Then
                sProject = TreeView1.SelectedNode.Text
            Else
                sProject = TreeView1.SelectedNode.Parent.Text
            End If

            ' The busy cursor covers both the save and the synchronous Compile event. Done is
            ' called only on the normal path.
            goMouse.Busy()
            SaveCode(False)

            If CIDE.IsGlobalDirectory(UserAppPath & "\VBA\" & sProject) Then
                RaiseEvent Compile(Me, enuVBACompileProject.enuCompileGlobal, "", True, sErrors)
            Else
                RaiseEvent Compile(Me, enuVBACompileProject.enuCompileUserDefined, sProject, True, sErrors)
            End If
            goMouse.Done()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Recompile All forces a full rebuild through SaveAndCompile(True). The ordinary Compile
    ''' commands pass False.
    ''' </summary>
    Private Sub mnuBuildCompileAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBuildReCompileAll.Click
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same forced compile of all projects as the Build menu's Recompile All.
    ''' </summary>
    Private Sub mnuPopupRecompileAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim sNativeStack As String = String.Empty
        Try
            SaveAndCompile(True)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The three Help commands open the contents, index and search views of the compiled help file
    ''' in AppPath\Manuals.
    ''' </summary>
    Private Sub mnuHelpContents_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpContents.Click
        Dim sNativeStack As String = String.Empty
        Try
            CHTMLHelp.DisplayContents(Me, AppPath & "\Manuals\OmniLanguage.chm")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)

        End Try
    End Sub

    Private Sub mnuHelpIndex_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpIndex.Click
        Dim sNativeStack As String = String.Empty
        Try
            CHTMLHelp.DisplayIndex(Me, AppPath & "\Manuals\OmniLanguage.chm")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)

        End Try
    End Sub

    Private Sub mnuHelpSearch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuHelpSearch.Click
        Dim sNativeStack As String = String.Empty
        Try
            CHTMLHelp.DisplaySearch(Me, AppPath & "\Manuals\OmniLanguage.chm")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)

        End Try
    End Sub

    ''' <summary>
    ''' Runs on every selection change, including those made in code by SetFiles, AddFileToTree and
    ''' SetSelectNode. The outgoing file is saved before DisplaySelection replaces msFileName,
    ''' because SaveCode writes to whatever msFileName names at the time.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim sNativeStack As String = String.Empty
        Try
            SaveCode(False)

            DisplaySelection(e.Node)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' A right-click first moves the selection to the node under the pointer, which loads it
    ''' through AfterSelect, and then shows the context menu there. Clicking empty space sets the
    ''' selection to Nothing, which clears the editor.
    ''' </summary>
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp
        Dim sNativeStack As String = String.Empty
        Try
            If e.Button = MouseButtons.Right Then
                ' Select the node that was clicked on
                TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)

                mnuPopup.Show(Me.TreeView1, New System.Drawing.Point(e.X, e.Y))
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the script for a file node, or blanks and disables the editor for anything else. A
    ''' file is looked for in the parent project folder first, then in the script directories for
    ''' three types. A file found in one of those directories is shown read-only. If none exists,
    ''' the project path is passed to LoadCode, which opens an empty new document under that name.
    ''' </summary>
    Private Sub DisplaySelection(ByVal oNode As System.Windows.Forms.TreeNode)
        Dim sPath As String

        msSelectedNode = ""

        ' Nothing, a top-level project node or any node with children counts as a folder rather
        ' than a file. msFileName is cleared so that SaveCode and the file menus treat the editor
        ' as empty.
        If oNode Is Nothing OrElse oNode.Parent Is Nothing OrElse oNode.GetNodeCount(False) > 0 Then
            moTextEditorControl.Enabled = False

            moTextEditorControl.NewFile()

            moTextEditorControl.ShowLineNumbers = False

            msCode = ""
            msFileName = ""

        Else
            moTextEditorControl.Enabled = True
            moTextEditorControl.ShowLineNumbers = True

            ' Files directly in the project folder take priority over any copy of the same name in
            ' the script directories.
            sPath = UserAppPath & "\VBA\"

            If System.IO.File.Exists(sPath & oNode.Parent.Text & "\" & oNode.Text) Then
                LoadCode(sPath & oNode.Parent.Text & "\" & oNode.Text)
            ElseIf System.IO.File.Exists(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuFloatFunc, oNode.Parent.Text) & "\" & oNode.Text) Then
                LoadCode(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuFloatFunc, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False  ' Don't allow the user to edit default files.
                msSelectedNode = oNode.Text
            ElseIf System.IO.File.Exists(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuBoolFunc, oNode.Parent.Text) & "\" & oNode.Text) Then
                LoadCode(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuBoolFunc, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False  ' Don't allow the user to edit default files.
            ElseIf System.IO.File.Exists(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuTechFormula, oNode.Parent.Text) & "\" & oNode.Text) Then
                LoadCode(sPath & CIDE.GetScriptDirectory(enumVBAScriptType.enuTechFormula, oNode.Parent.Text) & "\" & oNode.Text)
                moTextEditorControl.Enabled = False  ' Don't allow the user to edit default files.
            Else
                LoadCode(sPath & oNode.Parent.Text & "\" & oNode.Text)
            End If
        End If

        ' For any non-null node the final value is the node text, which overrides the value set in
        ' the search branches. msSelectedNode stays "" only when oNode is Nothing.
        If Not oNode Is Nothing Then
            msSelectedNode = oNode.Text
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking an error line jumps to the file and line it names. See ProcessErrorLine for
    ''' the parsing.
    ''' </summary>
    Private Sub txtBuild_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuild.DoubleClick
        Dim sNativeStack As String = String.Empty
        Try
            ProcessErrorLine(txtBuild)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub txtRuntimeErrors_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRuntimeErrors.DoubleClick
        Dim sNativeStack As String = String.Empty
        Try
            ProcessErrorLine(txtRuntimeErrors)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The Insert button and the toolbox's own insert request both pass the toolbox's current
    ''' InsertText to the caret.
    ''' </summary>
    Private Sub cmdInsert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInsert.Click
        Dim sNativeStack As String = String.Empty
        Try
            InsertBuildingBlock(ctlFormulaBuildingBlocks1.InsertText)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub ctlFormulaBuildingBlocks1_InsertSelectedBlock(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlFormulaBuildingBlocks1.InsertSelectedBlock
        Dim sNativeStack As String = String.Empty
        Try
            InsertBuildingBlock(ctlFormulaBuildingBlocks1.InsertText)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Enables the option checkboxes that apply to the chosen category. Insert Code Only is enabled
    ''' for All and one named category. Insert Long Names is enabled for All and for every category
    ''' except two named ones. Comparisons use vbTextCompare, so letter case is ignored.
    ''' </summary>
    Private Sub ctlFormulaBuildingBlocks1_CategoryChanged(ByVal sNewCategory As String) Handles ctlFormulaBuildingBlocks1.CategoryChanged
        Dim sNativeStack As String = String.Empty
        Try
            Dim bAll As Boolean

            bAll = StrComp(ctlFormulaBuildingBlocks1.Category, "All", vbTextCompare) = 0

            chkInsertCodeOnly.Enabled = bAll OrElse (StrComp(ctlFormulaBuildingBlocks1.Category, "Criteria Library", vbTextCompare) = 0)
            chkInsertLongNames.Enabled = bAll OrElse ((StrComp(ctlFormulaBuildingBlocks1.Category, "OmniLanguage", vbTextCompare) <> 0) AndAlso (StrComp(ctlFormulaBuildingBlocks1.Category, "Plotting", vbTextCompare) <> 0))

            ctlFormulaBuildingBlocks1.CheckColumnSettings()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each option checkbox pushes its state straight into the toolbox. LoadUI sets these boxes
    ''' from the settings file, which fires these handlers and so syncs the toolbox.
    ''' </summary>
    Private Sub chkInsertParams_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInsertParams.CheckedChanged
        Dim sNativeStack As String = String.Empty
        Try
            ctlFormulaBuildingBlocks1.InsertParameters = chkInsertParams.Checked

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub chkInsertLongNames_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInsertLongNames.CheckedChanged
        Dim sNativeStack As String = String.Empty
        Try
            ctlFormulaBuildingBlocks1.InsertLongNames = chkInsertLongNames.Checked

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub chkInsertCodeOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkInsertCodeOnly.CheckedChanged
        Dim sNativeStack As String = String.Empty
        Try
            ctlFormulaBuildingBlocks1.InsertCodeOnly = chkInsertCodeOnly.Checked

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

#End Region

#Region "+ Initialization "

    ''' <summary>
    ''' The building blocks are rebuilt on every call, but the menu shortcuts are assigned only on
    ''' the first call for this form instance, through the Static flag.
    ''' </summary>
    Friend Sub Initialize(ByVal bAuthorizedPro As Boolean)
        Static bOnce As Boolean

        InitializeBuildingBlocks()

        If Not bOnce Then
            InitShortcutMenus(bAuthorizedPro)
            bOnce = True
        End If

    End Sub

    ''' <summary>
    ''' Reloads the toolbox, passing the current category and checkbox states so a reinitialization
    ''' keeps the user's choices, then adds the extra built-in block set.
    ''' </summary>
    Friend Sub InitializeBuildingBlocks()
        ctlFormulaBuildingBlocks1.Initialize(ctlFormulaBuildingBlocks1.Category, chkInsertLongNames.Checked, chkInsertParams.Checked, UserAppPath & "\OmniScanRT.otd", True, True, True, True, Editor.Enums.UserType.NormalUser)
        CFormulaBuildingBlockOmniLanguage.AddOmniLanguage(ctlFormulaBuildingBlocks1)
    End Sub

#End Region

#Region "+ File I/O "

    ''' <summary>
    ''' Rebuilds the whole tree. For authorized users it adds three script-type folders first, then
    ''' every folder under UserAppPath\VBA that is neither Temp nor a script directory nor a parent
    ''' of one, then a node for each path in asPaths. Without authorization, files in the script
    ''' folders match no top node and are added only when gbDebug is set. The selection and
    ''' expansion are restored at the end.
    ''' </summary>
    Friend Sub SetFiles(ByVal asPaths() As String, ByVal bAuthorizedPro As Boolean)
        Dim sPath As String
        Dim sPaths() As String
        Dim bIgnore As Boolean
        Dim nScriptType As enumVBAScriptType
        Dim i As Integer

        ' note StrComp checks to see if it is the same, but it puts a relative path in sPath, so we
        ' pass in the string and let StrComp tell us if gl is a substring of what was passed in 
        ' (important of auto-expanded directories below)

        TreeView1.Nodes.Clear()                          ' Clear all items; this is being called to refresh the list

        If bAuthorizedPro Then
            ' The value returned by GetScriptDirectory is appended straight to paths elsewhere.
            ' Substring(1) drops its first character, leaving the bare name used as the node text.
            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuIndicator, "").Substring(1))      ' make indicators

            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuSystem, "").Substring(1))      ' make systems

            TreeView1.Nodes.Add(CIDE.GetScriptDirectory(enumVBAScriptType.enuStop, "").Substring(1))      ' make stops
        End If


        ' Now, add all subprojects (most will be subprojects)
        ' Loop through each sub project building the menu if desired
        sPath = UserAppPath & "\VBA"
        sPaths = Directory.GetDirectories(sPath)

        For i = 0 To sPaths.Length - 1
            bIgnore = False

            ' A folder is left out if it equals any script directory, equals Temp, or is a parent
            ' of a script directory. The trailing "\" in the StartsWith test keeps "...\Ab" from
            ' counting as the parent of "...\Abc\...". StartsWith is case-sensitive here, unlike
            ' the StrComp tests. Both sides are compared in GetFullPath's form (on Mono, with '/').
            Dim sFolder As String = Path.GetFullPath(sPaths(i))
            Dim sFolderAsParent As String = Path.GetFullPath(sPaths(i) & "\")
            bIgnore = (StrComp(sFolder, Path.GetFullPath(sPath & "\Temp"), CompareMethod.Text) = 0)
            ' Loops through the enum values 1 to 30, testing each script type's directory against
            ' this folder.
            For nScriptType = 1 To 30
                Dim sScriptFolder As String = Path.GetFullPath(sPath & CIDE.GetScriptDirectory(nScriptType, ""))
                bIgnore = bIgnore OrElse (StrComp(sFolder, sScriptFolder, CompareMethod.Text) = 0) OrElse sScriptFolder.StartsWith(sFolderAsParent)
            Next

            If Not bIgnore Then

                TreeView1.Nodes.Add(Path.GetFileName(sPaths(i)))

            End If
        Next

        ' Each file is attached under the top node named after its containing folder. Only the
        ' first full path seen for a file name goes into moFilePathTable.
        For i = 0 To asPaths.Length - 1
            AddFileToTree(asPaths(i), True, False)

            If Not moFilePathTable.ContainsKey(Path.GetFileName(asPaths(i))) Then
                moFilePathTable.Add(Path.GetFileName(asPaths(i)), asPaths(i))
            End If
        Next

        ' The flag is cleared before the restore, since that restore can select a node and run
        ' SaveCode through AfterSelect.
        mbDirty = False
        SetTreeViewNodesExpandedAndSelected()

    End Sub

    ''' <summary>
    ''' Tab indexes for SwitchToTab, in the order build, debug, runtime.
    ''' </summary>
    Friend Enum enuSwitchToTab
        enuBuild = 0
        enuDebug = 1
        enuRuntime = 2
    End Enum

    Friend Sub SwitchToTab(ByVal nTab As enuSwitchToTab)
        Select Case nTab
            Case enuSwitchToTab.enuBuild
                Me.tabControl.SelectedTab = Me.tabBuild
            Case enuSwitchToTab.enuDebug
                Me.tabControl.SelectedTab = Me.tabDebug
            Case enuSwitchToTab.enuRuntime
                Me.tabControl.SelectedTab = Me.tabRuntime
        End Select
    End Sub

    ''' <summary>
    ''' Writes runtime errors with a cap. A non-append call replaces the text and sets the counter
    ''' to 1. Each append adds a line until the counter reaches MAXLINESRUNTIME. The append that
    ''' arrives at the cap adds the overflow notice instead, and later appends are ignored until the
    ''' next reset. The Static counter is kept per form instance.
    ''' </summary>
    Friend Sub ShowRuntimeMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        Static nNumLines As Integer

        If bAppend Then
            Select Case nNumLines
                Case Is < MAXLINESRUNTIME
                    nNumLines += 1
                    txtRuntimeErrors.Text = txtRuntimeErrors.Text & ControlChars.CrLf & sMessage
                Case MAXLINESRUNTIME
                    nNumLines += 1
                    txtRuntimeErrors.Text = txtRuntimeErrors.Text & ControlChars.CrLf & "Too many runtime errors. Runtime error logging disabled. Re-compile to re-enable."
                Case Else
                    ' do nothing
            End Select
        Else
            ' The reset counts its own message as the first line, so the tab holds at most
            ' MAXLINESRUNTIME messages plus the notice.
            nNumLines = 1
            txtRuntimeErrors.Text = sMessage
        End If
    End Sub

    ''' <summary>
    ''' Same capped scheme as ShowRuntimeMessage, but messages go into msDebugMsg with no separator
    ''' added. Callers must include their own line breaks. The whole buffer is copied to the text
    ''' box after every call, including ignored appends.
    ''' </summary>
    Friend Sub ShowDebugMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        Static nNumLines As Integer

        If bAppend Then
            Select Case nNumLines

                Case Is < MAXLINESDEBUG
                    nNumLines += 1
                    msDebugMsg.Append(sMessage)
                Case MAXLINESDEBUG
                    nNumLines += 1
                    msDebugMsg.Append("Too many debug messages. DebugMessages disabled. Re-compile to re-enable debug messages.")
                Case Else
                    ' do nothing
            End Select
        Else
            nNumLines = 1
            msDebugMsg = New System.Text.StringBuilder(sMessage)
        End If

        Me.txtDebug.Text = msDebugMsg.ToString()
    End Sub

    ''' <summary>
    ''' Build output has no cap. Appended text is concatenated as given, then the caret is moved to
    ''' the end and the box is scrolled and repainted at once. The refresh lets progress show during
    ''' a synchronous compile.
    ''' </summary>
    Friend Sub ShowBuildMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        If bAppend Then
            txtBuild.Text = txtBuild.Text & sMessage

        Else
            txtBuild.Text = sMessage

        End If

        txtBuild.SelectionStart = txtBuild.TextLength
        txtBuild.ScrollToCaret()
        txtBuild.Refresh()
    End Sub

    ''' <summary>
    ''' Repaints the debug box at once, which gives callers a way to show output while a long run
    ''' keeps the UI thread busy.
    ''' </summary>
    Friend Sub FlushDebugWindow()
        txtDebug.Refresh()
    End Sub

    ''' <summary>
    ''' Removes a script from the tree and editor and tells listeners. msFileName and msCode are
    ''' cleared first so that no SaveCode in the later steps can write the editor text back to the
    ''' deleted path. DisplaySelection then reloads whatever node is now selected.
    ''' </summary>
    Friend Sub DeleteVBAFile(ByVal sPath As String)
        msFileName = ""
        msCode = ""

        goMouse.Busy()

        ' RemoveFileFromTree also drops the name from moFilePathTable, which frees the name for
        ' CreateNewFile.
        RemoveFileFromTree(sPath)

        ' This clears out the selection.
        ' text control doesn't clear properly
        ' other properties of the control also do not get reset
        moTextEditorControl.NewFile()

        ' Delete is raised only after the tree and editor have been cleared, so handlers see the
        ' updated state.
        RaiseEvent Delete(sPath)

        mbDirty = True

        DisplaySelection(TreeView1.SelectedNode)

        goMouse.Done()
    End Sub

#End Region

#Region "+ Storing code structure "

    ''' <summary>
    ''' Saves the names of the expanded top-level nodes as one tab-separated value, and the selected
    ''' node's text, to the settings file. Projects A and C expanded produce "A" &amp; vbTab &amp;
    ''' "C". Only top-level expansion is stored.
    ''' </summary>
    Private Sub SaveTreeViewNodesExpandedAndSelected()
        Dim sPath As String
        Dim ini As CIni
        Dim oNode As System.Windows.Forms.TreeNode = Nothing
        Dim sList As String = ""

        sPath = UserAppPath & "\\OmniScanRT.otd"

        ini = New CIni(sPath, "INI")

        For Each oNode In TreeView1.Nodes
            If oNode.IsExpanded Then
                If sList.Length > 0 Then
                    sList &= vbTab & oNode.Text
                Else
                    sList = oNode.Text
                End If
            End If
        Next

        ini.SaveData("frmIDE", "ExpandedNodes", sList)
        ini.SaveData("frmIDE", "SelectedNode", msSelectedNode)

        ini.Dispose()
    End Sub

    ''' <summary>
    ''' Restores the tree state saved by SaveTreeViewNodesExpandedAndSelected. With no stored
    ''' expanded nodes, the first file under any top-level node is selected and the stored selection
    ''' is not read. Otherwise matching top nodes are expanded, ignoring case, and the saved node
    ''' text is reselected. Any selection made here fires AfterSelect and loads that file.
    ''' </summary>
    Public Sub SetTreeViewNodesExpandedAndSelected()
        Dim sNativeStack As String = String.Empty
        Try
            Dim ini As CIni
            Dim sPath As String
            Dim oNode As System.Windows.Forms.TreeNode = Nothing
            Dim sNodes As String = ""
            Dim sExpandedNodes() As String
            Dim Delimiters() As String = New String() {vbTab}
            Dim i As Integer

            sPath = UserAppPath & "\\OmniScanRT.otd"
            ini = New CIni(sPath, "INI")

            sNodes = ini.LoadData("frmIDE", "ExpandedNodes", sNodes)

            If sNodes.Length = 0 Then
                SelectFirstAvailableScript()
            Else
                ' RemoveEmptyEntries drops empty pieces from stray or doubled tabs, so they cannot
                ' match a node.
                sExpandedNodes = sNodes.Split(Delimiters, StringSplitOptions.RemoveEmptyEntries)

                For Each oNode In TreeView1.Nodes()
                    For i = 0 To sExpandedNodes.Length - 1
                        If StrComp(oNode.Text, sExpandedNodes(i), CompareMethod.Text) = 0 Then
                            oNode.Expand()
                        End If
                    Next
                Next

                ' Restore the selected node
                msSelectedNode = ini.LoadData("frmIDE", "SelectedNode", "")
                SetSelectNode(msSelectedNode)
            End If

            ini.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Places or finds a script's node by the name of its containing folder. With bAdd a new child
    ''' is always appended, so duplicates are not checked here. Without bAdd, the existing child
    ''' with the same name is looked up. If no top node matches the folder, the node is created only
    ''' when gbDebug is set, and grouped by script type.
    ''' </summary>
    Friend Sub AddFileToTree(ByVal sPath As String, ByVal bAdd As Boolean, ByVal bSelectNode As Boolean)
        Dim sFile As String
        Dim sFolder As String
        Dim oTopNode As System.Windows.Forms.TreeNode
        Dim oNode As System.Windows.Forms.TreeNode = Nothing
        Dim oFlowNode As System.Windows.Forms.TreeNode
        Dim nScriptType As enumVBAScriptType


        ' Directory Structure
        ' VBA
        '   +-- Global
        '   +-- SubProject1
        '   +-- SubProject2
        '   +-- ...

        sFile = Path.GetFileName(sPath)
        ' Only the last folder name is kept: C:\x\VBA\Proj\a.txt gives sFile "a.txt" and sFolder
        ' "Proj".
        sFolder = Path.GetDirectoryName(sPath)
        sFolder = Path.GetFileName(sFolder)

        For Each oTopNode In TreeView1.Nodes
            If StrComp(oTopNode.Text, sFolder, CompareMethod.Text) = 0 Then
                If bAdd Then
                    oNode = oTopNode.Nodes.Add(sFile)
                Else
                    For Each oNode In oTopNode.Nodes
                        If StrComp(oNode.Text, sFile, CompareMethod.Text) = 0 Then
                            Exit For
                        End If
                    Next                    ' Locate the file in the sub project
                End If

                If bSelectNode And (oNode IsNot Nothing) Then
                    TreeView1.SelectedNode = oNode
                End If

                ' The first top node with a matching name wins, and the debug-only fallback below
                ' is skipped.
                Exit Sub
            End If

        Next

        If gbDebug Then
            nScriptType = CIDE.DetermineScriptType(sPath)
            ' Lists and formulas are grouped under a "Lists" node, with a child per containing
            ' folder, created on first use.
            If nScriptType = enumVBAScriptType.enuTechFormula Then
                oFlowNode = FindNode(TreeView1.Nodes, "Lists")

                If oFlowNode Is Nothing Then
                    oFlowNode = TreeView1.Nodes.Add("Lists")
                End If

                oNode = oFlowNode.Nodes.Add(sFolder)

            ElseIf (nScriptType = enumVBAScriptType.enuFloatFunc) Or (nScriptType = enumVBAScriptType.enuBoolFunc) Then
                ' Strategy functions are grouped by the folder two levels above the file. For a
                ' path ending Strategies\S1\Sub\f.txt the group node is "S1", reused when it
                ' already exists.
                oFlowNode = FindNode(TreeView1.Nodes, "Strategies")
                If oFlowNode Is Nothing Then
                    oFlowNode = TreeView1.Nodes.Add("Strategies")
                End If

                sFolder = Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(sPath)))
                oNode = FindNode(oFlowNode.Nodes, sFolder)
                If oNode Is Nothing Then
                    oNode = oFlowNode.Nodes.Add(sFolder)
                End If
            Else
                oNode = TreeView1.Nodes.Add(sFolder)
            End If

            ' Without bAdd, the folder or group node itself becomes the one selected below.
            If bAdd Then
                oNode = oNode.Nodes.Add(sFile)
            End If

            If bSelectNode Then
                TreeView1.SelectedNode = oNode
            End If

        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive search of a single level. When nothing matches, the function ends without a
    ''' Return and gives Nothing, which the callers test for before creating the node.
    ''' </summary>
    Private Shared Function FindNode(ByVal oNodes As System.Windows.Forms.TreeNodeCollection, ByVal sNode As String) As System.Windows.Forms.TreeNode
        For Each oNode As System.Windows.Forms.TreeNode In oNodes
            If StrComp(oNode.Text, sNode, CompareMethod.Text) = 0 Then
                Return oNode
            End If
        Next
    End Function

    ''' <summary>
    ''' Drops the file's name from moFilePathTable, then finds its node under the top node named
    ''' after its folder and removes it. Only the first match is removed.
    ''' </summary>
    Private Sub RemoveFileFromTree(ByVal sPath As String)
        Dim sFile As String
        Dim sFolder As String
        Dim oTopNode As System.Windows.Forms.TreeNode
        Dim oNode As System.Windows.Forms.TreeNode = Nothing

        sFile = Path.GetFileName(sPath)
        sFolder = Path.GetDirectoryName(sPath)
        sFolder = Path.GetFileName(sFolder)

        moFilePathTable.Remove(sFile)

        For Each oTopNode In TreeView1.Nodes
            If StrComp(oTopNode.Text, sFolder, CompareMethod.Text) = 0 Then
                For Each oNode In oTopNode.Nodes          ' Locate the file in the sub project
                    If StrComp(oNode.Text, sFile, CompareMethod.Text) = 0 Then
                        TreeView1.Nodes.Remove(oNode)
                        Exit Sub
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects the first child of the first top-level node that has any children, which loads that
    ''' file through AfterSelect. If no node has children, the selection is left unchanged.
    ''' </summary>
    Private Sub SelectFirstAvailableScript()
        Dim oTopNode As System.Windows.Forms.TreeNode
        Dim oNode As System.Windows.Forms.TreeNode

        For Each oTopNode In TreeView1.Nodes
            oNode = oTopNode.FirstNode

            If Not oNode Is Nothing Then
                TreeView1.SelectedNode = oNode
                Exit Sub
            End If
        Next
        Return
    End Sub

    ''' <summary>
    ''' Selects by text alone: top-level nodes are tested first, then their direct children, in tree
    ''' order. Two files with the same name in different projects resolve to the first one. Deeper
    ''' nodes, such as files under the debug group nodes, are never matched.
    ''' </summary>
    Private Sub SetSelectNode(ByVal sNodeText As String)
        Dim oNode As System.Windows.Forms.TreeNode
        Dim oSubNode As System.Windows.Forms.TreeNode

        For Each oNode In TreeView1.Nodes()
            If StrComp(oNode.Text, sNodeText, CompareMethod.Text) = 0 Then
                TreeView1.SelectedNode = oNode
                Exit Sub
            Else
                For Each oSubNode In oNode.Nodes
                    If Not oSubNode Is Nothing Then
                        If StrComp(oSubNode.Text, sNodeText, CompareMethod.Text) = 0 Then
                            TreeView1.SelectedNode = oSubNode
                            Exit Sub
                        End If
                    End If
                Next
            End If
        Next
    End Sub

#End Region

#Region "+ Compiling "

    ''' <summary>
    ''' Finds the error line under the caret, opens the file it names and moves to the line it
    ''' gives. A match needs "FileName" in the line, case-insensitive, a first ';' part of the form
    ''' label: file and a second part ending : number. Given 'FileName: a.txt; x: 12', the file
    ''' a.txt opens with the caret on index 11, the 12th line. Lines without a second-part colon are
    ''' passed over and the search continues.
    ''' </summary>
    Private Sub ProcessErrorLine(ByVal oControl As System.Windows.Forms.TextBox)
        Dim sText As String
        Dim sLine As String
        Dim sTokens() As String
        Dim sFile As String
        Dim sFullPath As String
        Dim nLine As Integer
        Dim nPos As Integer
        Dim sTokens2() As String
        Dim i As Integer

        sText = oControl.Text

        sTokens = Split(sText, ControlChars.CrLf)

        For i = 0 To sTokens.Length - 1
            sLine = sTokens(i).Trim

            If InStr(sLine, "FileName", CompareMethod.Text) > 0 Then
                ' This checks that the caret sits inside this line, so a double-click acts only on
                ' the line that was clicked.
                nPos = GetStartPosInSelection(sText, sLine, oControl.SelectionStart)

                If nPos <> -1 Then
                    oControl.Select(nPos, sLine.Length)

                    sTokens2 = Split(sLine, ";")
                    sFile = Split(sTokens2(0), ":")(1).Trim

                    ' The file name is turned back into a full path through moFilePathTable. A
                    ' name that is not in the table gives Nothing.
                    sFullPath = CType(moFilePathTable(sFile), String)

                    ' The editor is re-enabled because a read-only default file may have been
                    ' showing. The current edit is saved before the selection moves to the error's
                    ' file.
                    moTextEditorControl.Enabled = True
                    SaveCode(False)
                    ' Selecting the existing node fires AfterSelect, which loads the file.
                    ' LoadCode then loads it again directly, so the editor holds it even if the
                    ' selection did not change.
                    AddFileToTree(sFullPath, False, True)
                    LoadCode(sFullPath)

                    If sTokens2(1).IndexOf(":") <> -1 Then
                        nLine = Integer.Parse(Split(sTokens2(1), ":")(1).Trim) - 1
                        With moTextEditorControl
                            .Focus()
                            .ActiveTextAreaControl.SelectionManager.ClearSelection()
                            .ActiveTextAreaControl.Caret.Line = nLine
                            .ActiveTextAreaControl.ScrollToCaret()
                        End With

                        Return
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns where sLine begins in sTxt when nSelStart falls inside it, otherwise -1. IndexOf
    ''' finds only the first occurrence, so of two identical lines only the first can match. For a
    ''' line starting at 5 with length 20, carets 5 through 24 return 5.
    ''' </summary>
    Private Function GetStartPosInSelection(ByVal sTxt As String, ByVal sLine As String, ByVal nSelStart As Integer) As Integer
        Dim nStart As Integer

        nStart = sTxt.IndexOf(sLine)

        If (nSelStart < (nStart + sLine.Length)) AndAlso (nSelStart >= nStart) Then
            GetStartPosInSelection = nStart
        Else
            GetStartPosInSelection = -1
        End If

    End Function

    ''' <summary>
    ''' Saves the open file and raises Compile for every project, with a Cancel button shown
    ''' meanwhile. The previous cancel flag, the cursors and the button visibility are captured
    ''' before the build and restored in Finally. That way the form's UI and the shared cancel state
    ''' are put back even if Compile throws. mbDirty is cleared only when the build returns
    ''' normally.
    ''' </summary>
    Private Sub SaveAndCompile(ByVal bForce As Boolean)
        Dim sErrors As String = String.Empty
        Dim c As System.Windows.Forms.Cursor
        Dim bCancel As Boolean

        ' Cancel replaces Compile for the length of the build, so the build cannot be started
        ' again while it runs.
        cmdCancelBuild.Visible = True
        cmdCompile.Visible = False

        c = txtBuild.Cursor
        ' The caller's cancel flag is kept so it can be restored afterwards, since the flag is
        ' reset to False below for this build.
        bCancel = goProcess.ProcessIsCanceled()

        modGlobals.goIDE.EnableCancelation = True
        goMouse.Locked = True
        Me.Cursor = Windows.Forms.Cursors.AppStarting
        txtBuild.Cursor = Windows.Forms.Cursors.AppStarting

        goProcess.ProcessIsCanceled = False

        Try
            ' Lets the button and cursor changes paint before the synchronous compile blocks the
            ' UI thread.
            System.Windows.Forms.Application.DoEvents()

            SaveCode(False)

            ' The result is read back from shared state: the cancel flag first, then the error
            ' text returned by the handler. A cancelled build reports cancelled even when errors
            ' were returned.
            RaiseEvent Compile(Me, enuVBACompileProject.enuCompileAll, "", bForce, sErrors)

            If goProcess.ProcessIsCanceled() Then
                ShowBuildMessage("Build canceled.", True)
            ElseIf sErrors = String.Empty Then
                ShowBuildMessage("Build completed.", True)
            Else
                ShowBuildMessage("Build failed.", True)
            End If

        Finally
            cmdCancelBuild.Visible = False
            cmdCompile.Visible = True

            modGlobals.goIDE.EnableCancelation = False

            ' Restores the cancel state captured before the build, which discards any cancel
            ' pressed during it.
            goProcess.ProcessIsCanceled() = bCancel
            Me.Cursor = Windows.Forms.Cursors.Default
            txtBuild.Cursor = c
            goMouse.Locked = False
        End Try

        mbDirty = False
    End Sub

    ''' <summary>
    ''' Writes the editor text to msFileName when a file is open and its text differs from the last
    ''' saved copy, or whenever bForceSave is set. After a write the baseline is updated, so a
    ''' second call without further edits writes nothing.
    ''' </summary>
    Friend Sub SaveCode(ByVal bForceSave As Boolean)
        If (msFileName.Length > 0 AndAlso moTextEditorControl.GetCurrentText() <> msCode) OrElse bForceSave Then
            msCode = moTextEditorControl.GetCurrentText()
            moTextEditorControl.SaveFile(msFileName)
            mbDirty = True
        End If
    End Sub

    ''' <summary>
    ''' Opens sFileName as the current file. A Nothing path is treated as "". An existing file is
    ''' loaded and its text becomes the saved baseline. A missing one gives an empty new document
    ''' under that name, so the first forced or changed SaveCode creates it.
    ''' </summary>
    Private Sub LoadCode(ByVal sFileName As String)
        If sFileName Is Nothing Then sFileName = ""

        If msFileName <> sFileName Then
            msFileName = sFileName
        End If

        ' The existence test makes the missing-file case distinct from a load error, so a new
        ' script can be opened before its file exists.
        If File.Exists(msFileName) Then
            msCode = moTextEditorControl.LoadFile(sFileName, 0, True)
        Else
            msCode = ""
            moTextEditorControl.NewFile()
        End If
    End Sub

#End Region

#Region "+ Storing/Loading Forms's Settings "

    ''' <summary>
    ''' Restores the pane sizes, each defaulting to 150, the window position and the toolbox options
    ''' from the settings file. Setting the checkboxes fires their CheckedChanged handlers, which
    ''' pass the values on to the toolbox.
    ''' </summary>
    Friend Sub LoadUI()
        Dim INI As New CIni(UserAppPath & "\\OmniScanRT.otd", "INI")
        Dim sCategory As String

        Me.pnlTopLeft.Width = INI.LoadData("frmIDE", "LeftPane", 150)
        Me.pnlTopRight.Width = INI.LoadData("frmIDE", "RightPane", 150)
        Me.pnlBottom.Height = INI.LoadData("frmIDE", "BottomPane", 150)

        INI.RestoreFormPosition(Me, Me.Location, Me.Size)

        ' Settings per user
        chkInsertCodeOnly.Checked = INI.LoadData("FormulaBuilder", "InsertCodeOnly", False)
        chkInsertLongNames.Checked = INI.LoadData("FormulaBuilder", "InsertLongNames", False)
        chkInsertParams.Checked = INI.LoadData("FormulaBuilder", "InsertParams", True)

        ' The category defaults to All. SetCategory is applied after the checkboxes so that the
        ' category handler sees their restored states.
        sCategory = INI.LoadData("FormulaBuilder", "ToolboxCategory", "All")

        ctlFormulaBuildingBlocks1.SetCategory(sCategory)

        INI.Dispose()
    End Sub

    ''' <summary>
    ''' Writes the window position, pane sizes and toolbox options to the same settings file LoadUI
    ''' reads, then has the toolbox save its own settings to that path. It ends by saving the tree's
    ''' expanded and selected nodes.
    ''' </summary>
    Friend Sub SaveUI()
        Dim INI As CIni
        Dim sPath As String

        sPath = UserAppPath & "\\OmniScanRT.otd"
        INI = New CIni(sPath, "INI")
        INI.SaveFormPosition(Me)
        INI.SaveData("frmIDE", "LeftPane", pnlTopLeft.Width)
        INI.SaveData("frmIDE", "RightPane", pnlTopRight.Width)
        INI.SaveData("frmIDE", "BottomPane", pnlBottom.Height)

        ' Settings per user
        INI.SaveData("FormulaBuilder", "InsertLongNames", chkInsertLongNames.Checked)
        INI.SaveData("FormulaBuilder", "InsertParams", chkInsertParams.Checked)
        INI.SaveData("FormulaBuilder", "InsertCodeOnly", chkInsertCodeOnly.Checked)
        INI.SaveData("FormulaBuilder", "ToolboxCategory", ctlFormulaBuildingBlocks1.Category)

        ctlFormulaBuildingBlocks1.SaveSettings(sPath)

        ' Though this is saved live, we're making sure these settings are saved before shutdown
        SaveTreeViewNodesExpandedAndSelected()


        INI.Dispose()
    End Sub

#End Region

#Region "+ Inserting Code "

    ''' <summary>
    ''' Prompts for a script name and creates the script in the selected project, or in the type's
    ''' script directory when the project is the global folder. The node is added and selected, a
    ''' template is saved, and the result is True. It returns False, creating nothing, on an empty
    ''' name, a name SafeVBAName rejects, or a name already in moFilePathTable.
    ''' </summary>
    Private Function CreateNewFile(ByVal nScriptType As enumVBAScriptType) As Boolean
        Dim sInput As String
        Dim sFile As String
        Dim oNode As System.Windows.Forms.TreeNode
        Dim sFolder As String

        ' Trimmed input: a cancelled dialog and all-blank input both give an empty name.
        sInput = InputBox(TL("Enter the name for the function"), TL("Function Name"), "").Trim

        If Len(sInput) = 0 Then
            ' No entry made
            CreateNewFile = False
        Else
            ' remove the unsafe characters from the file name.
            sFile = FileNameFixup(sInput)

            ' The raw input is validated, while the name FileNameFixup returns is what becomes the
            ' file name.
            If Not CIDE.SafeVBAName(sInput) Then
                CreateNewFile = False
            Else

                ' Names without a .txt or .vb extension, in any case, get .txt: "MyInd" becomes
                ' "MyInd.txt", while "Calc.VB" is left as it is.
                If (StrComp(Path.GetExtension(sFile), ".txt", CompareMethod.Text) <> 0) AndAlso (StrComp(Path.GetExtension(sFile), ".vb", CompareMethod.Text) <> 0) Then
                    sFile &= ".txt"
                End If

                ' Uniqueness covers every project, because the table is keyed by bare file name.
                ' The message names the folder and file that already use it.
                If moFilePathTable.ContainsKey(sFile) Then
                    sFolder = Path.GetFileName(Path.GetDirectoryName(CType(moFilePathTable(sFile), String))) & "\" & Path.GetFileName(sFile)
                    MsgBox(TL("A file with this name already exists! Please enter a unique name."), MsgBoxStyle.Exclamation, TL("Not unique file name: %1", sFolder))
                    CreateNewFile = False
                    Return False
                End If

                ' A selected file stands for its project, so the parent's text is used as the
                ' target folder.
                oNode = Me.TreeView1.SelectedNode

                If oNode.Parent IsNot Nothing Then oNode = oNode.Parent

                sFolder = oNode.Text

                If CIDE.IsGlobalDirectory(UserAppPath & "\VBA\" & sFolder) Then
                    sFolder = CIDE.GetScriptDirectory(nScriptType, "")
                End If

                ' Script directories may not exist yet on disk, so the target folder is created on
                ' demand.
                If Not Directory.Exists(UserAppPath & "\VBA\" & sFolder) Then
                    Directory.CreateDirectory(UserAppPath & "\VBA\" & sFolder)
                End If

                ' The path is registered before the node is selected, so lookups by
                ' ProcessErrorLine and later name checks already find it.
                moFilePathTable.Add(sFile, UserAppPath & "\VBA\" & sFolder & "\" & sFile)
                AddFileToTree(UserAppPath & "\VBA\" & sFolder & "\" & sFile, True, True)

                ' The explicit DisplaySelection after the selection change makes sure the new,
                ' still missing, file is the one open, as an empty new document.
                DisplaySelection(TreeView1.SelectedNode)

                ' Default statement when starting a new project
                If (nScriptType <> enumVBAScriptType.enuMeasurement) OrElse (StrComp(sFolder, CIDE.GetScriptDirectory(enumVBAScriptType.enuMeasurement, ""), CompareMethod.Text) <> 0) Then
                    ' Every new script begins with its type's directive line and a blank line,
                    ' except a measurement script placed in the measurement directory, which
                    ' starts empty.
                    moTextEditorControl.Text = CIDE.GetScriptDirective(nScriptType) & ControlChars.CrLf & ControlChars.CrLf
                Else
                    moTextEditorControl.Text = ""
                End If

                ' Indicator scripts also get a placeholder return statement, so the template is
                ' complete as written.
                If nScriptType = enumVBAScriptType.enuIndicator Then
                    moTextEditorControl.Text &= "Return 0     ' Return the value calculated by the indicator" & ControlChars.CrLf
                End If

                ' A forced save writes the template to disk at once, which creates the file that
                ' DisplaySelection opened as new.
                SaveCode(True)

                moTextEditorControl.Refresh()

                moTextEditorControl.Focus()
                CreateNewFile = True

            End If
        End If

    End Function

    ''' <summary>
    ''' Inserts the text at the caret and gives focus back to the editor, so typing continues there
    ''' after clicking in the toolbox.
    ''' </summary>
    Private Sub InsertBuildingBlock(ByVal sInsertText As String)
        moTextEditorControl.InsertText(sInsertText)
        moTextEditorControl.Focus()
    End Sub

#End Region

#Region "+ Localization "

    ''' <summary>
    ''' Sets every caption, menu label and tooltip through TL, the translation lookup. The
    ''' ampersands mark the access keys.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("OmniLanguage IDE")

        tabBuild.Text = TL("Build")
        tabRuntime.Text = TL("Runtime Errors")
        tabDebug.Text = TL("Debug")

        cmdOK.Text = TL("&OK")
        cmdCompile.Text = TL("&Compile")
        cmdInsert.Text = TL("&Insert")

        chkInsertParams.Text = TL("Insert &Parameters")
        chkInsertLongNames.Text = TL("Insert &Long Names")
        chkInsertCodeOnly.Text = TL("Insert &Code Only")

        mnuFile.Text = TL("&File")
        mnuFileNew.Text = TL("&New...")
        mnuFileNewIndicator.Text = TL("&Indicator...")
        mnuFileNewSystem.Text = TL("&System...")
        mnuFileNewStop.Text = TL("S&top...")
        mnuFileNewProject.Text = TL("&Project...")
        mnuFileSave.Text = TL("&Save")
        mnuFileSaveAs.Text = TL("&Save As...")
        mnuFileDelete.Text = TL("&Delete...")
        mnuFilePrint.Text = TL("&Print...")
        mnuFileClose.Text = TL("&Close")

        mnuPopupNew.Text = TL("&New...")
        mnuPopupNewIndicator.Text = TL("&Indicator...")
        mnuPopupNewSystem.Text = TL("&System...")
        mnuPopupNewStop.Text = TL("S&top...")
        mnuPopupNewProject.Text = TL("&Project...")
        mnuPopupSave.Text = TL("&Save")
        mnuPopupSaveAs.Text = TL("&Save As...")
        mnuPopupDelete.Text = TL("&Delete...")
        mnuPopupPrint.Text = TL("&Print...")
        mnuPopupCompile.Text = TL("&Compile")

        mnuEdit.Text = TL("&Edit")
        mnuEditUndo.Text = TL("&Undo")
        mnuEditRedo.Text = TL("&Redo")
        mnuEditCut.Text = TL("Cu&t")
        mnuEditCopy.Text = TL("&Copy")
        mnuEditPaste.Text = TL("&Paste")
        mnuEditDelete.Text = TL("&Delete")
        mnuEditSelectAll.Text = TL("Select &All")
        mnuEditGoTo.Text = TL("&Go To...")
        mnuEditComment.Text = TL("Co&mment Selection")
        mnuEditUncomment.Text = TL("Unc&omment Selection")
        mnuEditIncreaseIndent.Text = TL("&Increase Line Indent")
        mnuEditDecreaseIndent.Text = TL("Decrea&se Line Indent")

        mnuBuild.Text = TL("&Build")
        mnuBuildCompile.Text = TL("&Compile")
        mnuBuildReCompileAll.Text = TL("&Recompile All Projects")
        mnuBuildReCompileCurrent.Text = TL("Recompile Current &Project")

        mnuHelp.Text = TL("&Help")
        mnuHelpContents.Text = TL("&Contents")
        mnuHelpIndex.Text = TL("&Index")
        mnuHelpSearch.Text = TL("&Search")

        ToolTip1.SetToolTip(TreeView1, TL("List of projects and files."))

        ToolTip1.SetToolTip(cmdCompile, TL("Compile all projects."))
        ToolTip1.SetToolTip(cmdOK, TL("Close, and Compile if necessary."))

        ToolTip1.SetToolTip(cmdInsert, TL("Insert the selected code"))

        ToolTip1.SetToolTip(chkInsertParams, TL("When inserting code, also insert parameters."))
        ToolTip1.SetToolTip(chkInsertLongNames, TL("Insert long name, or short name."))
        ToolTip1.SetToolTip(chkInsertCodeOnly, TL("Insert code contained inside the formula, or the formula name."))

        tabBuild.ToolTipText = TL("Displays build errors.")
        tabDebug.ToolTipText = TL("Displays debugging information.")
        tabRuntime.ToolTipText = TL("Displays runtime errors.")
    End Sub

#End Region

    ''' <summary>
    ''' Only raises the shared cancel flag. SaveAndCompile reads it after Compile returns, so any
    ''' earlier stop depends on the compile work checking the flag.
    ''' </summary>
    Private Sub cmdCancelBuild_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancelBuild.Click
        Dim sNativeStack As String = String.Empty
        Try
            goProcess.ProcessIsCanceled() = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try
    End Sub

#Region "   Implements IDockable "

    ''' <summary>
    ''' Fixed name the docking host uses for this window.
    ''' </summary>
    Private ReadOnly Property IDockable_Name() As String Implements EldeLin.IDockable.Name
        Get
            Return "OmniLanguageEditor"
        End Get
    End Property

    ''' <summary>
    ''' The value is assigned through the property name, which sets the getter's return value.
    ''' </summary>
    ReadOnly Property Id() As EldeLin.enuDockableFormId Implements EldeLin.IDockable.Id
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Id = enuDockableFormId.enuOmniLanguageEditor

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Applies a docking layout in one call by setting Location and then Size. The four read-only
    ''' properties below report the result back.
    ''' </summary>
    Private Sub IDockable_Move(ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) Implements EldeLin.IDockable.Move
        Me.Location = New System.Drawing.Point(nLeft, nTop)
        Me.Size = New System.Drawing.Size(nWidth, nHeight)
    End Sub

    Private ReadOnly Property IDockable_Left() As Integer Implements EldeLin.IDockable.Left
        Get
            Return Me.Left
        End Get
    End Property

    Private ReadOnly Property IDockable_Top() As Integer Implements EldeLin.IDockable.Top
        Get
            Return Me.Top
        End Get
    End Property

    Private ReadOnly Property IDockable_Width() As Integer Implements EldeLin.IDockable.Width
        Get
            Return Me.Width
        End Get
    End Property

    Private ReadOnly Property IDockable_Height() As Integer Implements EldeLin.IDockable.Height
        Get
            Return Me.Height
        End Get
    End Property

    ''' <summary>
    ''' Takes the symbol context from the docking interface. The editor does not use it, so the body
    ''' is empty.
    ''' </summary>
    Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As EldeLin.enuSymbolType) Implements EldeLin.IDockable.Initialize
        Dim sNativeStack As String = String.Empty
        Try

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Symbol, Country and Exchange always return "", and SymbolType returns the not-set value,
    ''' because this window carries no symbol.
    ''' </summary>
    ReadOnly Property Symbol() As String Implements EldeLin.IDockable.Symbol
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return String.Empty

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ReadOnly Property Country() As String Implements EldeLin.IDockable.Country
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return String.Empty

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ReadOnly Property Exchange() As String Implements EldeLin.IDockable.Exchange
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return String.Empty

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ReadOnly Property SymbolType() As EldeLin.enuSymbolType Implements EldeLin.IDockable.SymbolType
        Get
            Dim sNativeStack As String = String.Empty
            Try
                Return EldeLin.enuSymbolType.enuSymbolTypeNotSet

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers, sNativeStack)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, False)
            End Try
        End Get
    End Property

#End Region

End Class
