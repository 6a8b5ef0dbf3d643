' Presents post-training analysis of the long and short consensus matrices for a set of input
' variables. Initialize stores the caller's inputs, restores the saved long/short choice, and has
' InitStats load both matrices and each variable's score range. ShowPlot then draws the histogram
' picked in cmbPlot and the statistics of the selected variable. The option buttons, the plot list
' and the editor selection all redraw through ShowPlot, but only once mbInitialized is set.
' Removing a variable rewrites the database tables for the shown side, then rebuilds the editor,
' the arrays and the plot; GetValues hands the edited variables and matrices back.
Imports EldeLin.modLocalize
Imports OSUtility.modAITypes
Imports OSUtility.modMiningUtils
Imports OSConsensusMatrixSolver.CMatrix

Friend Class frmBlockConsensusAnalysis
    Inherits EldeLin.frmBase

    ''' <summary>
    ''' Ini section holding the ShowLong key. Initialize reads it and cmdOK_Click writes it, so the
    ''' side last shown is restored next time.
    ''' </summary>
    Private Const SECTION As String = "Analysis"

    ''' <summary>
    ''' msUniqueID prefixes every table name used in ctlAIEditor1_RemoveListOfInputs. msPath is used
    ''' both as the database file and as the ini location.
    ''' </summary>
    Private msUniqueID As String
    Private msPath As String
    Private mcolVariables As Collection

    ''' <summary>
    ''' 1-based copy of mcolVariables; element 0 is unused, so the length is Count + 1.
    ''' </summary>
    Dim matVariables() As TypeInput
    ''' <summary>
    ''' Per-variable score ranges, indexed like matVariables. InitStats recreates them with ReDim,
    ''' so a variable that is not part of a side keeps 0 for that side.
    ''' </summary>
    Dim mafLongMinScore() As Single
    Dim mafLongMaxScore() As Single
    Dim mafShortMinScore() As Single
    Dim mafShortMaxScore() As Single
    Dim mabConditionLong(,) As Boolean
    Dim mabConditionShort(,) As Boolean
    Dim mafTargetLong() As Single
    Dim mafTargetShort() As Single
    ''' <summary>
    ''' Whether each side exists. Removing the last input of a side clears its flag.
    ''' </summary>
    Dim mbLong As Boolean
    Dim mbShort As Boolean

    Dim moLongMatrix As OSConsensusMatrixSolver.CMatrix
    Dim moShortMatrix As OSConsensusMatrixSolver.CMatrix
    ''' <summary>
    ''' Result of LoadMatrix for each side. When it is False, plot 0 shows the "No Trained Matrix"
    ''' label.
    ''' </summary>
    Dim mbLongMatrix As Boolean
    Dim mbShortMatrix As Boolean
    Private mbShowLong As Boolean
    Private mbResearch As Boolean

    ''' <summary>
    ''' Setting the option buttons and the combo index during Initialize raises their events; the
    ''' handlers ignore them until this is True.
    ''' </summary>
    Private mbInitialized As Boolean
    Private msVBABaseName As String
    Dim ctlHistoPlot As New OSUtility.ctlHistogramPlot

    Private WithEvents ctlAIEditor1 As New ctlAIEditor
    Private WithEvents ctlAIStats1 As New ctlAIStats
    Private msSymbol As String


    ''' <summary>
    ''' Order matters: the saved ini choice overrides bShowLong, and InitStats needs the path, ID,
    ''' symbol and side flags assigned first. The editor is initialized with the final side, and the
    ''' first ShowPlot runs before mbInitialized is set.
    ''' </summary>
    Public Sub Initialize(ByVal colVariables As Collection, ByVal sPath As String, ByVal sUniqueID As String, ByVal sVBABaseName As String, ByVal oLongMatrix As OSConsensusMatrixSolver.CMatrix, ByVal oShortMatrix As OSConsensusMatrixSolver.CMatrix, ByVal bLong As Boolean, ByVal bShort As Boolean, ByVal bShowLong As Boolean, ByVal sSymbol As String, ByVal bResearch As Boolean)

        msPath = sPath
        msUniqueID = sUniqueID
        msVBABaseName = sVBABaseName
        mbShowLong = bShowLong
        mbLong = bLong
        mbShort = bShort

        mcolVariables = colVariables
        msSymbol = sSymbol

        moLongMatrix = oLongMatrix
        moShortMatrix = oShortMatrix
        mbResearch = bResearch

        ' The choice saved when the form was last closed replaces the bShowLong argument.
        Dim oIni As New OSUtility.CIni(msPath, msUniqueID)
        mbShowLong = oIni.LoadData(SECTION, "ShowLong", bShowLong)
        oIni.Dispose()


        InitStats()

        ' A side with no matrix cannot be selected.
        optLongs.Enabled = mbLong
        optShorts.Enabled = mbShort

        ' If longs are unavailable, shorts are shown when they exist. Example: bLong=False and
        ' bShort=True gives mbShowLong=False and optShorts checked. If both are False, optLongs is
        ' still checked and mbShowLong is forced True.
        If mbLong = False Then
            mbShowLong = False
        End If

        optLongs.Checked = mbShowLong
        If optLongs.Checked = False And mbShort = True Then
            optShorts.Checked = True
        Else
            optLongs.Checked = True
            mbShowLong = True
        End If
        ctlAIEditor1.Initialize(colVariables, System.IO.Path.GetFileNameWithoutExtension(msPath), msVBABaseName & "Input", False, enuAIType.eConditionalLearning, False, True, mbShowLong, False, False, Nothing, Nothing)
        ctlAIEditor1.EnableCopyPaste = False
        InitPlotList()

        ctlAIStats1.Initialize()


        ' oLongMatrix is read here even when bLong is False, so the caller must pass an object for
        ' it.
        If oLongMatrix.Global = False Then
            Me.Text = Me.Text & " - Symbol: " & sSymbol
        End If



        ShowPlot()

        mbInitialized = True

    End Sub

    ''' <summary>
    ''' Rebuilds matVariables and the range arrays from mcolVariables and loads each enabled side's
    ''' matrix. It is called again after a variable is removed.
    ''' </summary>
    Private Sub InitStats()


        ReDim matVariables(mcolVariables.Count)
        Dim i As Integer
        For i = 1 To mcolVariables.Count
            matVariables(i) = CType(mcolVariables(i), TypeInput)
        Next

        ReDim mafLongMinScore(mcolVariables.Count)
        ReDim mafLongMaxScore(mcolVariables.Count)
        ReDim mafShortMinScore(mcolVariables.Count)
        ReDim mafShortMaxScore(mcolVariables.Count)
        Dim j As Integer

        If mbLong = True Then

            moLongMatrix.Path = msPath
            ' The matrix input count only includes variables used by the long side.
            moLongMatrix.Inputs = OSUtility.modMiningUtils.CountInputs(mcolVariables, True)

            mbLongMatrix = moLongMatrix.LoadMatrix(True, msUniqueID, msSymbol)

            'Get bin for each failure type
            moLongMatrix.SetBinArray(modAIUtils.GetInputTypes(mcolVariables, True))

            Call moLongMatrix.LoadMatrixStatistics(True, msUniqueID, msSymbol)


            ' j is the matrix's own 1-based input position. Short-only variables are skipped
            ' without advancing it. Example: signals Long, Short, Both map variable 1 to matrix
            ' input 1, skip variable 2 (its range stays 0) and map variable 3 to matrix input 2.
            j = 1
            For i = 1 To mafLongMinScore.Length - 1
                If matVariables(i).nSignal <> enuAISignalType.enuShort Then
                    'get target range
                    moLongMatrix.GetMatrixRange(j, mafLongMinScore(i), mafLongMaxScore(i))
                    j += 1
                End If
            Next i
        End If

        If mbShort = True Then

            moShortMatrix.Path = msPath
            moShortMatrix.Inputs = OSUtility.modMiningUtils.CountInputs(mcolVariables, False)

            mbShortMatrix = moShortMatrix.LoadMatrix(False, msUniqueID, msSymbol)

            'Get bin for each failure type
            moShortMatrix.SetBinArray(modAIUtils.GetInputTypes(mcolVariables, False))

            Call moShortMatrix.LoadMatrixStatistics(False, msUniqueID, msSymbol)

            ' Same mapping for the short matrix, skipping long-only variables.
            j = 1
            For i = 1 To mafShortMinScore.Length - 1
                If matVariables(i).nSignal <> enuAISignalType.enuLong Then
                    moShortMatrix.GetMatrixRange(j, mafShortMinScore(i), mafShortMaxScore(i))
                    j += 1
                End If
            Next i
        End If


    End Sub

    ''' <summary>
    ''' The item order must match the Select Case in ShowPlot: 0 is matrix range, 1 is score
    ''' sensitivity and 2 is target sensitivity.
    ''' </summary>
    Private Sub InitPlotList()
        cmbPlot.Items.Clear()
        cmbPlot.Items.Add(TL("Matrix Range"))
        cmbPlot.Items.Add(TL("Score Sensitivity"))
        cmbPlot.Items.Add(TL("Target Sensitivity"))
        cmbPlot.SelectedIndex = 0
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Data Mining and Matrix Analysis")
        cmdClose.Text = TL("&Close")


        ToolTip1.SetToolTip(cmdClose, TL("Close the Post-Training Analyzer."))

        ToolTip1.SetToolTip(cmbPlot, TL("Choose which plot to display."))


    End Sub

    ''' <summary>
    ''' Each child control takes the size of its placeholder label.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()

        ctlHistoPlot.SetControlSize(lblctlHistoPlot)

        ctlAIEditor1.SetControlSize(lblctlAIEditor)
        ctlAIStats1.SetControlSize(lblctlAIStats)


    End Sub

    ''' <summary>
    ''' Persists the shown side before closing. Exceptions are logged only when the filter accepts
    ''' them; any others propagate.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        Dim procName As String = String.Empty
        Try
            Dim oIni As OSUtility.CIni

            oIni = New OSUtility.CIni(msPath, msUniqueID)
            oIni.SaveData(SECTION, "ShowLong", mbShowLong)
            oIni.Dispose()

            Me.Close()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), procName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & procName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Both option buttons share this handler, and the side is read from optLongs alone. The editor
    ''' is reloaded for that side before the plot is redrawn.
    ''' </summary>
    Private Sub optShowLongs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optLongs.CheckedChanged, optShorts.CheckedChanged
        Dim procName As String = String.Empty
        Try

            If mbInitialized = False Then Exit Sub

            mbShowLong = optLongs.Checked

            ctlAIEditor1.InitData(mbShowLong)

            ShowPlot()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), procName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & procName, True)
        End Try

    End Sub

    Private Sub cmbPlot_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbPlot.SelectedIndexChanged
        Dim procName As String = String.Empty
        Try

            If mbInitialized = False Then Exit Sub

            ShowPlot()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), procName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & procName, True)
        End Try

    End Sub

    ''' <summary>
    ''' A different editor row changes which variable's statistics and sensitivity plot are shown.
    ''' </summary>
    Private Sub ctlAIEditor1_SelectedInputChanged() Handles ctlAIEditor1.SelectedInputChanged
        Dim procName As String = String.Empty
        Try

            If mbInitialized = False Then Exit Sub
            ShowPlot()

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), procName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & procName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Removes one selected variable from the shown side. If the matrix table is missing, only the
    ''' editor list changes. Otherwise, after confirmation, the matrix, grid, data and stats tables
    ''' are rewritten so later inputs move down one position. The editor, arrays and plot are then
    ''' rebuilt.
    ''' </summary>
    Private Sub ctlAIEditor1_RemoveListOfInputs() Handles ctlAIEditor1.RemoveListOfInputs
        Dim procName As String = String.Empty
        Dim anInputList() As Integer
        Dim i As Integer
        Dim sSQL As String
        Dim oConn As OSUtility.CADOConnection = Nothing
        Dim nIDDest As Integer
        Dim sLongMatrixTableName As String
        Dim sLongColumnTableName As String
        Dim sLongOutputGridTableName As String
        Dim sShortOutputGridTableName As String
        Dim sLongDataTableName As String
        Dim sBaseStatsTableName As String
        Dim nMatrixInputs As Integer
        Dim sFile As String
        Dim nInput As Integer
        Dim bDataLong As Boolean
        Dim bExists As Boolean

        Try

            anInputList = ctlAIEditor1.GetSelection(Nothing, Nothing)

            ' A missing selection or more than one selected variable is rejected with a warning.
            If anInputList Is Nothing OrElse anInputList.Length > 1 Then
                MsgBox(TL("Select one variable to delete!"), MsgBoxStyle.Exclamation, TL("Post-Training Analysis"))
                Exit Sub
            End If

            ' The "Long" variables hold the names for whichever side is shown. Example: with ID
            ' "X" and shorts shown, this gives "X_Matrix-S".
            sLongMatrixTableName = msUniqueID & CStr(IIf(mbShowLong, "_Matrix-L", "_Matrix-S"))
            sLongColumnTableName = msUniqueID & CStr(IIf(mbShowLong, "_Grid-L", "_Grid-S"))
            sLongOutputGridTableName = msUniqueID & CStr(IIf(mbShowLong, "_Certainty-L", "_Certainty-S"))
            sShortOutputGridTableName = msUniqueID & CStr(IIf(mbShowLong, "_OutputGrid-L", "_OutputGrid-S"))
            sLongDataTableName = msUniqueID & CStr(IIf(mbShowLong, "_Data-L", "_Data-S"))
            sBaseStatsTableName = msUniqueID & "_Stats"

            ' Suffix for the per-input stats tables, such as "X_Stats3-L".
            sFile = IIf(mbShowLong, "-L", "-S")

            oConn = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            oConn.Open()

            'If the Matrix Table does not exist continue with default input list
            bExists = oConn.TableExists(sLongMatrixTableName)
            ' With no matrix table, nothing in the database is changed. InitStats and ShowPlot are
            ' not rerun on this path.
            If bExists = False Then
                Call RemoveInputList(anInputList)
                oConn.Close()
                oConn.Dispose()
                oConn = Nothing
                Exit Sub
            End If

            'Get the number of matrix inputs
            nMatrixInputs = GetInputIndex(matVariables, matVariables.Length - 1, mbShowLong)

            nInput = anInputList(0)

            If MsgBox(TL("You are about to remove the variable " & nInput & " and edit the %1 Matrix." & vbCrLf & "Do you want to proceed?", CStr(IIf(mbShowLong, "Long", "Short"))), MsgBoxStyle.YesNo Or MsgBoxStyle.Question, TL("Post-Training Analysis")) = MsgBoxResult.Yes Then

                bDataLong = oConn.TableExists(sLongDataTableName)
                bExists = oConn.TableExists(sLongMatrixTableName)

                'if only one input left, delete tables, delete long or short values, replace long to short or short to long pass
                If nMatrixInputs <= 1 Then
                    If bExists Then
                        sSQL = "DROP TABLE [" & sLongMatrixTableName & "]"
                        oConn.ExecuteNonQuery(sSQL)
                        sSQL = "DROP TABLE [" & sLongColumnTableName & "]"
                        oConn.ExecuteNonQuery(sSQL)
                        sSQL = "DROP TABLE [" & sLongOutputGridTableName & "]"
                        oConn.ExecuteNonQuery(sSQL)
                        sSQL = "DROP TABLE [" & sShortOutputGridTableName & "]"
                        oConn.ExecuteNonQuery(sSQL)
                    End If
                    If mbShowLong Then
                        mbLong = False
                        mbLongMatrix = False
                    Else
                        mbShort = False
                        mbShortMatrix = False
                    End If


                Else

                    If bExists Then
                        'Delete all records with the ID
                        nIDDest = GetInputIndex(matVariables, nInput, mbShowLong) - 1
                        sSQL = "DELETE FROM [" & sLongMatrixTableName & "] WHERE ID = " & nIDDest
                        oConn.ExecuteNonQuery(sSQL)
                        sSQL = "DELETE FROM [" & sLongColumnTableName & "] WHERE ID = " & nIDDest
                        oConn.ExecuteNonQuery(sSQL)
                    End If

                    If bDataLong Then
                        ' Shifts the later Input/Condition columns down by one, then drops the
                        ' last pair. Example: with 5 inputs and ID 2 removed, Input3←Input4 and
                        ' Input4←Input5, then Input5 is dropped.
                        For i = nIDDest + 1 To nMatrixInputs - 1
                            sSQL = "UPDATE [" & sLongDataTableName & "] SET [Input" & i & "] = [Input" & i + 1 & "]"
                            oConn.ExecuteNonQuery(sSQL)

                            sSQL = "UPDATE [" & sLongDataTableName & "] SET [Condition" & i & "] = [Condition" & i + 1 & "]"
                            oConn.ExecuteNonQuery(sSQL)
                        Next

                        sSQL = "ALTER TABLE [" & sLongDataTableName & "] DROP [Input" & nMatrixInputs & "]"
                        oConn.ExecuteNonQuery(sSQL)

                        sSQL = "ALTER TABLE [" & sLongDataTableName & "] DROP [Condition" & nMatrixInputs & "]"
                        oConn.ExecuteNonQuery(sSQL)
                    End If

                    'Delete Stats Tables
                    sSQL = "DROP TABLE [" & sBaseStatsTableName & (nIDDest + 1) & sFile & "]"
                    oConn.ExecuteNonQuery(sSQL)

                    For i = nIDDest + 2 To nMatrixInputs

                        oConn.CopyTable(msPath, sBaseStatsTableName & i & sFile, sBaseStatsTableName & (i - 1) & sFile)
                        sSQL = "DROP TABLE [" & sBaseStatsTableName & i & sFile & "]"
                        oConn.ExecuteNonQuery(sSQL)
                    Next

                    ' Keeps the matrix's input count in step with the tables just shortened.
                    If mbShowLong Then
                        moLongMatrix.Inputs = moLongMatrix.Inputs - 1
                    Else
                        moShortMatrix.Inputs = moShortMatrix.Inputs - 1
                    End If
                End If


                ' The connection is closed before ReorderTable, which is given the file path
                ' rather than this connection.
                oConn.Close()
                oConn.Dispose()
                oConn = Nothing

                'reorder (matrix sort by input)
                If nMatrixInputs > 1 And bExists Then
                    ' Re-sorts the matrix and grid tables after their rows were deleted.
                    Call ReorderTable(sLongMatrixTableName, 0, 5000, msPath, True)
                    Call ReorderTable(sLongColumnTableName, 0, 5000, msPath, True)
                End If


                ' mcolVariables must be updated before InitStats, which rebuilds matVariables and
                ' the score ranges from it.
                Call RemoveInputList(anInputList)


                InitStats()

                ShowPlot()

            Else
                oConn.Close()
                oConn.Dispose()
                oConn = Nothing
            End If


        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), procName)
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & procName, True)
        Finally
            If oConn IsNot Nothing Then
                oConn.Close()
                oConn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Plot data comes from the matrix of the shown side. The statistics panel is filled from the
    ''' selected editor row.
    ''' </summary>
    Private Sub ShowPlot()
        Dim anInputList() As Integer
        Dim afBinScores() As Single
        Dim afTargets() As Single
        Dim sScoreDesc As String
        Dim fTarget As Single
        Dim sTargetDesc As String
        Dim fTargetStdDev As Single
        Dim nInputType As Integer
        Dim i As Integer
        Dim nInputIndex As Integer
        Dim oMatrix As OSConsensusMatrixSolver.CMatrix = IIf(mbShowLong, moLongMatrix, moShortMatrix)
        Dim tStats As OSUtility.modMiningUtils.tVariableStatistics

        nInputIndex = -1

        anInputList = ctlAIEditor1.GetSelection(Nothing, Nothing)
        If anInputList IsNot Nothing Then
            nInputIndex = anInputList(0)
        End If

        ' nInputIndex is the variable's position in mcolVariables, while i is the editor's
        ' selected row. The row indexes matVariableStats and the matrix calls. Plots 1 and 2 use i
        ' only when a variable is selected.
        If nInputIndex > 0 Then
            nInputType = CType(mcolVariables(nInputIndex), TypeInput).nType
            'get variable based on Row Index
            i = ctlAIEditor1.tdbAIEditor.SelectedRows(0)
            tStats = oMatrix.matVariableStats(i)
            Call ctlAIStats1.DisplayGridStats(oMatrix.matVariableStats(i), nInputType)
        End If

        ' Resets the cleared state; plots 1 and 2 set it again when no variable is selected.
        ctlHistoPlot.Clear = False

        Select Case cmbPlot.SelectedIndex
            Case 0
                sScoreDesc = "Score Range"
                ctlHistoPlot.LabelMessage = "No Trained Matrix"

                ' Plots each variable's min/max score range. The centered label appears only when
                ' that side's matrix failed to load.
                If mbShowLong = True Then
                    ctlHistoPlot.CenterLabel = Not mbLongMatrix
                    ctlHistoPlot.Initialize(sScoreDesc, "", TL("Variables"), mafLongMinScore, mafLongMaxScore, True, False, 0, False, False, 100, 100, 0, 0, True, False)
                Else
                    ctlHistoPlot.CenterLabel = Not mbShortMatrix
                    ctlHistoPlot.Initialize(sScoreDesc, "", TL("Variables"), mafShortMinScore, mafShortMaxScore, False, False, 0, False, False, 100, 100, 0, 0, True, False)
                End If
                ctlHistoPlot.Refresh()
            Case 1 'Score Sensitivity
                If nInputIndex > 0 Then
                    sScoreDesc = "Score"
                    ctlHistoPlot.CenterLabel = False
                    ' If GetScores returns False, the plot is not re-initialized but is still
                    ' refreshed.
                    If oMatrix.GetScores(i, afBinScores, afTargets) Then
                        ctlHistoPlot.CenterLabel = False
                        ctlHistoPlot.Initialize("Predicted " & sScoreDesc, "Actual " & sScoreDesc, TL("Variable " & nInputIndex), afBinScores, afTargets, mbShowLong, False, nInputType, False, False, 100, 100, 0, 0, False, False)
                    End If
                Else
                    ctlHistoPlot.CenterLabel = True
                    ctlHistoPlot.LabelMessage = "Select a Variable"
                    ctlHistoPlot.Clear = True
                End If
                ctlHistoPlot.Refresh()
            Case 2
                If nInputIndex > 0 Then
                    sTargetDesc = "Target"
                    ctlHistoPlot.CenterLabel = False
                    ' Uses the selected variable's average values from tStats.
                    If oMatrix.GetMatrixPrediction(i, tStats.afAvg, afBinScores, afTargets, fTarget, fTargetStdDev) Then
                        ctlHistoPlot.CenterLabel = False
                        ' A zero standard deviation is replaced by 0.0001, so the plot never
                        ' receives zero for those two arguments.
                        If fTargetStdDev = 0 Then
                            fTargetStdDev = 0.0001
                        End If
                        ' Compared with plot 1, the target and bin arrays are passed in the
                        ' opposite order.
                        ctlHistoPlot.Initialize("Predicted " & sTargetDesc, "Actual " & sTargetDesc, TL("Variable " & nInputIndex), afTargets, afBinScores, mbShowLong, False, nInputType, True, True, fTargetStdDev, fTargetStdDev, fTarget, fTarget, False, False)
                    End If
                Else
                    ctlHistoPlot.CenterLabel = True
                    ctlHistoPlot.LabelMessage = "Select a Variable"
                    ctlHistoPlot.Clear = True
                End If
                ctlHistoPlot.Refresh()
        End Select

    End Sub

    ''' <summary>
    ''' Order matters: remove from the editor, read the remaining variables back into mcolVariables,
    ''' then reload the editor grid from that collection.
    ''' </summary>
    Private Sub RemoveInputList(ByVal anInputList() As Integer)

        'Remove the inputs
        ctlAIEditor1.RemoveInputs(anInputList, mbShowLong)

        'Get the remaining variables
        ctlAIEditor1.GetValues(mcolVariables)

        'Update the Input table
        ctlAIEditor1.InitData(mcolVariables, mbShowLong)

    End Sub

    ''' <summary>
    ''' Lets the caller collect the edited variables and the same two matrix objects, whose Inputs
    ''' may have been reduced by removals.
    ''' </summary>
    Public Sub GetValues(ByRef colInputs As Collection, ByRef oLongMatrix As OSConsensusMatrixSolver.CMatrix, ByRef oShortMatrix As OSConsensusMatrixSolver.CMatrix)

        ctlAIEditor1.GetValues(colInputs)
        oLongMatrix = moLongMatrix
        oShortMatrix = moShortMatrix
    End Sub


End Class
