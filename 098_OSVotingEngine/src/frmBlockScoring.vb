' Presents a dialog for editing a neural-network scoring block: the input editor, the target
' control and the network settings control, plus check boxes for retraining and collecting.
' Initialize must run before the form is shown. It stores the database path, the unique ID and the
' caller's long and short networks, initializes the three controls, and asks the Jet database at
' msPath which trained networks exist. On OK the edits are validated; if trained networks exist
' and something changed, the user must agree before the stored results are deleted and the
' database is compacted. The caller then reads the settings through GetValues and learns of any
' deletion through NNReset.
#Region "Imports"

Imports EldeLin
Imports EldeLin.modLocalize
Imports EldeLin.modOTError
Imports OSNeuralNetworkSolver
Imports OSNeuralNetworkSolver.CNeuralNetwork
Imports OSUtility
Imports OSUtility.CADOConnection
Imports OSUtility.CIni
Imports OSUtility.modAITypes
Imports OSUtility.modDBUtils
Imports OSUtility.modMiningUtils
Imports OSUtility.modStringUtils
Imports OSVotingEngine.modVBA
#End Region

Friend Class frmBlockScoring
    Inherits EldeLin.frmBase

#Region "Events"
    ''' <summary>
    ''' Declared WithEvents so that the editor's AddNewInput event reaches tdbAIEditor_AddNewInput.
    ''' </summary>
    Friend WithEvents ctlAIEditor1 As New ctlAIEditor
#End Region

#Region "Procedures"

#Region "Form Specific"
    Public Sub New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub
    ''' <summary>
    ''' Button labels depend on mdelAddParam, which only Initialize sets. With a delegate, OK
    ''' becomes Close and Cancel is hidden; without one, the normal OK/Cancel pair is shown.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        Me.Text = TL("NN Score")
        If mdelAddParam Is Nothing Then
            cmdOK.Text = TL("&OK")
            cmdCancel.Text = TL("&Cancel")
        Else
            cmdOK.Text = TL("&Close")
            cmdCancel.Visible = False
        End If
        cmdReset.Text = TL("Reset NN")
        chkRetrain.Text = TL("Train NN")
        ToolTip1.SetToolTip(cmdOK, TL("Accept the changes."))
        ToolTip1.SetToolTip(cmdCancel, TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdReset, TL("Delete the trained networks."))
        ToolTip1.SetToolTip(chkRetrain, TL("Enable this network for training."))

    End Sub
    ''' <summary>
    ''' Sizes each embedded control to the label that reserves its place on the form.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()

        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlAITarget1.SetControlSize(lblctlAITarget)
        ctlNNSettings1.SetControlSize(lblctlNNSettings)

    End Sub
    ''' <summary>
    ''' Builds a CIni for the database path and unique ID and disposes it at once. This is skipped
    ''' when either string is empty, for example if Initialize never ran.
    ''' </summary>
    Private Sub frmBlockScoring_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed

        Dim sNativeErrStack As String = String.Empty

        Try

            If Len(msPath) > 0 And Len(msUniqueID) > 0 Then
                With New CIni(msPath, msUniqueID)
                    .Dispose()
                End With
            End If

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            ' Reached only when FilterNativeException accepts the exception; it also fills
            ' sNativeErrStack, which is appended to the log. Any other exception propagates to the
            ' caller.
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try

    End Sub

#End Region

#Region "Converted Form"

    ''' <summary>
    ''' Accepts the dialog only after the inputs are non-empty and both sub-controls validate;
    ''' otherwise the form stays open.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sNativeErrStack As String = String.Empty

        Try

            With New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

                ' In read-only mode the dialog ends with Cancel before any validation or deletion.
                ' Setting DialogResult on a modal form also closes it.
                If mbBlockReadOnly Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Exit Sub
                End If

                Dim colInputs As Microsoft.VisualBasic.Collection = Nothing
                ' GetValues fills the collection ByRef. An empty input list blocks acceptance and
                ' leaves the dialog open.
                ctlAIEditor1.GetValues(colInputs)
                If colInputs.Count = 0 Then
                    MsgBox(TL("No inputs were specified!"), MsgBoxStyle.Exclamation, TL("NN Score"))
                    Exit Sub
                End If

                If ValidateInput() = True Then

                    ' Combines the flag set by AddNewInput with the Dirty flags of the target and
                    ' settings controls, so an edit in any of the three counts.
                    mbDirty = mbDirty Or ctlAITarget1.Dirty Or ctlNNSettings1.Dirty

                    Dim bDelete As Boolean

                    ' If trained networks exist and something changed, the user must confirm, and
                    ' Cancel leaves the dialog open unchanged. In every other case bDelete only
                    ' means "proceed". Example: mbLong=True and mbDirty=False gives bDelete=True,
                    ' but the inner check skips deletion and the form just closes with OK.
                    If (mbLong Or mbShort) And mbDirty Then
                        If MsgBox(TL("The changes you have made require that you delete the trained networks.  Are you sure?"), MsgBoxStyle.OkCancel, TL("NN Score")) = MsgBoxResult.Ok Then
                            bDelete = True
                        Else
                            bDelete = False
                        End If
                    Else
                        bDelete = True
                    End If

                    If bDelete = True Then
                        If mbDirty = True Then
                            ' Removes the stored results for this ID, compacts the file, and
                            ' records the reset for NNReset. Retrain is forced on when networks
                            ' had existed, so they are rebuilt.
                            CNeuralNetwork.DeleteResults(msPath, msUniqueID, False)
                            DBCompact(msPath)
                            mbNNReset = True
                            If (mbLong Or mbShort) = True Then
                                chkRetrain.Checked = True
                            End If
                        End If
                        Me.DialogResult = Windows.Forms.DialogResult.OK
                        Me.Close()
                    End If
                End If

            End With

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Closes without setting DialogResult; a form shown modally reports Cancel when closed this
    ''' way.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sNativeErrStack As String = String.Empty

        Try

            Me.Close()

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' After confirmation, deletes the stored results, compacts the database, and resets both
    ''' network objects. Because these are the caller's own instances passed to Initialize, the
    ''' caller sees the reset too.
    ''' </summary>
    Private Sub cmdReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReset.Click

        Dim sNativeErrStack As String = String.Empty
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim bLongT As Boolean
        Dim bShortT As Boolean

        Try

            Dim oConn As CADOConnection
            Dim oNN As New CNeuralNetwork

            If MsgBox(TL("Do you want to delete the trained network(s)?"), MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
                CNeuralNetwork.DeleteResults(msPath, msUniqueID, False)
                DBCompact(msPath)
                moLongNN.ResetNetwork()
                moShortNN.ResetNetwork()
                mbNNReset = True
                oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                ' Re-queries the database; mbLong and mbShort are passed ByRef and refreshed in
                ' place with what still exists.
                oNN.CheckNetworkExistance(oConn, msUniqueID, mbLong, mbShort, bLongT, bShortT, bLong, bShort)
                oConn.Close()
                oConn.Dispose()

                ' Reset stays visible only while a network remains, and Retrain is checked when
                ' none remain. Unlike Initialize, the T flags are not considered here.
                cmdReset.Visible = mbLong Or mbShort
                chkRetrain.Checked = Not (mbLong Or mbShort)
            End If

            oNN = Nothing

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Recounts the inputs separately for the long (True) and short (False) sides. The counts are
    ''' pushed into the settings control and saved, and automatic settings are applied per side.
    ''' </summary>
    Private Sub tdbAIEditor_AddNewInput() Handles ctlAIEditor1.AddNewInput
        Dim sNativeErrStack As String = String.Empty

        Try
            Dim colInputs As Microsoft.VisualBasic.Collection = Nothing
            ctlAIEditor1.GetValues(colInputs)

            moLongNN.Inputs = CountInputs(colInputs, True)
            moShortNN.Inputs = CountInputs(colInputs, False)
            ctlNNSettings1.ChangeInput(moLongNN.Inputs, moShortNN.Inputs)
            ctlNNSettings1.SaveSettings(moLongNN.Inputs, moShortNN.Inputs)
            ctlNNSettings1.SetAutomaticSettings(moLongNN.Inputs, True)
            ctlNNSettings1.SetAutomaticSettings(moShortNN.Inputs, False)


            ' Marks the block changed, so OK will ask before deleting trained networks.
            mbDirty = True

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try

    End Sub
    ''' <summary>
    ''' Copies the long-side network tables to short-side names by swapping the -L suffix for -S.
    ''' For ID "B1", "B1_Grid-L" becomes "B1_Grid-S".
    ''' </summary>
    Private Sub cmdDuplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDuplicate.Click

        Dim sNativeErrStack As String = String.Empty

        Try

            ' Only a network trained for longs (enuLong) may be copied to the short side.
            If moLongNN.TrainFor <> CNeuralNetwork.enuTrainFor.enuLong Then
                MsgBox(TL("Train the network for Longs only to use this feature!"), MsgBoxStyle.Exclamation, TL("NN Score Block"))
                Exit Sub
            End If

            ' Using disposes the connection even if a copy throws.
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()

                ' CopyTable skips each pair whose source is missing or whose target already
                ' exists, so some of these five copies may do nothing.
                CopyTable(oConn, msUniqueID & "_Winputhidden-L", msUniqueID & "_Winputhidden-S")
                CopyTable(oConn, msUniqueID & "_Whiddenhidden-L", msUniqueID & "_Whiddenhidden-S")
                CopyTable(oConn, msUniqueID & "_Whiddenoutput-L", msUniqueID & "_Whiddenoutput-S")
                CopyTable(oConn, msUniqueID & "_Grid-L", msUniqueID & "_Grid-S")
                CopyTable(oConn, msUniqueID & "_Certainty-L", msUniqueID & "_Certainty-S")

                oConn.Close()
            End Using

            Exit Sub

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeErrStack)
            LogError(ex, Err().Number, Err().Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrStack, True)
            Exit Sub
        End Try

    End Sub
#End Region
#End Region

#Region "Class"

#Region "Declarations"
    ''' <summary>
    ''' Database file used as the connection's Data Source, for compaction and for table copies.
    ''' </summary>
    Private msPath As String
    ''' <summary>
    ''' Prefix of this block's table names and the key passed to DeleteResults and
    ''' CheckNetworkExistance.
    ''' </summary>
    Private msUniqueID As String
    Private msVBABaseName As String
    Friend ctlAITarget1 As New ctlAITarget
    Friend ctlNNSettings1 As New OSNeuralNetworkSolver.ctlNNSettings
    ''' <summary>
    ''' Set by input additions and cleared at the end of Initialize; OK ORs in the sub-control
    ''' flags.
    ''' </summary>
    Private mbDirty As Boolean

    ''' <summary>
    ''' References to the caller's network objects, not copies; ResetNetwork and the settings
    ''' control act on the caller's instances.
    ''' </summary>
    Private moLongNN As CNeuralNetwork
    Private moShortNN As CNeuralNetwork
    ''' <summary>
    ''' Whether trained long/short networks exist, as reported by CheckNetworkExistance in
    ''' Initialize and after Reset.
    ''' </summary>
    Private mbLong As Boolean
    Private mbShort As Boolean
    ''' <summary>
    ''' Set when this dialog deleted stored results; read by the caller through NNReset.
    ''' </summary>
    Private mbNNReset As Boolean
    Private mbShowLong As Boolean
    Private mbInitialized As Boolean
    Private mbExtraTargets As Boolean
    ''' <summary>
    ''' A non-Nothing delegate disables Reset, forces and locks Retrain, relabels OK as Close and
    ''' hides Cancel. It is also handed to all three sub-controls.
    ''' </summary>
    Private mdelAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter

#End Region

#Region "Functions/Subs"
    ''' <summary>
    ''' Stores the caller's state, initializes the sub-controls, then sets button visibility from
    ''' what the database holds. Call it before the form is shown, since every handler depends on
    ''' msPath, msUniqueID and the network objects.
    ''' </summary>
    Public Sub Initialize(ByVal sPath As String, _
                               ByVal sUniqueID As String, _
                               ByVal colInputs As Microsoft.VisualBasic.Collection, _
                               ByVal oStopNBar As EldeLin.CStopBase, _
                               ByVal oStopNPP As EldeLin.CStopBase, _
                               ByVal nTargetType As CNeuralNetwork.enuTargetType, _
                               ByVal bRetrain As Boolean, _
                               ByVal bShowLong As Boolean, _
                               ByVal oLongNN As CNeuralNetwork, _
                               ByVal oShortNN As CNeuralNetwork, _
                               ByVal sVBABaseName As String, _
                               ByVal bResearch As Boolean, _
                               ByVal fParameter As Single, _
                               ByVal sVBATargetLong As String, _
                               ByVal sVBATargetShort As String, _
                               ByVal bCollect As Boolean, _
                               ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter)

        Dim oNN As New CNeuralNetwork
        Dim bLong As Boolean
        Dim bShort As Boolean
        Dim bLongT As Boolean
        Dim bShortT As Boolean
        Dim oConn As CADOConnection
        ' These two locals are passed to the target control as fixed values;
        ' bPositionDetermination is never assigned, so it stays False.
        Dim nTargetPositionsLong As Integer = 10
        Dim bPositionDetermination As Boolean

        mdelAddParam = delAddParam

        msPath = sPath
        msUniqueID = sUniqueID
        mbNNReset = False
        mbShowLong = bShowLong
        msVBABaseName = sVBABaseName
        mbExtraTargets = bResearch

        moLongNN = oLongNN
        moShortNN = oShortNN

        ctlAIEditor1.Initialize(colInputs, IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, CType(0, enuAIType), False, False, True, False, False, Nothing, mdelAddParam)
        ctlAITarget1.Initialize(IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Target", oStopNBar, oStopNPP, nTargetType, False, bResearch, fParameter, sVBATargetLong, sVBATargetShort, nTargetPositionsLong, bPositionDetermination, 0, bPositionDetermination, 0, mdelAddParam)

        ctlNNSettings1.Initialize(oLongNN, oShortNN, bShowLong, True, bResearch, mdelAddParam)

        oConn = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
        oConn.Open()
        ' Fills mbLong and mbShort and the local T flags ByRef. Only the member flags outlive this
        ' call.
        oNN.CheckNetworkExistance(oConn, msUniqueID, mbLong, mbShort, bLongT, bShortT, bLong, bShort)
        oConn.Close()
        oConn.Dispose()

        ' Reset is offered when any of the four existence flags is set.
        cmdReset.Visible = mbLong Or mbShort Or bLongT Or bShortT
        chkRetrain.Checked = bRetrain
        If bResearch = True Then
            chkCollect.Checked = bCollect
        End If

        ' Duplicate appears only in research mode and only when a long network exists to copy.
        cmdDuplicate.Visible = bResearch And mbLong
        chkCollect.Visible = bResearch

        ' Delegate mode overrides the Retrain value from bRetrain set just above.
        If Not mdelAddParam Is Nothing Then
            cmdReset.Enabled = False
            chkRetrain.Checked = True
            chkRetrain.Enabled = False
        End If

        ' Cleared after all setup, so the dialog starts unchanged and only later edits make it
        ' dirty.
        mbDirty = False

        mbInitialized = True

    End Sub

    ''' <summary>
    ''' "=" binds tighter than And, so the test reads "source exists And (target exists = False)":
    ''' existing short tables are never overwritten.
    ''' </summary>
    Private Sub CopyTable(ByVal oConn As CADOConnection, ByVal sTableLong As String, ByVal sTableShort As String)

        If oConn.TableExists(sTableLong) And oConn.TableExists(sTableShort) = False Then
            oConn.CopyTable(msPath, sTableLong, sTableShort)
        End If

    End Sub
    ''' <summary>
    ''' Reads the edited settings back through ByRef parameters, normally after OK. The extra target
    ''' arguments are passed as fixed zeros and False.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Microsoft.VisualBasic.Collection, ByRef oStopNBar As EldeLin.CStopBase, ByRef oStopNPP As EldeLin.CStopBase, ByRef nTargetType As CNeuralNetwork.enuTargetType, ByRef bRetrain As Boolean, ByRef bShowLong As Boolean, ByRef oLongNN As CNeuralNetwork, ByRef oShortNN As CNeuralNetwork, ByRef fParameter As Single, ByRef sVBATargetLong As String, ByRef sVBATargetShort As String, ByRef bCollect As Boolean)

        ctlAIEditor1.GetValues(colInputs)

        ' Fixed zeros and False fill the extra target arguments.
        ctlAITarget1.GetValues(oStopNBar, oStopNPP, nTargetType, fParameter, sVBATargetLong, sVBATargetShort, 0, False, 0, False, 0)
        ctlNNSettings1.GetValues(oLongNN, oShortNN, bShowLong)

        bRetrain = chkRetrain.Checked
        bCollect = chkCollect.Checked

    End Sub

    ''' <summary>
    ''' Validates the target control first; the settings control is checked only if that passes. The
    ''' result is True only when both accept.
    ''' </summary>
    Private Function ValidateInput() As Boolean

        Dim bValid As Boolean

        If ctlAITarget1.ValidateInput = False Then
            bValid = False
        ElseIf ctlNNSettings1.ValidateInput(True) = False Then
            bValid = False
        Else
            bValid = True
        End If

        ValidateInput = bValid

    End Function
#End Region

#Region "A-Props"
    ''' <summary>
    ''' True once OK or Reset in this dialog deleted the stored network results; False from
    ''' Initialize otherwise.
    ''' </summary>
    Friend ReadOnly Property NNReset() As Boolean

        Get

            NNReset = mbNNReset

        End Get

    End Property
#End Region

#End Region
End Class
