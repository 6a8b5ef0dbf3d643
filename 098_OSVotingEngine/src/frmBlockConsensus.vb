''' <summary>
''' Dialog for a pair of long and short consensus matrices stored in a Jet database, where the user
''' sets the long and short cutoffs and the filter type. The caller passes all settings into
''' Initialize, which fills the controls, loads the list of trained symbols and draws the info text
''' and certainty curves. GetValues hands the edited values back, and ResetLong and ResetShort
''' report whether the settings dialog asked for a matrix reset. The Settings and Analyze buttons
''' open child dialogs that receive the same member state and write it back, after which
''' DisplayInfo, DisplayCurves and EnablePostTrainingAnalisis refresh the view. When an
''' add-parameter delegate is supplied, settings and symbol choice are locked, and clicking a field
''' reports it through the delegate instead.
''' </summary>
Friend Class frmBlockConsensus
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Created in code rather than by the designer; InitializeNSComponents sizes it from a
    ''' placeholder label.
    ''' </summary>
    Private ctlCurvePlot1 As New OSUtility.ctlCurvePlot
    ''' <summary>
    ''' Placed over the lblctlAIEditor placeholder by copying its parent, size, location, anchor and
    ''' dock.
    ''' </summary>
    Private ctlAIEditor1 As New ctlAIEditor

#Region "Member Variables"
    ''' <summary>
    ''' Also the Data Source of every Jet connection the form opens, and the base of the log file
    ''' names built in cmdDeleteLog_Click.
    ''' </summary>
    Private msPath As String                'path to the database that contains the matrix
    ''' <summary>
    ''' Passed to every matrix query so that only rows of this run are read, and appended to the log
    ''' file names.
    ''' </summary>
    Private msUniqueID As String            'results from a particular data mining run

    Private msVBABaseName As String         'needed for VBA callbacks
    Private mdsData As DataSet              'data to use for data mining
    Private mdtSystemParams As DataTable    'current system session
    Private mcolInputs As Collection        'inputs determined through forward selection

    ''' <summary>
    ''' Held only to be passed to the settings dialog and handed back by GetValues.
    ''' </summary>
    Private moStopNBar As EldeLin.CStopBase          'signal valid for this many bars
    Private moStopNPP As EldeLin.CStopBase           'stops when it has made this much profit at this trade entry/exit combination

    Private mnTargetType As OSConsensusMatrixSolver.CMatrix.enuTargetType                    'target to train for
    ''' <summary>
    ''' Passed to and from the settings dialog; this form does not read it.
    ''' </summary>
    Private mbRetrain As Boolean           'Recalculate the matrix from scratch

    ''' <summary>
    ''' Once set by the settings dialog, it stays True for the life of the form because
    ''' cmdEditSettings_Click only ORs new values into it.
    ''' </summary>
    Private mbResetLong As Boolean          'reset the matrix info to not yet exists
    Private mbResetShort As Boolean         'reset the matrix info to not yet exists

    ''' <summary>
    ''' Also used for database queries that cover both sides, such as GetNetworkInfo,
    ''' CheckMatrixExistance and GetTrainedNets.
    ''' </summary>
    Private moLongMatrix As OSConsensusMatrixSolver.CMatrix    'matrix for longs
    Private moShortMatrix As OSConsensusMatrixSolver.CMatrix   'matrix for shorts

    ''' <summary>
    ''' Nothing until InitSymbols picks one; stays Nothing when the matrix is global or has no path,
    ''' and every display call then passes Nothing as the symbol.
    ''' </summary>
    Private msSymbol As String              'symbol the Consensus solver is using currently (e.g., MSFT, NOK, ...)
    Private mfParameter As Single           'Parameter for the Consensus
    Private msVBATargetLong As String        'VBA code to calculate the target for longs
    Private msVBATargetShort As String       'VBA code to calculate the target for shorts

    ''' <summary>
    ''' Guards lstSymbol_SelectedIndexChanged so that list changes made while Initialize fills the
    ''' form do not trigger refreshes before all fields are set.
    ''' </summary>
    Private mbInitialized As Boolean        'true after the form is initialized

    ''' <summary>
    ''' Backs the Score/Target filter choice; in parameter mode the filter list is forced back to
    ''' this value.
    ''' </summary>
    Private mbTargetCutoff As Boolean
    Private mbResearch As Boolean
    Private mbCollect As Boolean

    Private mnClusterMethod As CBlockConsensus.enuClusterMethod

    ''' <summary>
    ''' When not Nothing, the form is in parameter mode: clicks on cutoff and filter fields are
    ''' reported through it and the OK button only closes.
    ''' </summary>
    Private mdelAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter
#End Region

    ''' <summary>
    ''' Sets up the code-created controls by copying the layout of placeholder labels, so they size
    ''' and anchor like those labels.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        'So that the plot lables appear in the correct place when resizing the form they need to be reset.
        ctlCurvePlot1.SetControlSize(Me.lblctlCurvePlot1)

        ctlAIEditor1.Parent = Me.lblctlAIEditor.Parent
        ctlAIEditor1.Width = Me.lblctlAIEditor.Width
        ctlAIEditor1.Height = Me.lblctlAIEditor.Height
        ctlAIEditor1.Location = Me.lblctlAIEditor.Location
        ctlAIEditor1.Anchor = Me.lblctlAIEditor.Anchor
        ctlAIEditor1.Dock = Me.lblctlAIEditor.Dock

    End Sub

    ''' <summary>
    ''' In parameter mode OK becomes Close and Cancel and Analyze are hidden, because nothing is
    ''' returned to the caller in that mode.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = EldeLin.modLocalize.TL("Consensus")
        Me.fraFilter.Text = EldeLin.modLocalize.TL("Filter")
        Me.fraMatrixInfo.Text = EldeLin.modLocalize.TL("Consensus Information")
        Me.fraFitnessResults.Text = EldeLin.modLocalize.TL("Convergence Results")
        Me.lblCutoff.Text = EldeLin.modLocalize.TL("Long signals when")
        Me.lblGreater.Text = EldeLin.modLocalize.TL(">=")

        If mdelAddParam Is Nothing Then
            Me.cmdOK.Text = EldeLin.modLocalize.TL("&OK")
            Me.cmdCancel.Text = EldeLin.modLocalize.TL("&Cancel")
        Else
            Me.cmdOK.Text = EldeLin.modLocalize.TL("&Close")
            Me.cmdCancel.Visible = False
            Me.cmdAnalyze.Visible = False
        End If
        Me.cmdEditSettings.Text = EldeLin.modLocalize.TL("&Settings")
        Me.ToolTip1.SetToolTip(Me.cmdOK, EldeLin.modLocalize.TL("Accept the changes."))
        Me.ToolTip1.SetToolTip(Me.cmdCancel, EldeLin.modLocalize.TL("Cancel any changes made."))
        Me.ToolTip1.SetToolTip(Me.cmdEditSettings, EldeLin.modLocalize.TL("Edit the Consensus settings."))
    End Sub

    ''' <summary>
    ''' Deletes the long and short score logs of this run. The base name joins the database folder,
    ''' its file name without extension, an underscore and the run ID, so folder\Run.mdb with ID 7
    ''' gives folder\Run_7-L.txt and folder\Run_7-S.txt. A file that does not exist is skipped.
    ''' </summary>
    Private Sub cmdDeleteLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteLog.Click
        Dim Str As String = String.Empty

        Try
            Dim sLogFile As String
            sLogFile = System.IO.Path.GetDirectoryName(msPath) + "\" + IO.Path.GetFileNameWithoutExtension(msPath) + "_" + msUniqueID
            If OSUtility.modAppUtils.FileExists(sLogFile + "-L.txt") Then System.IO.File.Delete(sLogFile + "-L.txt")
            If OSUtility.modAppUtils.FileExists(sLogFile + "-S.txt") Then System.IO.File.Delete(sLogFile + "-S.txt")

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try

    End Sub

    ''' <summary>
    ''' In read-only mode it returns Cancel at once, and setting DialogResult closes the modal form.
    ''' In parameter mode it also returns Cancel, so the caller does not read values back. Otherwise
    ''' it closes with OK only when both cutoffs validate; AndAlso skips the short check once the
    ''' long one fails, so at most one message box appears.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim Str As String = String.Empty

        Try
            If mbBlockReadOnly Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            If mdelAddParam IsNot Nothing Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
                Me.Close()
            ElseIf ValidateInput(True) AndAlso ValidateInput(False) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try

    End Sub

    ''' <summary>
    ''' This handler and frmBlockConsensusSettings_Load both handle MyBase.Load, so in read-only
    ''' mode both run, and each sets the OK text and hides Cancel.
    ''' </summary>
    Private Sub frmBlockConsensus_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Str As String = String.Empty

        Try
            If mbBlockReadOnly Then
                cmdOK.Text = EldeLin.modLocalize.TL("Close")
                cmdCancel.Visible = False
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim Str As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' In read-only mode it also hides Settings and Analyze, leaving only the OK button.
    ''' </summary>
    Private Sub frmBlockConsensusSettings_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim Str As String = String.Empty

        Try
            If mbBlockReadOnly Then
                cmdOK.Text = EldeLin.modLocalize.TL("Cancel")
                cmdCancel.Visible = False
                cmdEditSettings.Visible = False
                cmdAnalyze.Visible = False
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings dialog with the current member state. On OK the values are written back,
    ''' the AI editor is rebuilt from the new inputs, and the symbol list is reloaded only when
    ''' there is at least one input. The info, curves and Analyze state are then refreshed.
    ''' </summary>
    Private Sub cmdEditSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditSettings.Click
        Dim Str As String = String.Empty

        Try
            Dim frmE As New frmBlockConsensusSettings
            frmE.BlockReadOnly = mbBlockReadOnly
            frmE.Initialize(msPath, msUniqueID, mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, moLongMatrix, moShortMatrix, msVBABaseName, mfParameter, msVBATargetLong, msVBATargetShort, mbResearch, mbCollect, mdelAddParam)
            If frmE.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                frmE.GetValues(mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, moLongMatrix, moShortMatrix, mfParameter, msVBATargetLong, msVBATargetShort, mbCollect)
                ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, OSUtility.enuAIType.eConditionalLearning, False, False, True, False, False, Nothing, Nothing)
                If mcolInputs.Count > 0 Then InitSymbols(msSymbol)
                DisplayInfo()
                DisplayCurves()
                EnablePostTrainingAnalisis()
            End If
            ' Done whatever the dialog result, so a reset asked for in a cancelled dialog still
            ' counts; both flags take the same value from MatrixReset.
            mbResetLong = mbResetLong Or frmE.MatrixReset
            mbResetShort = mbResetShort Or frmE.MatrixReset
            frmE.Dispose()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Checks which side has stored statistics, opens the analysis dialog, then reads inputs and
    ''' both matrices back and refreshes the view. The dialog result is not checked, so values are
    ''' read back even if the dialog was dismissed.
    ''' </summary>
    Private Sub cmdAnalyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalyze.Click
        Dim Str As String = String.Empty

        Try
            Dim bLong As Boolean
            Dim bShort As Boolean

            ' Jet OLEDB 4.0 connection to the database at msPath in Share Deny None mode; it is
            ' opened only for this check and closed right after, so no connection stays open
            ' between calls.
            Dim oConn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()
            moLongMatrix.CheckStatsExistance(oConn, msUniqueID, bLong, bShort)
            oConn.Close()
            oConn.Dispose()

            Dim frmV As New frmBlockConsensusAnalysis
            frmV.Initialize(mcolInputs, msPath, msUniqueID, msVBABaseName, moLongMatrix, moShortMatrix, bLong, bShort, bLong, msSymbol, mbResearch)
            frmV.ShowDialog()
            frmV.GetValues(mcolInputs, moLongMatrix, moShortMatrix)

            frmV.Dispose()

            ctlAIEditor1.Initialize(mcolInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, OSUtility.enuAIType.eConditionalLearning, False, False, True, False, False, Nothing, Nothing)

            DisplayInfo()
            DisplayCurves()
            EnablePostTrainingAnalisis()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Ignored until Initialize has finished. After that, a new selection becomes the current
    ''' symbol and the info, curves and Analyze button are reloaded for it.
    ''' </summary>
    Private Sub lstSymbol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSymbol.SelectedIndexChanged
        Dim Str As String = String.Empty

        Try
            If Not mbInitialized Then Exit Sub

            msSymbol = Me.lstSymbol.SelectedItem
            DisplayInfo()
            DisplayCurves()
            EnablePostTrainingAnalisis()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Only in parameter mode: a click registers the long cutoff as a Single parameter. The path
    ''' array has three slots (0 to 2), and only the last holds the field name.
    ''' </summary>
    Private Sub txtLongCutoff_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongCutoff.MouseUp
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim arrValuePath(2) As String
            arrValuePath(2) = "Long Cutoff"

            mdelAddParam(arrValuePath, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same as the long cutoff handler, but for the short cutoff field name.
    ''' </summary>
    Private Sub txtShortCutoff_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortCutoff.MouseUp
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim arrValuePath(2) As String
            arrValuePath(2) = "Short Cutoff"

            mdelAddParam(arrValuePath, EldeLin.enuFieldType.enuFieldTypeSingle, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern, reporting the ignore-samples field as a String parameter; it has no Handles
    ''' clause.
    ''' </summary>
    Private Sub txtIgnore_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim arrValuePath(2) As String
            arrValuePath(2) = "Ingore Samples"

            mdelAddParam(arrValuePath, EldeLin.enuFieldType.enuFieldTypeString, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the cluster method field, reported as a String parameter; it has no Handles
    ''' clause.
    ''' </summary>
    Private Sub lstClusterMethod_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim arrValuePath(2) As String
            arrValuePath(2) = "Cluster Method"

            mdelAddParam(arrValuePath, EldeLin.enuFieldType.enuFieldTypeString, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Reports the filter type choice as a String parameter in parameter mode.
    ''' </summary>
    Private Sub lstFilterType_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFilterType.MouseUp
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            Dim arrValuePath(2) As String
            arrValuePath(2) = "Filter Type"

            mdelAddParam(arrValuePath, EldeLin.enuFieldType.enuFieldTypeString, False, 0, 0, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' In parameter mode it puts the selection back to the stored filter type (index 1 for Target,
    ''' 0 for Score), so the user cannot change it there.
    ''' </summary>
    Private Sub lstFilterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFilterType.SelectedIndexChanged
        Dim Str As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub
            lstFilterType.SelectedIndex = IIf(mbTargetCutoff, 1, 0)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), Str)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + Str, True)
        End Try
    End Sub

    ''' <summary>
    ''' Must be called before the form is shown. It stores all state, then fills controls in
    ''' dependency order: AI editor, cutoff texts, filter list, symbol list, info and curves.
    ''' mbInitialized stays False during this, so symbol list changes do not refresh early. In
    ''' parameter mode the symbol frame is disabled last, after InitSymbols may have enabled it.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, ByVal sUniqueID As String, ByVal colInputs As Collection, ByVal oStopNBar As EldeLin.CStopBase, ByVal oStopNPP As EldeLin.CStopBase, ByVal nTargetType As OSConsensusMatrixSolver.CMatrix.enuTargetType, ByVal bRetrain As Boolean, ByVal fLongCutoff As Single, ByVal fShortCutoff As Single, ByVal oLongFL As OSConsensusMatrixSolver.CMatrix, ByVal oShortFL As OSConsensusMatrixSolver.CMatrix, ByVal sVBABaseName As String, ByVal sSelectedSymbol As String, ByVal bLogScore As Boolean, ByVal fParameter As Single, ByVal sVBATargetLong As String, ByVal sVBATargetShort As String, ByVal bTargetCutoff As Boolean, ByVal bResearch As Boolean, ByVal bCollect As Boolean, ByVal delAddParam As EldeLin.CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        mbInitialized = False
        msPath = sPath
        msUniqueID = sUniqueID

        mcolInputs = colInputs
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP
        mnTargetType = nTargetType
        mbRetrain = bRetrain
        moLongMatrix = oLongFL
        moShortMatrix = oShortFL
        msVBABaseName = sVBABaseName
        ' Cleared so that InitSymbols picks the symbol from sSelectedSymbol or the first trained
        ' one.
        msSymbol = Nothing
        mfParameter = fParameter
        msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort
        mbTargetCutoff = bTargetCutoff
        mbResearch = bResearch
        mbCollect = bCollect

        If mdelAddParam IsNot Nothing Then
            Me.cmdEditSettings.Enabled = False
            ' The hand cursor marks fields whose click reports a parameter through the delegate.
            Me.txtLongCutoff.Cursor = Cursors.Hand
            Me.txtShortCutoff.Cursor = Cursors.Hand
            Me.lstFilterType.Cursor = Cursors.Hand
        End If

        ' The name suffix here is "Variable", while the Settings and Analyze handlers rebuild the
        ' editor with "Input".
        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(Me.msPath), Me.msVBABaseName & "Variable", True, OSUtility.enuAIType.eConditionalLearning, False, False, True, False, False, Nothing, Nothing)
        txtLongCutoff.Text = fLongCutoff.ToString
        txtShortCutoff.Text = fShortCutoff.ToString
        ' The Delete Log button is shown only when score logging is on.
        cmdDeleteLog.Visible = bLogScore
        InitFilterType(mbTargetCutoff)
        InitSymbols(sSelectedSymbol)
        DisplayInfo()
        DisplayCurves()
        mbInitialized = True
        EnablePostTrainingAnalisis()

        If mdelAddParam IsNot Nothing Then Me.fraSymbol.Enabled = False
    End Sub

    ''' <summary>
    ''' Reloads the symbol list from the trained nets of this run. The frame stays disabled unless
    ''' the matrix has a path, is not global, and GetTrainedNets returns True with an array.
    ''' </summary>
    Private Sub InitSymbols(ByVal sSelectedSymbol As String)

        fraSymbol.Enabled = False

        If Not moLongMatrix.Path Is Nothing Then

            If Not moLongMatrix.Global Then
                Dim sSymbol As String
                Dim arrSymbols() As String

                Dim oConn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()

                ' The list is cleared before the query, so if GetTrainedNets returns False the
                ' list stays empty and msSymbol keeps its previous value.
                Me.lstSymbol.Items.Clear()
                If moLongMatrix.GetTrainedNets(oConn, msUniqueID, arrSymbols) Then
                    msSymbol = sSelectedSymbol
                    If Not (arrSymbols Is Nothing) Then
                        fraSymbol.Enabled = True
                        For Each sSymbol In arrSymbols
                            Me.lstSymbol.Items.Add(sSymbol)
                        Next sSymbol
                        ' A requested symbol that is Nothing or empty falls back to the first
                        ' trained symbol; with an empty array msSymbol stays empty.
                        If (msSymbol Is Nothing) OrElse (msSymbol.Length = 0) Then
                            If arrSymbols.Length > 0 Then msSymbol = arrSymbols(0)
                        End If
                    End If
                    ' After initialization, a change here can also fire
                    ' lstSymbol_SelectedIndexChanged, which refreshes the displays for the new
                    ' symbol.
                    Me.lstSymbol.SelectedItem = msSymbol
                End If

                oConn.Close()
                oConn.Dispose()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Index 0 is Score and index 1 is Target. ValidateInput and GetValues rely on this order when
    ''' they test SelectedIndex.
    ''' </summary>
    Private Sub InitFilterType(ByVal bTargetCutoff As Boolean)
        Me.lstFilterType.Items.Clear()
        Me.lstFilterType.Items.Add("Score")
        Me.lstFilterType.Items.Add("Target")
        Me.lstFilterType.SelectedIndex = IIf(bTargetCutoff, 1, 0)
    End Sub

    ''' <summary>
    ''' Copies state back into the caller's ByRef arguments. Cutoffs are read from the text boxes
    ''' with CSng, which throws on empty or non-numeric text, so it should be called after OK passed
    ''' ValidateInput. The filter flag is True only when Target (index 1) is selected.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Collection, ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, ByRef nTargetType As OSConsensusMatrixSolver.CMatrix.enuTargetType, ByRef bRetrain As Boolean, ByRef fLongCutoff As Single, ByRef fShortCutoff As Single, ByRef oLongMatrix As OSConsensusMatrixSolver.CMatrix, ByRef oShortMatrix As OSConsensusMatrixSolver.CMatrix, ByRef sSelectedSymbol As String, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef bTargetCutoff As Boolean, ByRef bCollect As Boolean)

        colInputs = mcolInputs
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP
        nTargetType = mnTargetType
        bRetrain = mbRetrain
        fLongCutoff = CSng(txtLongCutoff.Text)
        fShortCutoff = CSng(txtShortCutoff.Text)
        oLongMatrix = moLongMatrix
        oShortMatrix = moShortMatrix
        sSelectedSymbol = msSymbol
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort
        bTargetCutoff = (lstFilterType.SelectedIndex = 1)
        bCollect = mbCollect
    End Sub

    ''' <summary>
    ''' Enables Analyze only when statistics exist for at least one side and, for a non-global
    ''' matrix, a symbol is selected. For example, with long statistics only, a non-global matrix
    ''' and no selection, the button stays disabled. The check uses a fresh CMatrix, so it depends
    ''' only on the database and run ID.
    ''' </summary>
    Private Sub EnablePostTrainingAnalisis()

        Dim oLogNet As OSConsensusMatrixSolver.CMatrix
        Dim oConn As OSUtility.CADOConnection
        Dim bLong As Boolean
        Dim bShort As Boolean

        oLogNet = New OSConsensusMatrixSolver.CMatrix

        oConn = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()
        oLogNet.CheckStatsExistance(oConn, msUniqueID, bLong, bShort)
        oConn.Close()
        oConn.Dispose()

        ' IIf evaluates both branches, but both are plain expressions here. The result is
        ' CBool-converted because IIf returns Object.
        cmdAnalyze.Enabled = (bLong Or bShort) And CBool(IIf(moLongMatrix.Global, True, Not (Me.lstSymbol.SelectedIndex = -1)))

    End Sub

    ''' <summary>
    ''' The long matrix fills the long and short info texts in one call for the current run and
    ''' symbol.
    ''' </summary>
    Private Sub DisplayInfo()

        Dim sInfoLong As String
        Dim sInfoShort As String

        moLongMatrix.GetNetworkInfo(msPath, msUniqueID, msSymbol, sInfoLong, sInfoShort)

        lblInformationLong.Text = sInfoLong
        lblInformationShort.Text = sInfoShort
    End Sub

    ''' <summary>
    ''' Returns True for an empty cutoff or one that passes the checks. Non-numeric text shows a
    ''' message and returns False. With the Target filter any number is accepted. With Score the
    ''' text is converted to Integer, which rounds, and must lie in 0 to 100: "150" fails, and
    ''' "100.4" rounds to 100 and passes.
    ''' </summary>
    Private Function ValidateInput(ByVal bLong As Boolean) As Boolean
        Dim bValid As Boolean
        Dim nCutoff As Integer
        Dim sCutoff As String

        ValidateInput = False

        If bLong Then
            sCutoff = Trim(txtLongCutoff.Text)
        Else
            sCutoff = Trim(txtShortCutoff.Text)
        End If

        If Len(sCutoff) > 0 Then

            If Not IsNumeric(sCutoff) Then
                MsgBox(EldeLin.modLocalize.TL("The " & IIf(bLong, "long", "short") & " filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If

            If lstFilterType.SelectedIndex > 0 Then
                'target score cut off
                bValid = True
            Else
                'output score cutoff
                nCutoff = sCutoff
                If nCutoff < 0 Or nCutoff > 100 Then
                    MsgBox(EldeLin.modLocalize.TL("The " & IIf(bLong, "long", "short") & " score cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If
        bValid = True

        ValidateInput = bValid

    End Function

    ''' <summary>
    ''' Plots the in-sample and out-of-sample certainty curves for the current symbol, then checks
    ''' whether either matrix exists in the database to choose the overlay label. An untrained
    ''' matrix shows "Not Yet Trained"; a trained data-mining run shows "Data Mining Run Only". In
    ''' both cases the label is centered.
    ''' </summary>
    Private Sub DisplayCurves()

        Dim nIterations As Integer
        Dim afCertainty() As Single
        Dim nOOSIterations As Integer
        Dim afOOSCertainty() As Single

        moLongMatrix.GetCertainty(msPath, msUniqueID, moLongMatrix.Global, msSymbol, nIterations, afCertainty, nOOSIterations, afOOSCertainty)

        Dim bTrained As Boolean
        Dim oConn As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()
        Dim bLong As Boolean
        Dim bShort As Boolean
        moLongMatrix.CheckMatrixExistance(oConn, msUniqueID, bLong, bShort)
        oConn.Close()
        bTrained = bLong Or bShort
        ' Precedence makes this (Not bTrained) OrElse DataMining: the label is centered when
        ' untrained, or when trained but from a data-mining run.
        ctlCurvePlot1.CenterLabel = Not bTrained OrElse moLongMatrix.DataMining
        ctlCurvePlot1.LabelMessage = IIf(bTrained, "Data Mining Run Only", "Not Yet Trained")
        ctlCurvePlot1.Initialize(EldeLin.modLocalize.TL("Certainty"), "", EldeLin.modLocalize.TL("Iterations"), 100, True, nIterations, Nothing, Nothing, afCertainty, nOOSIterations, Nothing, afOOSCertainty, False)
        ctlCurvePlot1.Refresh()

    End Sub

    ''' <summary>
    ''' Lets the caller know, after the dialog closes, whether the long matrix has to be reset.
    ''' </summary>
    Friend ReadOnly Property ResetLong() As Boolean
        Get
            ResetLong = mbResetLong
        End Get
    End Property

    ''' <summary>
    ''' Lets the caller know, after the dialog closes, whether the short matrix has to be reset; it
    ''' is set together with ResetLong.
    ''' </summary>
    Friend ReadOnly Property ResetShort() As Boolean
        Get
            ResetShort = mbResetShort
        End Get
    End Property

End Class
