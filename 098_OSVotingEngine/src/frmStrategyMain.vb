' Hosts a strategy flow-chart control in a dialog that works in one of two modes. InitEditMode
' sets it up for editing, and InitVoteProbeMode sets it up for stepping through probe results. The
' caller must run one of these before the form is shown, because both record the profile path that
' Load and Closed use to build a CIni for the window position. In edit mode, OK, Save As and
' closing the window all funnel through the Closing handler, which decides whether the control
' saves its changes. Most members simply forward to CtlStrategyFlowChart, which owns the strategy
' data.
Imports EldeLin
Imports OSUtility
Imports EldeLin.Constants
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.modCommon
Imports OSUtility.modUtilityMain
Imports EldeLin.SharedDatastore

Friend Class frmStrategyMain
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Passed to CStrategyManager.GetNewPath in cmdSaveAs_Click alongside the current strategy
    ''' name.
    ''' </summary>
    Friend Const ALLSTRATEGIES As String = "All Strategies"

    ''' <summary>
    ''' Set by both Init methods; Load and Closed open their CIni from it, so it must be assigned
    ''' before the form loads.
    ''' </summary>
    Private msProfilePath As String
    Private msResultsPath As String
    ''' <summary>
    ''' Records the dynamic-optimization flag as it was handed to InitEditMode.
    ''' </summary>
    Private mbDynamicOptimizedOrig As Boolean

    ''' <summary>
    ''' True only when InitEditMode received no parameter delegate; it selects the OK versus Close
    ''' caption in TranslateForm.
    ''' </summary>
    Private mbShowOK As Boolean

    Private moStrategyMain As CStrategyMain

    ''' <summary>
    ''' The caption follows mbShowOK only if this runs after InitEditMode has set that flag; before
    ''' that the flag is False and the button reads Close.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        If mbShowOK Then
            cmdOK.Text = TL("&OK")
        Else
            cmdOK.Text = TL("&Close")
        End If
        cmdSaveAs.Text = TL("&Save As")
        cmdCancel.Text = TL("&Cancel")
        cmdReports.Text = TL("&Reports")
        cmdZoomIn.Text = TL("Zoom I&n")
        cmdZoomOut.Text = TL("Zoom Ou&t")

        Me.ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(cmdSaveAs, TL("Save the strategy under a new name."))
        Me.ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(cmdZoomIn, TL("Zoom-in on the blocks."))
        Me.ToolTip1.SetToolTip(cmdZoomOut, TL("Zoom-out on the blocks."))
        Me.ToolTip1.SetToolTip(cmdReports, TL("Performance report for current strategy."))

    End Sub
    Private Sub frmStrategyMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Created from msProfilePath, so an Init method must already have run.
        Dim oIni As CIni
        Dim sNativeError As String = String.Empty

        Try
            oIni = New CIni(msProfilePath, "Ini")

            cmdZoomIn.Enabled = False

            ' Sharing and uploading are enabled from entitlement flags on goGlobals; HideControls
            ' may later hide these buttons anyway.
            cmdShareStrategy.Enabled = goGlobals.DalrizaClubMember OrElse goGlobals.DalrizaInternal
            cmdUploadStrategyToOmniFunds.Enabled = goGlobals.EntitledForOmniFundsPro

            ' The size passed to RestoreFormPosition is capped to the screen: on a 1280-wide
            ' screen it is 940x512, while on an 800-wide screen it becomes 780x512.
            Dim screenBounds As Rectangle = Screen.GetBounds(Me)
            If screenBounds.Width > 940 Then
                oIni.RestoreFormPosition(Me, Me.Location, New Size(940, 512))
            Else
                oIni.RestoreFormPosition(Me, Me.Location, New Size(screenBounds.Width - 20, 512))
            End If
            ' Disposed only on the success path; if an exception is filtered and logged first,
            ' this line is skipped.
            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            ' The When filter runs FilterNativeException before the stack unwinds, so it can
            ' capture native exception details into sNativeError; only when it returns True is the
            ' exception caught and logged here, otherwise it propagates. Every handler in this
            ' form uses the same pattern.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub frmStrategyMain_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Click
        Dim sNativeError As String = String.Empty

        Try
            ' Clicking the form background clears the selected block, and the invalidate repaints
            ' the panel so the selection highlight disappears.
            If Len(CtlStrategyFlowChart.BlockID) > 0 Then
                CtlStrategyFlowChart.BlockID = ""
                CtlStrategyFlowChart.pnlFlowChart.Invalidate()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub frmStrategyMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim sNativeError As String = String.Empty
        Dim n As MsgBoxResult
        Dim bSave As Boolean

        Try
            ' Saving is considered only in edit mode; probe mode closes without any prompt.
            If CtlStrategyFlowChart.EditMode Then
                ' Cancel covers the Cancel button and also closing a modal dialog through its
                ' title-bar box, so unsaved edits are caught either way.
                If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
                    ' With no changes there is no prompt, bSave stays False, and the form simply
                    ' closes with Cancel.
                    If IsStrategyDirty() Then
                        n = MsgBox(TL("Would you like to save the changes?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, TL("Save Strategy Changes"))

                        If n = MsgBoxResult.Cancel Then
                            ' Cancelling the prompt keeps the form open and leaves everything
                            ' unchanged.
                            e.Cancel = True
                            Exit Sub
                        ElseIf n = MsgBoxResult.Yes Then
                            bSave = True
                        End If
                    End If
                ElseIf Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
                    ' OK (also set by Save As) saves without asking.
                    bSave = True
                End If

                If bSave Then
                    ' SaveChanges returns a MsgBoxResult. Cancel keeps the form open, Yes turns
                    ' the result into OK, and any other answer, such as No, turns it into Cancel
                    ' so the caller discards the edits.
                    n = CtlStrategyFlowChart.SaveChanges()

                    If n = MsgBoxResult.Cancel Then
                        e.Cancel = True
                    ElseIf n = MsgBoxResult.Yes Then
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Else
                        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub frmStrategyMain_Closed(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        Dim sNativeError As String = String.Empty
        Dim oIni As CIni = Nothing

        Try
            ' With no profile path, oIni stays Nothing, and Terminate receives Nothing.
            If Len(msProfilePath) > 0 Then
                oIni = New CIni(msProfilePath, "Ini")
            End If

            CtlStrategyFlowChart.Terminate(oIni)

            oIni.SaveFormPosition(Me)
            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sNativeError As String = String.Empty

        Try
            ' Setting OK before Close makes the Closing handler save the edits.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Me.Close()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeError As String = String.Empty

        Try
            ' Cancel makes the Closing handler prompt only if IsStrategyDirty reports changes.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

            Me.Close()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub

    Private Sub cmdSaveAs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSaveAs.Click
        Dim sNewStrategyPath As String = Nothing
        Dim sNewStrategyName As String = Nothing
        Dim sMsg As String
        Dim sNativeError As String = String.Empty

        Try
            ' A non-empty message means validation found problems. Only an explicit Yes continues;
            ' No and Cancel both abort the save.
            sMsg = CtlStrategyFlowChart.ValidateStrategy()

            If Len(sMsg) > 0 Then
                If (MsgBox(sMsg & vbCrLf & vbCrLf & TL("Would you like to save anyway?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNoCancel Or MsgBoxStyle.DefaultButton1, TL("Invalid Strategy")) = _
                    MsgBoxResult.Yes) = False Then

                    Exit Sub
                End If
            End If

            ' GetNewPath returns False when no new path is chosen, and the form then stays open
            ' unchanged. On success the new path and name are pushed into the control before
            ' closing. Closing with OK then runs SaveChanges through the Closing handler, so the
            ' strategy is written under the new identity.
            If CStrategyManager.GetNewPath(CtlStrategyFlowChart.StrategyName, ALLSTRATEGIES, sNewStrategyPath, sNewStrategyName) Then
                CtlStrategyFlowChart.StrategyPath = sNewStrategyPath
                CtlStrategyFlowChart.StrategyName = sNewStrategyName
                CtlStrategyFlowChart.SaveTimeframes()
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub

    Private Sub cmdZoomIn_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomIn.Click
        Dim sNativeError As String = String.Empty

        Try
            ' Both Enabled flags are passed ByRef as properties, so the control can write back
            ' whether further zooming in or out is possible.
            CtlStrategyFlowChart.ZoomIn(cmdZoomIn.Enabled, cmdZoomOut.Enabled)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub cmdZoomOut_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdZoomOut.Click
        Dim sNativeError As String = String.Empty

        Try
            CtlStrategyFlowChart.ZoomOut(cmdZoomIn.Enabled, cmdZoomOut.Enabled)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub cmdReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdReports.Click
        Dim oTfs As System.Collections.SortedList
        Dim asStrategies() As String
        Dim sNativeError As String = String.Empty

        Try
            Dim frmReports As New MiviVio.frmReportSetup
            oTfs = CtlStrategyFlowChart.TimeframesCollection
            ' The report covers only the strategy being edited: a one-element array holding its
            ' current name, with default analysis settings.
            ReDim asStrategies(0)
            asStrategies(0) = CtlStrategyFlowChart.StrategyName

            frmReports.Initialize(msProfilePath, CtlStrategyFlowChart.ProfileName, asStrategies, oTfs, New EldeLin.TypeAnalyzeSettings())
            frmReports.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
            ' explicitly here.
            frmReports.Dispose()

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub

    Private Sub cmdProbeNext_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProbeNext.Click
        Dim sNativeError As String = String.Empty

        Try
            ' The window title is passed along to the control's probing step; ProbeBack below does
            ' the same.
            CtlStrategyFlowChart.ProbeNext(Me.Text)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Private Sub cmdProbeBack_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdProbeBack.Click
        Dim sNativeError As String = String.Empty

        Try
            CtlStrategyFlowChart.ProbeBack(Me.Text)

        Catch ex As Exception When FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeError)

            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeError, True)

        End Try
    End Sub
    Public Sub InitVoteProbeMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal oTree As CVotingTree, _
                ByVal sProfileName As String, ByVal sStrategyName As String, _
                ByVal colAllTimeFrames As System.Collections.SortedList, _
                ByVal colEnabledTimeframes As System.Collections.SortedList, _
                ByVal bAllTimeframes As Boolean, ByVal bDynOptimized As Boolean, _
                ByVal sTitle As String, ByVal oDP As CNSDPBase, _
                ByVal oSignals As CVotingSignalsBase, ByVal oSymbol As INSSymbol, _
                ByVal oResult As CVotingResultBase, ByVal nRec As Integer, ByVal tSettings As TypeAnalyzeSettings)

        Me.Text = sTitle

        ' The final argument is Nothing. The results path is handed to the control, but in this
        ' mode it is not stored in msResultsPath.
        CtlStrategyFlowChart.InitVoteProbeMode(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, _
                sStrategyName, colAllTimeFrames, colEnabledTimeframes, bAllTimeframes, bDynOptimized, oDP, oSignals, _
                oSymbol, oResult, nRec, tSettings, Nothing)
        msProfilePath = sProfilePath

        ' Sizes the window so the right margin matches the left one: a control with Left 8 and
        ' Width 900 gives a form Width of 916.
        Me.Width = CtlStrategyFlowChart.Width + CtlStrategyFlowChart.Left * 2

        ' Probe mode shows the probe buttons and hides upload and share.
        HideControls(True)

    End Sub

    Public Sub InitEditMode(ByVal oStrategyMain As CStrategyMain, ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal oTree As CVotingTree, _
                ByVal sProfileName As String, ByVal sStrategyName As String, ByVal colAllTimeFrames As System.Collections.SortedList, _
                ByVal colEnabledTimeFrames As System.Collections.SortedList, _
                ByVal bAllTimeFrames As Boolean, _
                ByVal sSetup As String, ByVal sTemplate As String, _
                ByVal bDynOptimized As Boolean, _
                ByVal sNotes As String, ByVal sTitle As String, ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock)

        ' Kept for the lifetime of this dialog; the other state lives in the control.
        moStrategyMain = oStrategyMain

        CtlStrategyFlowChart.InitEditMode(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, _
                        colAllTimeFrames, colEnabledTimeFrames, bAllTimeFrames, sSetup, sTemplate, bDynOptimized, sNotes, _
                        sTitle, delAddParam, delAddBlock)

        mbDynamicOptimizedOrig = bDynOptimized
        Me.Text = sTitle
        msProfilePath = sProfilePath
        msResultsPath = sResultsPath
        ' Without a parameter delegate the main button reads OK; with one it reads Close.
        If delAddParam Is Nothing Then
            mbShowOK = True
        Else
            mbShowOK = False
        End If

        ' The minimum size is the control's size plus 65 pixels of height.
        Me.MinimumSize = New System.Drawing.Size(CtlStrategyFlowChart.Width, CtlStrategyFlowChart.Height + 65)

        ' Either delegate switches to the reduced button set. With neither delegate, Save As,
        ' Cancel and Reports stay at their designer visibility.
        If Not delAddParam Is Nothing Or Not delAddBlock Is Nothing Then
            HideControls(False)
        End If
    End Sub
    Public Shared Sub GetBlockSignal(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nRec As Integer, ByRef nFirstSig As enuSignals, ByRef nSecondSig As enuSignals)

        ' Shared, so it works without a form instance. The signals are returned through the ByRef
        ' arguments.
        ctlStrategyFlowChart.GetBlockSignal(oDP, oSignals, nRec, nFirstSig, nSecondSig)

    End Sub
    ''' <summary>
    ''' These read-only properties return the control's current values, so they reflect edits made
    ''' in the dialog.
    ''' </summary>
    Friend ReadOnly Property AllTimeframes() As Boolean
        Get
            Return CtlStrategyFlowChart.AllTimeframes
        End Get
    End Property
    Friend ReadOnly Property DynamicOptimization() As Boolean
        Get
            Return CtlStrategyFlowChart.DynamicOptimization
        End Get
    End Property
    Friend ReadOnly Property Notes() As String
        Get
            Return CtlStrategyFlowChart.Notes
        End Get
    End Property
    Friend ReadOnly Property Setup() As String
        Get
            Return CtlStrategyFlowChart.Setup
        End Get
    End Property
    Friend ReadOnly Property ChartTemplate() As String
        Get
            Return CtlStrategyFlowChart.ChartTemplate
        End Get
    End Property

    ''' <summary>
    ''' The control fills all three ByRef arguments; callers normally read them after the dialog
    ''' closes with OK.
    ''' </summary>
    Public Sub GetValues(ByRef oTree As CVotingTree, ByRef sNewStrategyPath As String, ByRef sNotes As String)
        CtlStrategyFlowChart.GetValues(oTree, sNewStrategyPath, sNotes)
    End Sub
    Public Sub HideControls(ByVal bVoteProbe As Boolean)
        ' These three buttons are hidden in both modes. Only the probe, upload and share buttons
        ' depend on bVoteProbe.
        cmdSaveAs.Visible = False
        cmdCancel.Visible = False
        cmdReports.Visible = False

        cmdProbeNext.Visible = bVoteProbe
        cmdProbeBack.Visible = bVoteProbe
        cmdUploadStrategyToOmniFunds.Visible = Not bVoteProbe
        cmdUploadStrategy.Visible = Not bVoteProbe
        cmdShareStrategy.Visible = Not bVoteProbe

    End Sub
    ''' <summary>
    ''' A strategy counts as dirty if any block reports Dirty or if the block tree no longer
    ''' compares equal to the original. Every block is visited, with no short-circuit. With an empty
    ''' collection, only the tree comparison decides.
    ''' </summary>
    Private Function IsStrategyDirty() As Boolean
        Dim n As Boolean
        Dim oColl As System.Collections.SortedList

        oColl = CtlStrategyFlowChart.BlockTree.GetStrategies()
        For Each s As CStrategyBlockBase In oColl.Values
            n = n Or s.Dirty
        Next s

        ' Any non-zero CompareTo result counts as a change, which catches added, removed or moved
        ' blocks even when no block itself is marked Dirty.
        n = n Or (CtlStrategyFlowChart.BlockTree.CompareTo(CtlStrategyFlowChart.OriBlockTree) <> 0)

        Return n
    End Function
    ''' <summary>
    ''' TestAddingBlock and the two Test methods after it forward directly to the control with their
    ''' arguments unchanged.
    ''' </summary>
    Public Sub TestAddingBlock(ByVal sProgID As String)

        CtlStrategyFlowChart.TestAddingBlock(sProgID)

    End Sub
    Public Sub TestDeletingBlock(ByVal sBlockID As String)
        CtlStrategyFlowChart.TestDeletingBlock(sBlockID)
    End Sub
    Public Sub TestMovingBlock(ByVal sBlockID As String, ByVal sStartChild As String, ByVal sStartParent As String, ByVal sLastChild As String, ByVal sLastParent As String)
        CtlStrategyFlowChart.TestMovingBlock(sBlockID, sStartChild, sStartParent, sLastChild, sLastParent)
    End Sub

End Class
