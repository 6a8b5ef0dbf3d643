' Implements a dialog that shows the training state of a pair of long and short neural networks
' stored in the Jet database at msPath. It lets the user pick a trained symbol, date and
' individual to inspect, and edits the long and short cutoffs, ignored samples, filter type and
' cluster method. A caller runs Initialize, shows the form, and after OK reads the results through
' GetValues and the NNResetLong and NNResetShort properties. Initialize, list changes and both
' sub-dialogs all end in DisplayNNInfo, DisplayCurves and EnablePostTrainingAnalisis, which reread
' the database for the current msSymbol, mdDate and mnIndividual. When a parameter delegate is
' supplied, the form becomes a picker that sends clicked field names out instead of letting them
' be edited.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports OSUtility
Imports OSNeuralNetworkSolver
Imports OSNeuralNetworkSolver.CNeuralNetwork
Imports EldeLin

''' <summary>
''' Keeps its own copies of the settings passed to Initialize in module fields. The settings and
''' analysis sub-dialogs may replace them, and GetValues hands them back to the caller.
''' </summary>
Friend Class frmBlockScore
    Inherits EldeLin.frmBase
    ''' <summary>
    ''' Created in code rather than by the designer, so it gets its size from the placeholder label
    ''' lblctlCurvePlot1 in InitializeNSComponents.
    ''' </summary>
    Private ctlCurvePlot1 As New OSUtility.ctlCurvePlot
    Private msPath As String
    Private msUniqueID As String
    Private msVBABaseName As String

    Private mdsData As DataSet
    Private mdtSystemParams As DataTable

    ''' <summary>
    ''' Held by reference and shared with the AI editor and both sub-dialogs, which may replace it
    ''' through their GetValues calls. Its Count decides whether the symbol, date and individual
    ''' lists are filled at all.
    ''' </summary>
    Private mcolInputs As Collection
    'Training block stops
    Private moStopNBar As EldeLin.CStopBase
    Private moStopNPP As EldeLin.CStopBase

    Private mnTargetType As enuTargetType
    Private mbRetrain As Boolean
    Private mbCollect As Boolean
    ''' <summary>
    ''' Sticky reset flags: once either sub-dialog reports a reset, they stay True for the life of
    ''' the form. cmdAnalyze_Click uses them to decide whether to save the input counts, and the
    ''' caller reads them through NNResetLong and NNResetShort.
    ''' </summary>
    Private mbNNResetLong As Boolean
    Private mbNNResetShort As Boolean
    Private mbShowLong As Boolean
    ''' <summary>
    ''' The Global, Dynamic, Cluster, Path and Validation values of moLongNN decide which selection
    ''' lists are used, how the curves are labelled and what must be selected before analysis.
    ''' moShortNN is mostly passed through and displayed.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork

    ''' <summary>
    ''' This current selection feeds every display call. mnIndividual is zero-based while
    ''' lstIndividual shows one-based numbers, so the list entry "3" maps to 2.
    ''' </summary>
    Private msSymbol As String
    Private mdDate As Date
    Private mnIndividual As Integer
    Private mbExtraTargets As Boolean
    Private mfParameter As Single 'Tick Multiplier/Drawdown percent

    Private msVBATargetLong As String
    Private msVBATargetShort As String

    ''' <summary>
    ''' Stays False while Initialize fills the lists, so the SelectedIndexChanged handlers raised by
    ''' setting SelectedItem return early instead of redrawing with a half-set selection.
    ''' </summary>
    Private mbInitialized As Boolean
    Private mbTargetCutoff As Boolean
    ''' <summary>
    ''' Used only to put the list selection back in picker mode. GetValues reads the list itself,
    ''' not this field.
    ''' </summary>
    Private mnClusterMethod As CBlockScoring.enuClusterMethod
    ''' <summary>
    ''' When this is not Nothing the form runs in picker mode: cutoff and list clicks are sent
    ''' through it, editing is blocked, and OK becomes Close and returns Cancel.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

    Friend ctlAIEditor1 As New ctlAIEditor

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Copies the size and layout of the placeholder labels onto the controls created in code, so
    ''' the designer labels mark where the curve plot and AI editor sit.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()
        ctlCurvePlot1.SetControlSize(lblctlCurvePlot1)

        ctlAIEditor1.Parent = lblctlAIEditor.Parent
        ctlAIEditor1.Width = lblctlAIEditor.Width
        ctlAIEditor1.Height = lblctlAIEditor.Height
        ctlAIEditor1.Location = lblctlAIEditor.Location
        ctlAIEditor1.Anchor = lblctlAIEditor.Anchor
        ctlAIEditor1.Dock = lblctlAIEditor.Dock
    End Sub
    Protected Overrides Sub TranslateForm()
        Me.Text = TL("NN Score")
        fraFilter.Text = TL("Filter")
        fraNNInfo.Text = TL("NN Information")
        fraFitnessResults.Text = TL("Certainty Results")
        lblCutoff.Text = TL("Use signals with")
        lblGreater.Text = TL(">=")

        ' The branch depends on mdelAddParam, which Initialize sets. In picker mode only a Close
        ' button remains, because nothing edited here is returned.
        If mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
            cmdAnalyze.Visible = False
        End If
        cmdEditSettings.Text = TL("&Settings")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdEditSettings, TL("Edit the settings of the Neural Network."))
    End Sub

    ''' <summary>
    ''' Deletes the long and short score log files that belong to this database and unique ID, if
    ''' they exist. A missing file is skipped rather than treated as an error.
    ''' </summary>
    Private Sub cmdDeleteLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDeleteLog.Click
        Const sPROC As String = "cmdDeleteLog_Click"
        Dim sMsg As String = String.Empty

        Try
            ' The name is the database folder, its file name without extension, an underscore and
            ' the unique ID. For example, folder\Run.mdb with ID 7 gives folder\Run_7, which then
            ' gets -L.txt or -S.txt appended.
            Dim psFile As String = IO.Path.GetDirectoryName(msPath) & "\" & IO.Path.GetFileNameWithoutExtension(msPath) & "_" & msUniqueID

            If FileExists(psFile & "-L.txt") Then IO.File.Delete(psFile & "-L.txt")
            If FileExists(psFile & "-S.txt") Then IO.File.Delete(psFile & "-S.txt")

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Closes with Cancel in read-only and picker modes, so the caller never reads values back in
    ''' those modes. Otherwise it closes with OK only after ValidateInput passes.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const sPROC As String = "cmdOK_Click"
        Dim sMsg As String = String.Empty

        Try
            If mbBlockReadOnly Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If

            If Not mdelAddParam Is Nothing Then
                DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            Else
                ' On a validation failure ValidateInput has already shown a message, and the form
                ' stays open for correction.
                If ValidateInput() Then
                    DialogResult = Windows.Forms.DialogResult.OK

                    Me.Close()
                End If

            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Read-only mode leaves one button, relabelled Cancel, which matches cmdOK_Click returning
    ''' Cancel when mbBlockReadOnly is set.
    ''' </summary>
    Private Sub frmBlockScore_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Const sPROC As String = "frmBlockScore_Load"
        Dim sMsg As String = String.Empty

        Try
            If mbBlockReadOnly Then
                cmdOK.Text = TL("Cancel")
                cmdCancel.Visible = False
                cmdAnalyze.Visible = False
                cmdEditSettings.Visible = False
            End If
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Dim sMsg As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Opens the settings dialog on the current values. On OK it copies the edited values back and
    ''' rebuilds the editor, the lists and the displays from them.
    ''' </summary>
    Private Sub cmdEditSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEditSettings.Click
        Const sPROC As String = "cmdEditSettings_Click"
        Dim sMsg As String = String.Empty

        Try
            Dim oScoreDlg As New frmBlockScoring

            ' Set the block scoring screen to read only if the analysis screen is.
            oScoreDlg.BlockReadOnly = Me.BlockReadOnly

            ' Passes the fields by value into the sub-dialog. Only the GetValues call below writes
            ' them back, and only when the dialog returns OK.
            oScoreDlg.Initialize(msPath, msUniqueID, mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, mbShowLong, moLongNN, moShortNN, msVBABaseName, mbExtraTargets, mfParameter, msVBATargetLong, msVBATargetShort, mbCollect, mdelAddParam)

            If oScoreDlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                oScoreDlg.GetValues(mcolInputs, moStopNBar, moStopNPP, mnTargetType, mbRetrain, mbShowLong, moLongNN, moShortNN, mfParameter, msVBATargetLong, msVBATargetShort, mbCollect)

                ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, enuAIType.eNeuralNet, False, False, True, False, False, Nothing, Nothing)
                ' The lists are refilled from the saved selection fields so that the current
                ' symbol, date and individual survive a settings change when they still exist.
                If mcolInputs.Count > 0 Then
                    InitSymbols(msSymbol)
                    InitDates(mdDate)
                    InitIndividuals(mnIndividual)
                End If

                DisplayNNInfo(msSymbol, mdDate, mnIndividual)
                DisplayCurves(msSymbol, mdDate, mnIndividual)

                Call EnablePostTrainingAnalisis()

            End If

            ' The reset is ORed in even when the dialog was cancelled, and an earlier True is
            ' never cleared.
            mbNNResetLong = mbNNResetLong Or oScoreDlg.NNReset
            mbNNResetShort = mbNNResetShort Or oScoreDlg.NNReset

            oScoreDlg.Dispose()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Loads a fresh long and short network for the current selection, runs the analysis dialog on
    ''' them, then takes back the inputs and networks it returns. If any reset flag is set, it saves
    ''' the new input counts to the INI settings before refreshing the display.
    ''' </summary>
    Private Sub cmdAnalyze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAnalyze.Click
        Const sPROC As String = "cmdAnalyze_Click"
        Dim sMsg As String = String.Empty

        Try
            Dim bResult As Boolean
            Dim bLongHasNetwork As Boolean
            Dim bResult1 As Boolean
            Dim bResult2 As Boolean
            Dim bShortHasNetwork As Boolean
            Dim moDlg As frmBlockScoreAnalysis
            Dim moIni As CIni
            ' This default is kept unless the long network is dynamic. With BarsPriorTo of 30, the
            ' line below sets it to the selected date minus 30 days.
            Dim dFirstCollectionDate As Date = #1/1/1970#
            Dim oBlockScoring As New CBlockScoring
            Dim oLongNN As New CNeuralNetwork()
            Dim oShortNN As New CNeuralNetwork()

            ' The long and short networks get their settings from the same INI object; the Boolean
            ' argument picks the long (True) or short (False) side.
            moIni = New CIni(msPath, msUniqueID)
            oLongNN.Path = msPath
            oBlockScoring.LoadINISettings(oLongNN, moIni, True)
            ' LoadNetwork both returns a result and sets bLongHasNetwork through its ByRef
            ' argument, and cmdAnalyze_Click keeps both outcomes separately.
            bResult1 = oLongNN.LoadNetwork(True, msUniqueID, msSymbol, mdDate, mnIndividual, GetInputTypes(mcolInputs, True), bLongHasNetwork, False)

            oShortNN.Path = msPath
            oBlockScoring.LoadINISettings(oShortNN, moIni, False)
            bResult2 = oShortNN.LoadNetwork(False, msUniqueID, msSymbol, mdDate, mnIndividual, GetInputTypes(mcolInputs, False), bShortHasNetwork, False)

            moIni.Dispose()
            moIni = Nothing

            ' The analysis continues if either side either loaded or reports a network. Only when
            ' all four are False does the click end silently, with no message.
            bResult = bResult1 Or bLongHasNetwork Or bResult2 Or bShortHasNetwork
            If Not bResult Then Exit Sub

            ' This is true dynamic starting data. When we are doing the certainty plot we start at the beginning. 
            ' Later, we consider the target period to come up with starting data. 
            If moLongNN.Dynamic Then dFirstCollectionDate = mdDate.Subtract(TimeSpan.FromDays(moLongNN.BarsPriorTo))

            moDlg = New frmBlockScoreAnalysis
            Call moDlg.Initialize(mcolInputs, msPath, msUniqueID, msVBABaseName, bLongHasNetwork, bShortHasNetwork, bResult1, bResult2, oLongNN, oShortNN, bResult1 And bLongHasNetwork, msSymbol, dFirstCollectionDate, mdDate, mnIndividual, mbExtraTargets)
            moDlg.ShowDialog()

            ' After the dialog returns, mcolInputs, moLongNN and moShortNN may refer to the
            ' objects the analysis produced, so everything below reads the updated ones.
            moDlg.GetValues(mcolInputs, moLongNN, moShortNN)

            moDlg.Dispose()

            ' These values come from the dialog's default indexed member, with False for the short
            ' side and True for the long side. They are ORed into the sticky flags.
            mbNNResetShort = mbNNResetShort Or moDlg(False)
            mbNNResetLong = mbNNResetLong Or moDlg(True)

            ctlAIEditor1.Initialize(mcolInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, enuAIType.eNeuralNet, False, False, True, False, False, Nothing, Nothing)

            moIni = New CIni(msPath, msUniqueID)
            ' The Inputs count is written to the Settings section only for a side whose reset flag
            ' is set. That flag may also have been set earlier by the settings dialog.
            If mbNNResetLong Then moIni.SaveData("Settings", "InputsLong", CStr(moLongNN.Inputs))
            If mbNNResetShort Then moIni.SaveData("Settings", "InputsShort", CStr(moShortNN.Inputs))
            moIni.Dispose()

            DisplayNNInfo(msSymbol, mdDate, mnIndividual)
            DisplayCurves(msSymbol, mdDate, mnIndividual)

            EnablePostTrainingAnalisis()

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Ignored while Initialize is filling the list. Afterwards it stores the new symbol and
    ''' redraws the information, curves and analysis button for it.
    ''' </summary>
    Private Sub lstSymbol_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSymbol.SelectedIndexChanged
        Const sPROC As String = "lstSymbol_SelectedIndexChanged"
        Dim sMsg As String = String.Empty

        Try
            If Not mbInitialized Then Exit Sub

            msSymbol = CType(lstSymbol.SelectedItem, String)

            DisplayNNInfo(msSymbol, mdDate, mnIndividual)
            DisplayCurves(msSymbol, mdDate, mnIndividual)
            EnablePostTrainingAnalisis()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub lstDate_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstDate.SelectedIndexChanged
        Const sPROC As String = "lstDate_SelectedIndexChanged"
        Dim sMsg As String = String.Empty

        Try
            If Not mbInitialized Then Exit Sub

            ' List items are strings made by Date.ToString, so this conversion parses them back in
            ' the current culture.
            mdDate = CType(lstDate.SelectedItem, Date)

            DisplayNNInfo(msSymbol, mdDate, mnIndividual)
            DisplayCurves(msSymbol, mdDate, mnIndividual)
            EnablePostTrainingAnalisis()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub lstIndividual_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstIndividual.SelectedIndexChanged
        Const sPROC As String = "lstIndividual_SelectedIndexChanged"
        Dim sMsg As String = String.Empty

        Try
            If Not mbInitialized Then Exit Sub

            ' Turns the one-based list text back into the zero-based index used everywhere else;
            ' selecting "1" gives 0.
            mnIndividual = CType(lstIndividual.SelectedItem, Integer) - 1

            DisplayNNInfo(msSymbol, mdDate, mnIndividual)
            DisplayCurves(msSymbol, mdDate, mnIndividual)
            EnablePostTrainingAnalisis()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Only active in picker mode. A mouse-up on the field sends its parameter name to the delegate
    ''' instead of allowing an edit.
    ''' </summary>
    Private Sub txtLongCutoff_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtLongCutoff.MouseUp
        Const sPROC As String = "txtLongCutoff_MouseUp"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            'sName1 - SubCatName
            'sName2 - Parameter Name 
            'sName3 - TemplateName
            Dim sSignal(2) As String
            sSignal(2) = "Long Cutoff"
            mdelAddParam(sSignal, enuFieldType.enuFieldTypeString, False, 0, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub txtShortCutoff_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtShortCutoff.MouseUp
        Const sPROC As String = "txtShortCutoff_MouseUp"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            'sName1 - SubCatName
            'sName2 - Parameter Name 
            'sName3 - TemplateName
            Dim sSignal(2) As String
            sSignal(2) = "Short Cutoff"
            mdelAddParam(sSignal, enuFieldType.enuFieldTypeString, False, 0, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub txtIgnore_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtIgnore.MouseUp
        Const sPROC As String = "txtIgnore_MouseUp"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            'sName1 - SubCatName
            'sName2 - Parameter Name 
            'sName3 - TemplateName
            Dim sSignal(2) As String
            sSignal(2) = "Ingore Samples"
            mdelAddParam(sSignal, enuFieldType.enuFieldTypeString, False, 0, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' In picker mode the selection is forced back to the stored cluster method, so a click can
    ''' report the field through MouseUp without changing the value.
    ''' </summary>
    Private Sub lstClusterMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstClusterMethod.SelectedIndexChanged
        Const sPROC As String = "lstClusterMethod_SelectedIndexChanged"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            lstClusterMethod.SelectedIndex = mnClusterMethod

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub lstFilterType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFilterType.SelectedIndexChanged
        Const sPROC As String = "lstFilterType_SelectedIndexChanged"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            ' In picker mode the selection is restored from mbTargetCutoff: index 1 when it is
            ' True, index 0 otherwise.
            lstFilterType.SelectedIndex = IIf(mbTargetCutoff, 1, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub lstClusterMethod_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstClusterMethod.MouseUp
        Const sPROC As String = "lstClusterMethod_MouseUp"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            'sName1 - SubCatName
            'sName2 - Parameter Name 
            'sName3 - TemplateName
            Dim sSignal(2) As String
            sSignal(2) = "Cluster Method"
            mdelAddParam(sSignal, enuFieldType.enuFieldTypeString, False, 0, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    Private Sub lstFilterType_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lstFilterType.MouseUp
        Const sPROC As String = "lstFilterType_MouseUp"
        Dim sMsg As String = String.Empty

        Try
            If mdelAddParam Is Nothing Then Exit Sub

            'sName1 - SubCatName
            'sName2 - Parameter Name 
            'sName3 - TemplateName
            Dim sSignal(2) As String
            sSignal(2) = "Filter Type"
            mdelAddParam(sSignal, enuFieldType.enuFieldTypeString, False, 0, 0, 0)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sMsg)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, True)

        End Try
    End Sub

    ''' <summary>
    ''' Copies every setting into fields, resets the selection, fills the lists and text boxes, then
    ''' draws the information and curves. Call it after construction and before ShowDialog. Several
    ''' arguments, such as the cutoffs and ignored samples, live only in controls and are read back
    ''' from them by GetValues.
    ''' </summary>
    Public Overloads Sub Initialize(ByVal sPath As String, _
                                    ByVal sUniqueID As String, _
                                    ByVal colInputs As Collection, _
                                    ByVal oStopNBar As EldeLin.CStopBase, _
                                    ByVal oStopNPP As EldeLin.CStopBase, _
                                    ByVal nTargetType As OSNeuralNetworkSolver.CNeuralNetwork.enuTargetType, _
                                    ByVal bRetrain As Boolean, _
                                    ByVal fLongCutoff As Single, _
                                    ByVal fShortCutoff As Single, _
                                    ByVal bShowLong As Boolean, _
                                    ByVal oLongNN As CNeuralNetwork, _
                                    ByVal oShortNN As CNeuralNetwork, _
                                    ByVal sVBABaseName As String, _
                                    ByVal sSelectedSymbol As String, _
                                    ByVal dSelectedDate As Date, _
                                    ByVal nSelectedIndividual As Integer, _
                                    ByVal nIgnoreSamples As Integer, _
                                    ByVal bLogScore As Boolean, _
                                    ByVal bExtraTargets As Boolean, _
                                    ByVal fParameter As Single, _
                                    ByVal sVBATargetLong As String, _
                                    ByVal sVBATargetShort As String, _
                                    ByVal bCollect As Boolean, _
                                    ByVal bTargetCutoff As Boolean, _
                                    ByVal fTickMultiplier As Single, _
                                    ByVal nClusterMethod As CBlockScoring.enuClusterMethod, _
                                    ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)
        mdelAddParam = delAddParam
        ' The guard is cleared first so that filling the lists below does not trigger redraws from
        ' their change handlers.
        mbInitialized = False

        msPath = sPath
        msUniqueID = sUniqueID
        mcolInputs = colInputs
        moStopNBar = oStopNBar
        moStopNPP = oStopNPP

        mnTargetType = nTargetType
        mbRetrain = bRetrain
        mbShowLong = bShowLong
        moLongNN = oLongNN
        moShortNN = oShortNN
        msVBABaseName = sVBABaseName
        ' The selection is reset so that with no inputs the display calls use these defaults, not
        ' leftovers from an earlier call. The Init methods then replace them with the saved
        ' values.
        msSymbol = Nothing
        mdDate = Nothing
        mnIndividual = 0
        mbExtraTargets = bExtraTargets
        mfParameter = fParameter
        msVBATargetLong = sVBATargetLong
        msVBATargetShort = sVBATargetShort
        mbCollect = bCollect
        mbTargetCutoff = bTargetCutoff
        mnClusterMethod = nClusterMethod

        ' The hand cursor marks the fields that report a parameter on click in picker mode.
        If Not mdelAddParam Is Nothing Then
            cmdEditSettings.Enabled = False
            lstClusterMethod.Cursor = Cursors.Hand
            lstFilterType.Cursor = Cursors.Hand
            txtLongCutoff.Cursor = Cursors.Hand
            txtShortCutoff.Cursor = Cursors.Hand
            txtIgnore.Cursor = Cursors.Hand
        End If

        lblTickMultiplier.Visible = False
        txtTickMultiplier.Visible = False
        txtIgnore.Text = CStr(nIgnoreSamples)

        ctlAIEditor1.Initialize(colInputs, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", True, enuAIType.eNeuralNet, False, False, True, False, False, Nothing, Nothing)

        txtLongCutoff.Text = fLongCutoff.ToString()
        txtShortCutoff.Text = fShortCutoff.ToString()
        txtTickMultiplier.Text = fTickMultiplier.ToString()
        cmdDeleteLog.Visible = bLogScore

        InitClusterMethod(nClusterMethod)
        InitFilterType(bTargetCutoff)

        ' With an empty input collection the lists stay untouched and disabled, and the display
        ' runs on the reset selection.
        If colInputs.Count > 0 Then
            InitSymbols(sSelectedSymbol)
            InitDates(dSelectedDate)
            InitIndividuals(nSelectedIndividual)
        End If

        DisplayNNInfo(msSymbol, mdDate, mnIndividual)
        DisplayCurves(msSymbol, mdDate, mnIndividual)

        ' Set before EnablePostTrainingAnalisis so that later list changes made by the user
        ' refresh the display.
        mbInitialized = True

        EnablePostTrainingAnalisis()

        ' This runs after the Init methods, which may have enabled these frames, so picker mode
        ' always ends with the selection frames disabled.
        If Not mdelAddParam Is Nothing Then
            fraDynamic.Enabled = False
            fraIndividual.Enabled = False
            fraSymbol.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Item 0 means Score and item 1 means Target. ValidateInput and GetValues both test
    ''' SelectedIndex = 1, so the order must not change.
    ''' </summary>
    Private Sub InitFilterType(ByVal bTargetCutoff As Boolean)
        lstFilterType.Items.Clear()
        lstFilterType.Items.Add("Score")
        lstFilterType.Items.Add("Target")

        lstFilterType.SelectedIndex = IIf(bTargetCutoff, 1, 0)
    End Sub


    ''' <summary>
    ''' The item order must follow the numeric order of the cluster method enumeration, because the
    ''' index is cast to and from it directly. The list is enabled only for clustered networks.
    ''' </summary>
    Private Sub InitClusterMethod(ByVal nClusterMethod As CBlockScoring.enuClusterMethod)
        lstClusterMethod.Items.Clear()
        lstClusterMethod.Items.Add("Average")
        lstClusterMethod.Items.Add("Minimum")
        lstClusterMethod.Items.Add("Maximum")
        lstClusterMethod.SelectedIndex = nClusterMethod
        lstClusterMethod.Enabled = moLongNN.Cluster
    End Sub

    ''' <summary>
    ''' Fills the symbol list from the symbols with trained networks in the database, but only for
    ''' networks that are not global. For global networks the frame stays disabled and msSymbol
    ''' keeps its value.
    ''' </summary>
    Private Sub InitSymbols(ByVal sSelectedSymbol As String)
        Dim asSymbols() As String
        Dim oConn As CADOConnection
        Dim sSymbol As String

        fraSymbol.Enabled = False
        If Not moLongNN.Path Is Nothing Then
            If Not moLongNN.Global Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                           "Jet OLEDB:Engine Type=5;" & _
                                           "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                           "Jet OLEDB:Create System Database=False;" & _
                                           "Jet OLEDB:Database Locking Mode=1;" & _
                                           "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                           "Jet OLEDB:Encrypt Database=False;" & _
                                           "Jet OLEDB:Global Bulk Transactions=1;" & _
                                           "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                           "Jet OLEDB:Registry Path=;" & _
                                           "Jet OLEDB:SFP=False;" & _
                                           "Jet OLEDB:System database=;" & _
                                           "Extended Properties=;" & _
                                           "Mode=Share Deny None;Persist Security Info=False;" & _
                                           "Data Source=" & msPath)

                oConn.Open()
                lstSymbol.Items.Clear()

                ' msSymbol takes the saved symbol only when the query succeeds. Otherwise it keeps
                ' whatever Initialize or an earlier call left.
                If moLongNN.GetTrainedNets(oConn, msUniqueID, enuNetworkType.enuSymbol, asSymbols, Nothing, Nothing) Then
                    msSymbol = sSelectedSymbol
                    If Not asSymbols Is Nothing Then
                        fraSymbol.Enabled = True
                        For Each sSymbol In asSymbols
                            lstSymbol.Items.Add(sSymbol)
                        Next

                        ' With no saved symbol and at least one listed symbol, the first listed
                        ' symbol is used.
                        If msSymbol Is Nothing OrElse msSymbol.Length = 0 Then If asSymbols.Length > 0 Then msSymbol = asSymbols(0)
                    End If

                    lstSymbol.SelectedItem = msSymbol
                End If

                oConn.Close()
                oConn.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the date list only for dynamic networks, from the dates with trained networks. mdDate
    ''' takes the saved date or, failing that, the fallback below.
    ''' </summary>
    Private Sub InitDates(ByVal dSelectedDate As Date)
        Dim oConn As CADOConnection
        Dim dDate As Date
        Dim adDates() As Date

        fraDynamic.Enabled = False
        If Not moLongNN.Path Is Nothing Then
            If moLongNN.Dynamic Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                           "Jet OLEDB:Engine Type=5;" & _
                                           "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                           "Jet OLEDB:Create System Database=False;" & _
                                           "Jet OLEDB:Database Locking Mode=1;" & _
                                           "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                           "Jet OLEDB:Encrypt Database=False;" & _
                                           "Jet OLEDB:Global Bulk Transactions=1;" & _
                                           "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                           "Jet OLEDB:Registry Path=;" & _
                                           "Jet OLEDB:SFP=False;" & _
                                           "Jet OLEDB:System database=;" & _
                                           "Extended Properties=;" & _
                                           "Mode=Share Deny None;Persist Security Info=False;" & _
                                           "Data Source=" & msPath)

                oConn.Open()
                lstDate.Items.Clear()

                ' The list arrays for unused network types are passed as Nothing; only the array
                ' matching enuDate is requested.
                If moLongNN.GetTrainedNets(oConn, msUniqueID, enuNetworkType.enuDate, Nothing, adDates, Nothing) Then
                    mdDate = dSelectedDate
                    If Not adDates Is Nothing Then
                        fraDynamic.Enabled = True
                        For Each dDate In adDates
                            lstDate.Items.Add(dDate.ToString)
                        Next

                    End If

                    ' Falls back to the last listed date when the saved date is not in the list.
                    If Not lstDate.Items.Contains(mdDate.ToString) AndAlso lstDate.Items.Count > 0 Then mdDate = CType(lstDate.Items(lstDate.Items.Count - 1), Date)

                    lstDate.SelectedItem = mdDate.ToString
                End If

                oConn.Close()
                oConn.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the individual list only for clustered networks. The indices are sorted ascending and
    ''' shown one-based, so stored individuals 2, 0 and 1 appear as 1, 2, 3.
    ''' </summary>
    Private Sub InitIndividuals(ByVal nSelectedIndividual As Integer)
        Dim oConn As CADOConnection
        Dim nIndividual As Integer
        Dim anIndividuals() As Integer

        fraIndividual.Enabled = False
        If Not moLongNN.Path Is Nothing Then
            If moLongNN.Cluster Then
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                           "Jet OLEDB:Engine Type=5;" & _
                                           "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                           "Jet OLEDB:Create System Database=False;" & _
                                           "Jet OLEDB:Database Locking Mode=1;" & _
                                           "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                           "Jet OLEDB:Encrypt Database=False;" & _
                                           "Jet OLEDB:Global Bulk Transactions=1;" & _
                                           "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                           "Jet OLEDB:Registry Path=;" & _
                                           "Jet OLEDB:SFP=False;" & _
                                           "Jet OLEDB:System database=;" & _
                                           "Extended Properties=;" & _
                                           "Mode=Share Deny None;Persist Security Info=False;" & _
                                           "Data Source=" & msPath)

                oConn.Open()
                lstIndividual.Items.Clear()

                If moLongNN.GetTrainedNets(oConn, msUniqueID, enuNetworkType.enuIndividual, Nothing, Nothing, anIndividuals) Then
                    mnIndividual = nSelectedIndividual
                    If Not anIndividuals Is Nothing Then
                        Array.Sort(anIndividuals)
                        fraIndividual.Enabled = True
                        For Each nIndividual In anIndividuals
                            lstIndividual.Items.Add((nIndividual + 1).ToString)
                        Next

                        ' mnIndividual is set to the saved index even when that index is not in
                        ' the list.
                        lstIndividual.SelectedItem = (nSelectedIndividual + 1).ToString
                    End If
                End If

                oConn.Close()
                oConn.Dispose()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hands every setting back through ByRef arguments. The cutoff, ignored sample and tick
    ''' multiplier values are converted from the text boxes, which assumes the content ValidateInput
    ''' accepts.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Collection, _
                         ByRef oStopNBar As EldeLin.CStopBase, _
                         ByRef oStopNPP As EldeLin.CStopBase, _
                         ByRef nTargetType As OSNeuralNetworkSolver.CNeuralNetwork.enuTargetType, _
                         ByRef bRetrain As Boolean, _
                         ByRef fLongCutoff As Single, _
                         ByRef fShortCutoff As Single, _
                         ByRef bShowLong As Boolean, _
                         ByRef oLongNN As CNeuralNetwork, _
                         ByRef oShortNN As CNeuralNetwork, _
                         ByRef sSelectedSymbol As String, _
                         ByRef nIgnoreSamples As Integer, _
                         ByRef sVBATargetLong As String, _
                         ByRef sVBATargetShort As String, _
                         ByRef bCollect As Boolean, _
                         ByRef bTargetCutoff As Boolean, _
                         ByRef fTickMultiplier As Single, _
                         ByRef dSelectedDate As Date, _
                         ByRef nSelectedIndividual As Integer, _
                         ByRef nClusterMethod As CBlockScoring.enuClusterMethod)
        colInputs = mcolInputs
        oStopNBar = moStopNBar
        oStopNPP = moStopNPP

        nTargetType = mnTargetType
        bRetrain = mbRetrain
        ' CType on text uses the current culture's number format, the same one IsNumeric used
        ' during validation.
        fLongCutoff = CType(txtLongCutoff.Text, Single)
        fShortCutoff = CType(txtShortCutoff.Text, Single)
        bShowLong = mbShowLong
        oLongNN = moLongNN
        oShortNN = moShortNN
        sSelectedSymbol = msSymbol
        nIgnoreSamples = CType(txtIgnore.Text, Integer)
        sVBATargetLong = msVBATargetLong
        sVBATargetShort = msVBATargetShort
        bCollect = mbCollect
        bTargetCutoff = (lstFilterType.SelectedIndex = 1)
        ' The tick multiplier text box is hidden by Initialize, so this returns the value that
        ' Initialize wrote into it.
        fTickMultiplier = CType(txtTickMultiplier.Text, Single)

        dSelectedDate = mdDate
        nSelectedIndividual = mnIndividual

        ' For non-clustered networks the cluster method argument is not written, so the caller's
        ' own value is kept.
        If moLongNN.Cluster Then nClusterMethod = CType(lstClusterMethod.SelectedIndex, CBlockScoring.enuClusterMethod)
    End Sub


    ''' <summary>
    ''' Enables cmdAnalyze only when suitable saved networks exist and every selection list the long
    ''' network needs has a selection. It opens its own connection and queries existence through a
    ''' new temporary network object.
    ''' </summary>
    Private Sub EnablePostTrainingAnalisis()
        Dim oLongNN As New CNeuralNetwork()
        Dim oConLong As CADOConnection
        Dim bBestNetExists As Boolean
        Dim bBestValidNetExists As Boolean
        Dim bBestNetExists2 As Boolean
        Dim bBestValidNetExists2 As Boolean
        Dim bLongValidNetExists As Boolean
        Dim bShortNetExists As Boolean

        oConLong = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";" & _
                                      "Jet OLEDB:Engine Type=5;" & _
                                      "Jet OLEDB:Compact Without Replica Repair=False;" & _
                                      "Jet OLEDB:Create System Database=False;" & _
                                      "Jet OLEDB:Database Locking Mode=1;" & _
                                      "Jet OLEDB:Don't Copy Locale on Compact=False;" & _
                                      "Jet OLEDB:Encrypt Database=False;" & _
                                      "Jet OLEDB:Global Bulk Transactions=1;" & _
                                      "Jet OLEDB:Global Partial Bulk Ops=2;" & _
                                      "Jet OLEDB:Registry Path=;" & _
                                      "Jet OLEDB:SFP=False;" & _
                                      "Jet OLEDB:System database=;" & _
                                      "Extended Properties=;" & _
                                      "Mode=Share Deny None;Persist Security Info=False;" & _
                                      "Data Source=" & msPath)

        oConLong.Open()
        oLongNN.CheckNetworkExistance(oConLong, msUniqueID, bBestNetExists, bBestValidNetExists, bBestNetExists2, bBestValidNetExists2, bLongValidNetExists, bShortNetExists)
        oConLong.Close()
        oConLong.Dispose()

        ' VB gives And precedence over Or, so the first group is (either best net and a long valid
        ' net) or (either best valid net and a short net). For example, a best net plus a long
        ' valid net, with no symbol selected on a non-global network, still leaves the button
        ' disabled.
        cmdAnalyze.Enabled = ((bBestNetExists Or bBestNetExists2) And bLongValidNetExists Or (bBestValidNetExists Or bBestValidNetExists2) And bShortNetExists) And _
                             (IIf(moLongNN.Global, True, (Not (lstSymbol.SelectedIndex = -1)))) And _
                             (IIf(moLongNN.Dynamic, (Not (lstDate.SelectedIndex = -1)), True)) And _
                             (IIf(moLongNN.Cluster, (Not (lstIndividual.SelectedIndex = -1)), True))

    End Sub

    ''' <summary>
    ''' Fetches text descriptions of the long and short networks for the given selection and shows
    ''' them. The existence flags it also returns are not used here.
    ''' </summary>
    Private Sub DisplayNNInfo(ByVal sSymbol As String, _
                              ByVal dDate As Date, _
                              ByVal nIndividual As Integer)
        Dim bBestNetExists As Boolean
        Dim bBestValidNetExists As Boolean
        Dim sInformationLong As String
        Dim sInformationShort As String

        moLongNN.GetNetworkInfo(msPath, msUniqueID, sSymbol, dDate, nIndividual, bBestNetExists, bBestValidNetExists, sInformationLong, sInformationShort, moLongNN, moShortNN)
        lblInformationLong.Text = sInformationLong
        lblInformationShort.Text = sInformationShort
    End Sub

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Returns True only when the end is reached. Each Exit Function leaves the default False after
    ''' showing a message, so OK keeps the form open.
    ''' </summary>
    Private Function ValidateInput() As Boolean
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
        Dim nCutOff As Integer

        ' An empty long cutoff is rejected with the same numeric message. The short cutoff is
        ' checked only after the long one is present.
        If Len(Trim(txtLongCutoff.Text)) > 0 Then
            If Not IsNumeric(Trim(txtLongCutoff.Text)) Then
                MsgBox(TL("The long filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If

            If Not IsNumeric(Trim(txtShortCutoff.Text)) Then
                MsgBox(TL("The short filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            End If

            ' In Target mode the cutoffs need only be numeric. The tick multiplier is checked for
            ' a number other than zero only when extra targets are on.
            If lstFilterType.SelectedIndex = 1 Then
                If mbExtraTargets Then
                    If Not IsNumeric(Trim(txtTickMultiplier.Text)) Then
                        MsgBox(TL("The tick multiplier value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                        Exit Function
                    ElseIf CType(Trim(txtTickMultiplier.Text), Single) = 0 Then
                        MsgBox(TL("The tick multiplier cannot be zero!"), MsgBoxStyle.Exclamation)
                        Exit Function
                    End If
                End If
            Else
                ' In Score mode both cutoffs must convert to an integer from 0 to 100. The
                ' conversion rounds, so "100.4" becomes 100 and passes, while "100.6" becomes 101
                ' and fails.
                nCutOff = CType(Trim(txtLongCutoff.Text), Integer)
                If nCutOff < 0 Or nCutOff > 100 Then
                    MsgBox(TL("The long score cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If

                nCutOff = CType(Trim(txtShortCutoff.Text), Integer)
                If nCutOff < 0 Or nCutOff > 100 Then
                    MsgBox(TL("The short score cutoff value needs to be between 0 and 100!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If

            End If
        Else
            MsgBox(TL("The long filter cutoff value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
            Exit Function
        End If

        ' An empty ignored sample field passes validation. A filled one must be numeric and
        ' convert to an integer from 0 to 49.
        If Len(Trim(txtIgnore.Text)) > 0 Then
            If Not IsNumeric(Trim(txtIgnore.Text)) Then
                MsgBox(TL("The sample validation value needs to be a numeric value!"), MsgBoxStyle.Exclamation)
                Exit Function
            Else
                nCutOff = CType(Trim(txtIgnore.Text), Integer)
                If (nCutOff < 0) Or (nCutOff > 49) Then
                    MsgBox(TL("The sample validation value needs to be between 0 and 49!"), MsgBoxStyle.Exclamation)
                    Exit Function
                End If
            End If
        End If

        ValidateInput = True

    End Function
    ''' <summary>
    ''' Loads the certainty history for the selection and redraws the plot. When neither series has
    ''' epochs, or when the run is data mining only, a centred message is shown.
    ''' </summary>
    Private Sub DisplayCurves(ByVal sSymbol As String, _
                              ByVal dDate As Date, _
                              ByVal nIndividual As Integer)
        Dim nEpochs1 As Integer
        Dim afValData1() As Single
        Dim afTrainData1() As Single
        Dim nEpochs2 As Integer
        Dim afValData2() As Single
        Dim afTrainData2() As Single
        Dim bData As Boolean

        moLongNN.GetCertainty(msPath, msUniqueID, moLongNN.Global, sSymbol, dDate, nIndividual, nEpochs1, afValData1, afTrainData1, nEpochs2, afValData2, afTrainData2)

        ' Either series having at least one epoch counts as data; with zero epochs in both, only
        ' the message is shown.
        bData = (nEpochs1 > 0) OrElse (nEpochs2 > 0)

        ctlCurvePlot1.CenterLabel = Not bData OrElse moLongNN.DataMining
        ctlCurvePlot1.LabelMessage = IIf(moLongNN.DataMining, "Data Mining Run Only", "Not Yet Trained")

        Dim sValidation As String
        Dim sTraining As String

        ' Without validation the single series is labelled plain Certainty and the validation
        ' label is left empty.
        If moLongNN.Validation Then
            sTraining = TL("Training Certainty")
            sValidation = TL("Validation Certainty")
        Else
            sTraining = TL("Certainty")
            sValidation = ""
        End If

        ' The first and second series are passed with their own epoch counts, each as a training
        ' array followed by a validation array.
        ctlCurvePlot1.Initialize(sTraining, sValidation, TL("Epochs"), 99.0!, True, _
                                 nEpochs1, Nothing, afTrainData1, afValData1, nEpochs2, afTrainData2, afValData2, False)
        ctlCurvePlot1.Refresh()

    End Sub


    ''' <summary>
    ''' Reports whether either sub-dialog asked for a reset of the long network during this form's
    ''' life. The caller reads it after the form closes.
    ''' </summary>
    Friend ReadOnly Property NNResetLong() As Boolean
        Get
            NNResetLong = mbNNResetLong
        End Get
    End Property

    ''' <summary>
    ''' Same as NNResetLong, for the short network.
    ''' </summary>
    Friend ReadOnly Property NNResetShort() As Boolean
        Get
            NNResetShort = mbNNResetShort
        End Get
    End Property
End Class
