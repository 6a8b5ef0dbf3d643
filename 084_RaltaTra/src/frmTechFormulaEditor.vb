' Hosts a syntax-aware formula editor inside grpTechnicalFormula and hands the applied formula
' text to listeners through ApplyTechnicalRuleChange. Initialize must run before FormulaText is
' read or set, because both go through the editor control it creates. msAppliedFormulaText keeps
' the text last loaded or applied, and the close button compares it with the editor contents to
' decide whether to ask about unapplied changes. Apart from the FormulaText setter, each member
' routes exceptions through the shared native-exception filter and logger.
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Imports Editor
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSUtility.modAppUtils

Public Class frmTechFormulaEditor


    Public Event ApplyTechnicalRuleChange(ByVal sNewRuleText As String)

    Private WithEvents txtTechnicalFormulaIDE As TextEditorControl
    Private masTechnicalLanguageDll() As String
    ''' <summary>
    ''' Baseline for the unsaved-changes check: set on load and after a successful apply.
    ''' </summary>
    Private msAppliedFormulaText As String

    Public Property FormulaText() As String

        Get
            Dim sReturn As String
            Dim sNativeExceptionInfo As String = String.Empty

            Try 
                sReturn = txtTechnicalFormulaIDE.Text
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                    sNativeExceptionInfo, False)
            End Try

            ' If reading the editor fails, the error is logged and the unassigned sReturn comes
            ' back as Nothing.
            Return sReturn
        End Get

        Set(ByVal value As String)
            ' Loading text also resets the baseline, so freshly loaded text never counts as a
            ' change.
            msAppliedFormulaText = value
            txtTechnicalFormulaIDE.Text = value
        End Set
    End Property

    Private Sub frmTechFormulaEditor_Activated(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sNativeExceptionInfo As String = String.Empty

        Try

            txtTechnicalFormulaIDE.Focus()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, True)
        End Try
    End Sub

    Public Sub Initialize()
        Dim sNativeExceptionInfo As String = String.Empty

        Try

            ' Guard so repeated calls do not add a second editor to the group box.
            If txtTechnicalFormulaIDE Is Nothing Then
                txtTechnicalFormulaIDE = New TextEditorControl(True, AppPath, masTechnicalLanguageDll)
                grpTechnicalFormula.Controls.Add(txtTechnicalFormulaIDE)
                ' Layout is applied after the control joins its parent, so sizing reads the group
                ' box's current dimensions.
                InitializeEditorControl(txtTechnicalFormulaIDE, grpTechnicalFormula)
                txtTechnicalFormulaIDE.Show()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, False)
        End Try
    End Sub
    <CLSCompliant(False)> _
    Public Sub InitializeEditorControl(ByRef txtIDEControl As TextEditorControl, ByVal ctlParentControl As Control)
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            With txtIDEControl
                .Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right Or System.Windows.Forms.AnchorStyles.Top
                .IsIconBarVisible = True
                .Location = New System.Drawing.Point(10, 20)
                .ShowVRuler = True
                ' Leaves a 10-pixel margin at each side and 20 at the bottom, matching the (10,
                ' 20) location; a 400 x 300 group box gives a 380 x 260 editor.
                .Size = New System.Drawing.Size(ctlParentControl.Width - 20, ctlParentControl.Height - 40)
                .TabStop = False
                .TextEditorProperties.VerticalRulerRow = 599
                .ShowHRuler = False
                .ShowVRuler = True
                .Intellisense()
                .ShowLineNumbers = False
                .AutoScrollMargin = New System.Drawing.Size(0, 0)
                ' Margin is half the control's size, so a 380 x 260 editor gets an auto-scroll
                ' margin of 190 x 130.
                .SetAutoScrollMargin(CInt(.Width / 2), CInt(.Height / 2))
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, False)
        End Try
    End Sub

    Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdApply.Click
        Dim sNativeExceptionInfo As String = String.Empty
        Dim hWnd As IntPtr

        Try

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            Try
                ' gnAppWindow is cleared while listeners handle the event, and the Finally block
                ' restores it and the cursor even if a handler throws.
                hWnd = gnAppWindow
                gnAppWindow = System.IntPtr.Zero

                RaiseEvent ApplyTechnicalRuleChange(FormulaText)
            Finally
                gnAppWindow = hWnd
                System.Windows.Forms.Cursor.Current = Cursors.Default

            End Try

            ' Reached only if raising the event did not throw, so a failed apply keeps the old
            ' baseline and the change still counts as pending.
            msAppliedFormulaText = FormulaText

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, True)
        End Try
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim sNativeExceptionInfo As String = String.Empty

        Dim iResult As DialogResult

        Try

            ' Trim makes leading or trailing whitespace edits not count as changes; when the texts
            ' match, nothing is done here.
            If msAppliedFormulaText.Trim <> FormulaText.Trim Then
                iResult = MessageBox.Show(TL("Do you want to apply changes to this formula?"), _
                    "Technical Formula Editor", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, _
                    MessageBoxDefaultButton.Button1)
                Select Case iResult
                    Case DialogResult.Yes
                        ' Yes applies the text before the form's result takes effect.
                        DialogResult = DialogResult.OK
                        RaiseEvent ApplyTechnicalRuleChange(FormulaText)
                    Case DialogResult.No
                        DialogResult = DialogResult.Cancel
                    Case DialogResult.Cancel
                        ' Cancel clears DialogResult so the form stays open and returns focus to
                        ' the editor.
                        DialogResult = DialogResult.None
                        Me.txtTechnicalFormulaIDE.Focus()
                End Select
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeExceptionInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & _
                                sNativeExceptionInfo, True)
        End Try
    End Sub


End Class
