' Edits the settings of a consensus block and keeps its stored research data consistent with them.
' Initialize loads the inputs, target and matrix settings into three embedded editor controls and
' checks the database for trained matrices, mining statistics and data samples. On OK, the change
' flags decide which of these stored items are now stale; the user confirms, then both boolean
' variants of each are deleted and the database is compacted. GetValues reads the edited state
' back, and MatrixReset reports whether stored data was deleted; Initialize must run first because
' OK, Reset and GetValues use the path, ID and matrices it stores.
Imports System.Runtime.InteropServices
Imports EldeLin
Imports OSUtility
Imports OSConsensusMatrixSolver

Friend Class frmBlockConsensusSettings
    Inherits EldeLin.frmBase

    Private msPath As String
    Private msUniqueID As String
    Private msVBABaseName As String
    ''' <summary>
    ''' Set when a change makes the trained matrices stale; OK combines it with the editor controls'
    ''' own dirty flags.
    ''' </summary>
    Private mbDirty As Boolean
    Private moLongMatrix As CMatrix
    Private moShortMatrix As CMatrix
    Private mbResearch As Boolean
    ''' <summary>
    ''' The three existence flags below are refreshed only by CheckExistance and drive the deletion
    ''' prompt and the Reset button.
    ''' </summary>
    Private mbMatrixExist As Boolean
    Private mbStatsExist As Boolean
    Private mbSamplesExist As Boolean
    ''' <summary>
    ''' Set once OK or Reset deletes stored data, and exposed through MatrixReset; Initialize clears
    ''' it.
    ''' </summary>
    Private mbMatrixReset As Boolean
    Private mbNeedNewSamples As Boolean
    Private mbShowLong As Boolean
    Private mbInitialized As Boolean
    ''' <summary>
    ''' When not Nothing, the dialog acts as a parameter editor: OK reads Close, Cancel is hidden,
    ''' Reset is disabled and Train is forced on.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Private Const BLOCK_NAME As String = "Consensus Block"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Consensus Settings")
        ' Button captions depend on the delegate field, which Initialize sets.
        If mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
        End If
        cmdReset.Text = TL("Reset")
        chkRetrain.Text = TL("Train")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdReset, TL("Delete the trained matrices."))
        ToolTip1.SetToolTip(chkRetrain, TL("Enable this network for training."))
    End Sub

    Protected Overrides Sub InitializeNSComponents()
        ' The editor controls take their size and position from placeholder labels; the AI editor
        ' copies parent, geometry, anchor and dock so it fills the label's place.
        ctlAITarget1.SetControlSize(lblctlAITarget)
        ctlMatrixSettings1.SetControlSize(lblctlMatrixSettings)
        ctlAIEditor1.Parent = lblctlAIEditor.Parent
        ctlAIEditor1.Width = lblctlAIEditor.Width
        ctlAIEditor1.Height = lblctlAIEditor.Height
        ctlAIEditor1.Location = lblctlAIEditor.Location
        ctlAIEditor1.Anchor = lblctlAIEditor.Anchor
        ctlAIEditor1.Dock = lblctlAIEditor.Dock
    End Sub

    Private Sub frmBlockConsensusSettings_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        Dim sNativeInfo As String = String.Empty
        Try
            ' Len returns 0 for Nothing, so an uninitialized form skips this; the CIni object is
            ' created and disposed straight away.
            If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
                Dim oIni As New CIni(msPath, msUniqueID)
                oIni.Dispose()
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sNativeInfo As String = String.Empty
        Dim bContinue As Boolean
        Dim colInputs As Collection = Nothing
        Try
            ' A read-only block closes as Cancel without validating or deleting anything.
            If mbBlockReadOnly Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            ctlAIEditor1.GetValues(colInputs)
            ' An empty input list keeps the form open, so no deletion happens.
            If colInputs.Count = 0 Then
                MsgBox(TL("No variables were specified!"), MsgBoxStyle.Exclamation, TL(BLOCK_NAME))
                Exit Sub
            End If

            If ValidateInput() Then
                ' Samples are stale if inputs were added earlier, the target changed or the matrix
                ' settings need new samples; mining is needed whenever samples are, and mbDirty
                ' absorbs every change so the matrices are dropped too.
                mbNeedNewSamples = mbNeedNewSamples Or ctlAITarget1.Dirty Or ctlMatrixSettings1.NeedSamples
                Dim bNeedMining As Boolean = mbNeedNewSamples Or ctlMatrixSettings1.NeedMining
                mbDirty = mbDirty Or mbNeedNewSamples Or ctlAITarget1.Dirty Or ctlMatrixSettings1.Dirty

                ' Lists only items that exist and are stale. With all three: "delete the trained
                ' matrices, data mining statistics, and data samples," whose trailing comma is
                ' then cut and ".  Are you sure?" appended.
                Dim sMessage As String = TL("The changes you have made require that you delete the")
                If mbMatrixExist And mbDirty Then
                    sMessage &= TL(" trained matrices,")
                End If
                If mbStatsExist And bNeedMining Then
                    ' " and" goes before statistics only when they are the last item, that is,
                    ' when matrices precede them and no samples follow.
                    If mbMatrixExist And mbDirty And Not (mbSamplesExist And mbNeedNewSamples) Then
                        sMessage &= " and"
                    End If
                    sMessage &= TL(" data mining statistics,")
                End If
                If mbSamplesExist And mbNeedNewSamples Then
                    ' And binds tighter than Or, so this reads as (matrices listed) Or (statistics
                    ' listed).
                    If mbMatrixExist And mbDirty Or mbStatsExist And bNeedMining Then
                        sMessage &= " and"
                    End If
                    sMessage &= TL(" data samples,")
                End If
                ' Drops the final character, the comma after the last listed item; if nothing was
                ' listed the prompt below is never shown.
                sMessage = sMessage.Substring(0, sMessage.Length - 1)
                sMessage &= TL(".  Are you sure?")

                ' The user is asked only when something that exists would be deleted; otherwise
                ' the changes are accepted without a prompt.
                If mbMatrixExist And mbDirty Or mbStatsExist And bNeedMining Or mbSamplesExist And mbNeedNewSamples Then
                    bContinue = MsgBox(sMessage, MsgBoxStyle.OkCancel, TL(BLOCK_NAME)) = MsgBoxResult.Ok
                Else
                    bContinue = True
                End If

                If bContinue Then
                    ' Each deletion covers both the True and False variants, whether or not the
                    ' data existed.
                    If mbDirty Then
                        CMatrix.DeleteMatrix(msPath, msUniqueID, True)
                        CMatrix.DeleteMatrix(msPath, msUniqueID, False)
                    End If
                    If bNeedMining Then
                        CMatrix.DeleteStats(msPath, msUniqueID, True)
                        CMatrix.DeleteStats(msPath, msUniqueID, False)
                    End If
                    If mbNeedNewSamples Then
                        CMatrix.DeleteSamples(msPath, msUniqueID, True)
                        CMatrix.DeleteSamples(msPath, msUniqueID, False)
                    End If
                    ' After any deletion the database is compacted, the reset is recorded, and
                    ' Train is checked if matrices existed so they get rebuilt.
                    If mbDirty Or bNeedMining Or mbNeedNewSamples Then
                        modDBUtils.DBCompact(msPath)
                        mbMatrixReset = True
                        If mbMatrixExist Then
                            chkRetrain.Checked = True
                        End If
                    End If
                    ' Setting DialogResult to OK lets the caller read the values through
                    ' GetValues.
                    Me.DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeInfo As String = String.Empty
        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user delete any existing item on demand, without changing settings.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdReset.Click
        Dim sNativeInfo As String = String.Empty
        Dim bMatrix As Boolean
        Dim bStats As Boolean
        Dim bSamples As Boolean
        Try
            Dim oMatrix As New CMatrix
            Dim frmReset As New frmMatrixReset
            ' The reset dialog receives the current existence flags and returns which items the
            ' user chose to delete.
            frmReset.Initialize(mbMatrixExist, mbStatsExist, mbSamplesExist)
            If frmReset.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                frmReset.GetValues(bMatrix, bStats, bSamples)
                If bMatrix Then
                    CMatrix.DeleteMatrix(msPath, msUniqueID, True)
                    CMatrix.DeleteMatrix(msPath, msUniqueID, False)
                    ' The in-memory matrices are reset as well as the stored ones, so the caller
                    ' does not keep the old training.
                    moLongMatrix.ResetMatrix()
                    moShortMatrix.ResetMatrix()
                End If
                If bStats Then
                    CMatrix.DeleteStats(msPath, msUniqueID, True)
                    CMatrix.DeleteStats(msPath, msUniqueID, False)
                End If
                If bSamples Then
                    CMatrix.DeleteSamples(msPath, msUniqueID, True)
                    CMatrix.DeleteSamples(msPath, msUniqueID, False)
                End If
                ' Refreshes the flags and hides Reset once nothing is left to delete.
                CheckExistance()
                ' Set after any OK on the reset dialog, even if no item was chosen; Train is
                ' checked only if something was.
                mbMatrixReset = True
                chkRetrain.Checked = bMatrix Or bStats Or bSamples
            End If
            frmReset.Dispose()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Adding an input changes the long matrix's input count and reapplies the automatic matrix
    ''' settings. It also marks samples and matrices stale, so the next OK asks to delete them.
    ''' </summary>
    Private Sub tdbAIEditor_AddNewInput() Handles ctlAIEditor1.AddNewInput
        Dim sNativeInfo As String = String.Empty
        Dim colInputs As Collection = Nothing
        Try
            ctlAIEditor1.GetValues(colInputs)
            moLongMatrix.Inputs = CShort(modMiningUtils.CountInputs(colInputs, True))
            ctlMatrixSettings1.SetAutomaticSettings()
            mbNeedNewSamples = True
            mbDirty = True
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try
    End Sub

    Public Sub Initialize(ByVal sPath As String,
                          ByVal sUniqueID As String,
                          ByVal colInputs As Collection,
                          ByVal oStopNBar As CStopBase,
                          ByVal oStopNPP As CStopBase,
                          ByVal nTargetType As CMatrix.enuTargetType,
                          ByVal bRetrain As Boolean,
                          ByVal oLongMatrix As CMatrix,
                          ByVal oShortMatrix As CMatrix,
                          ByVal sVBABaseName As String,
                          ByVal fParameter As Single,
                          ByVal sVBATargetLong As String,
                          ByVal sVBATargetShort As String,
                          ByVal bResearch As Boolean,
                          ByVal bCollect As Boolean,
                          ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        ' Fixed bar count passed to the target editor.
        Dim nBars As Integer = 10

        mdelAddParam = delAddParam
        msPath = sPath
        msUniqueID = sUniqueID
        mbMatrixReset = False
        msVBABaseName = sVBABaseName
        moLongMatrix = oLongMatrix
        moShortMatrix = oShortMatrix
        mbResearch = bResearch

        ' The editors are keyed by the database file name without extension, plus the VBA base
        ' name with an "Input" or "Target" suffix.
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, OSUtility.enuAIType.eConditionalLearning, False, False, True, False, False, Nothing, mdelAddParam)
        ctlAITarget1.Initialize(System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Target", oStopNBar, oStopNPP, CInt(nTargetType), False, True, fParameter, sVBATargetLong, sVBATargetShort, nBars, False, 0.0F, False, 0.0F, mdelAddParam)
        ' The matrix settings control is loaded from the long matrix only; GetValues later copies
        ' its settings into both matrices.
        ctlMatrixSettings1.Initialize(oLongMatrix, True, mbResearch, mdelAddParam)

        CheckExistance()

        chkRetrain.Checked = bRetrain
        If bResearch Then
            chkCollect.Checked = bCollect
        End If
        ' The Collect checkbox is shown only in research mode, and its value is restored only
        ' then.
        chkCollect.Visible = bResearch

        ' In delegate mode training is always on and cannot be turned off or reset here.
        If mdelAddParam IsNot Nothing Then
            cmdReset.Enabled = False
            chkRetrain.Checked = True
            chkRetrain.Enabled = False
        End If

        ' Cleared last so the dialog opens with no pending changes.
        mbDirty = False
        mbInitialized = True
    End Sub

    ''' <summary>
    ''' Opens the Jet database at msPath, records whether matrices, statistics and samples exist for
    ''' msUniqueID, and closes the connection.
    ''' </summary>
    Private Sub CheckExistance()
        Dim oMatrix As New CMatrix
        Dim oResearch As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oResearch.Open()

        mbMatrixExist = oMatrix.CheckMatrixExistance(oResearch, msUniqueID, False, False)
        mbStatsExist = oMatrix.CheckStatsExistance(oResearch, msUniqueID, False, False)
        mbSamplesExist = oMatrix.CheckDataExistance(oResearch, msUniqueID, False, False)

        oResearch.Close()
        oResearch.Dispose()

        ' Reset is shown only when at least one item exists.
        cmdReset.Visible = mbMatrixExist Or mbStatsExist Or mbSamplesExist
        oMatrix = Nothing
    End Sub

    Private Sub CopyTable(ByVal oConn As CADOConnection, ByVal sTableLong As String, ByVal sTableShort As String)
        ' Copies the long table under the short name only if the long table exists and the short
        ' one does not, so an existing short table is never overwritten.
        If oConn.TableExists(sTableLong) And Not oConn.TableExists(sTableShort) Then
            oConn.CopyTable(msPath, sTableLong, sTableShort)
        End If
    End Sub

    Public Sub GetValues(ByRef colInputs As Collection,
                         ByRef oStopNBar As CStopBase,
                         ByRef oStopNPP As CStopBase,
                         ByRef nTargetType As CMatrix.enuTargetType,
                         ByRef bRetrain As Boolean,
                         ByRef oLongMatrix As CMatrix,
                         ByRef oShortMatrix As CMatrix,
                         ByRef fParameter As Single,
                         ByRef sVBATargetLong As String,
                         ByRef sVBATargetShort As String,
                         ByRef bCollect As Boolean)
        Dim nTarget As Integer
        Dim nBars As Integer

        ctlAIEditor1.GetValues(colInputs)
        ctlAITarget1.GetValues(oStopNBar, oStopNPP, nTarget, fParameter, sVBATargetLong, sVBATargetShort, nBars, False, 0.0F, False, 0.0F)
        ' Both matrices get the same settings from the one control; only their input counts
        ' differ.
        ctlMatrixSettings1.GetValues(oLongMatrix)
        ctlMatrixSettings1.GetValues(oShortMatrix)

        ' CountInputs is called with True for the long matrix and False for the short one.
        oLongMatrix.Inputs = CShort(modMiningUtils.CountInputs(colInputs, True))
        oShortMatrix.Inputs = CShort(modMiningUtils.CountInputs(colInputs, False))

        ' The target editor returns an integer, which is cast back to the enum; the bar count it
        ' returns is discarded.
        nTargetType = CType(nTarget, CMatrix.enuTargetType)
        bRetrain = chkRetrain.Checked
        bCollect = chkCollect.Checked
    End Sub

    Private Function ValidateInput() As Boolean
        ' The matrix settings are checked only if the target passes; either failure keeps the
        ' dialog open.
        If Not ctlAITarget1.ValidateInput() Then
            ValidateInput = False
        ElseIf Not ctlMatrixSettings1.ValidateInput(True) Then
            ValidateInput = False
        Else
            ValidateInput = True
        End If
    End Function

    ''' <summary>
    ''' Lets the caller find out after closing whether stored training data was deleted.
    ''' </summary>
    Friend ReadOnly Property MatrixReset() As Boolean
        Get
            Return mbMatrixReset
        End Get
    End Property

End Class
