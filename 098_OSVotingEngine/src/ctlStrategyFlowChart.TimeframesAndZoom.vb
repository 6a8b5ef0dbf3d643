' Manages the strategy flow chart's side settings and view state: it clears drawn blocks, fills
' the timeframe grid and the setup and chart-template lists, saves the timeframe choices, scales
' the drawing for zoom, steps vote-probe mode between records, and checks a strategy's block tree
' before use. Timeframes move from mcolAllTimeFrames and mcolEnabledTimeFrames into the
' mdtTimeFrames table in InitializeTimeframes and back in SaveTimeframes, so the table is the only
' place user edits live between those two calls. Zoom and probe calls change shared drawing or
' record fields and then rebuild the view. The Test methods drive the same handlers a mouse would,
' by setting the fields those handlers read first.
Option Strict Off
Option Explicit On
Imports EldeLin
Imports OSUtility
Imports System
Imports OSUtility.modDBUtils
Imports OSUtility.modAppUtils
Imports EldeLin.modOTError

Partial Public Class ctlStrategyFlowChart
    Inherits EldeLin.ctlBase

  'Data Provider

  'Drawing variables

    Public Sub ResetFlowChart()
        Dim sSourceProcedure As String = String.Empty

        Try
			' AutoScrollPosition reads back as negative offsets but must be set with positive
			' ones, so Math.Abs keeps the values ready to restore the scroll position once the
			' blocks are gone.
			Dim oOffsets As Point = New Point(Math.Abs(Me.pnlFlowChart.AutoScrollPosition.X), Math.Abs(Me.pnlFlowChart.AutoScrollPosition.Y))
			Dim oCtl As Control
			Dim oBlk As ctlBlock
			Dim nControl As Integer
			Dim nTestCtl As Integer

			' A chart that was never initialized has no blocks to remove, so nothing is reset.
			If mbInitialized = False Then Exit Sub

			mcolStrategies = New SortedList()

			nTestCtl = 0
            ' The index only moves past controls that stay; removing a block shifts the next
            ' control down into the same index, so incrementing after a removal would skip it.
            While nControl <= Me.pnlFlowChart.Controls.Count - 1
                oCtl = Me.pnlFlowChart.Controls(nControl)
                If TypeOf oCtl Is ctlBlock Then
                    oBlk = DirectCast(oCtl, ctlBlock)
                    Me.pnlFlowChart.Controls.Remove(oBlk)
                    ' Detaching every handler before Dispose keeps the panel's handlers from
                    ' staying attached to disposed blocks.
                    RemoveHandler oBlk.Click, AddressOf BlockClick
                    RemoveHandler oBlk.DoubleClick, AddressOf BlockDoubleClick
                    RemoveHandler oBlk.CheckChanged, AddressOf BlockCheckedChanged

                    RemoveHandler oBlk.MouseUp, AddressOf BlockMouseUp

                    RemoveHandler oBlk.MouseDown, AddressOf BlockMouseDown

                    RemoveHandler oBlk.MouseMove, AddressOf BlockMouseMove

                    RemoveHandler oBlk.DeleteBlock, AddressOf DeleteBlock
                    oBlk.Dispose()

                Else
                    nControl = nControl + 1
                End If
                nTestCtl = nTestCtl + 1
            End While
            ' Clearing the flag makes a second call return at once until the chart is initialized
            ' again.
            mbInitialized = False
			Me.pnlFlowChart.AutoScrollPosition = oOffsets

		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
		End Try
	End Sub

    ''' <summary>
    ''' Rebuilds the timeframe table with one row per known period, marking it enabled when that
    ''' period is in the enabled collection, and restores the grid layout from the given ini.
    ''' </summary>
    Private Sub InitializeTimeframes(ByVal oIni As CIni)
        Dim anStandardColWidths() As Integer = New Integer() {27, 30}
        Dim oPeriod As CPeriod
        Dim bEnabled As Boolean

        mdtTimeFrames = New DataTable()
        optTimeframeAll.Checked = mbAllTimeFrames
        optTimeFrameCustom.Checked = Not mbAllTimeFrames

        mdtTimeFrames.Columns.Add("Enabled", System.Type.GetType("System.Boolean"))
        mdtTimeFrames.Columns.Add("TimeFrame", System.Type.GetType("System.String"))

 		' The grid is prepared and its saved layout loaded before any data is bound, with 27 and
 		' 30 as the widths passed in as the standard set.
 		CGrid.InitGrid(tdbTimeframes)
		CGrid.LoadGrid(oIni, tdbTimeframes, anStandardColWidths)

		' Only the Enabled check box stays editable; the description column identifies the period
		' and is what SaveTimeframes matches on.
		tdbTimeframes.Splits(0).DisplayColumns("TimeFrame").Locked = True
		tdbTimeframes.MultiSelect = C1.Win.C1TrueDBGrid.MultiSelectEnum.None
		tdbTimeframes.MarqueeStyle = C1.Win.C1TrueDBGrid.MarqueeEnum.DottedCellBorder

		For Each oPeriod In mcolAllTimeFrames.Values
			' The enabled collection is keyed by the period object itself, as SaveTimeframes adds
			' it, so Contains finds it by that object.
			bEnabled = mcolEnabledTimeFrames.Contains(oPeriod)
            mdtTimeFrames.Rows.Add(bEnabled, oPeriod.Description)
        Next

        ' With "all timeframes" chosen the grid is left unbound, though the table is still filled
        ' so SaveTimeframes can read it.
        If optTimeFrameCustom.Checked Then
            tdbTimeframes.SetDataBinding(mdtTimeFrames, "", True)
        End If

 	End Sub

	''' <summary>
	''' Fills the setup list with a (Default) entry first and then every setup from
	''' goEasySetupManager, selecting the one whose name matches sCurrentSetup without regard to
	''' case.
	''' </summary>
	Private Sub InitializeSetups(ByVal sCurrentSetup As String)
        Dim oSetup As IEasySetup
		Dim oItem As ListItem

		cmbSetup.Items.Clear()

		'Default
		oItem = New ListItem("", "(Default)")
		cmbSetup.Items.Add(oItem)

		For Each oSetup In goEasySetupManager.Setups
			oItem = New ListItem(oSetup.Name, oSetup.Name)
			cmbSetup.Items.Add(oItem)

			' If more than one setup matches case-insensitively, the last one in the loop stays
			' selected.
			If String.Compare(sCurrentSetup, oSetup.Name, True) = 0 Then
				cmbSetup.SelectedItem = oItem
			End If
        Next

        ' An empty or unknown current setup leaves nothing selected, so the (Default) entry at
        ' index 0 is chosen.
        If cmbSetup.SelectedIndex < 0 Then
            cmbSetup.SelectedIndex = 0
        End If

	End Sub

	''' <summary>
	''' The setup chosen for the strategy's signals, empty for (Default).
	''' </summary>
	Public ReadOnly Property Setup() As String
		Get
			If cmbSetup.SelectedIndex < 0 Then Return ""
			' The data part of the selected item is returned, not its displayed text, so (Default)
			' gives "" while named setups give their name.
			Return CStr(CType(cmbSetup.SelectedItem, ListItem).oData)
		End Get
	End Property

	''' <summary>
	''' The chart template chosen for the strategy's signals.
	''' </summary>
	Public ReadOnly Property ChartTemplate() As String
		Get
			If cmbChartTemplate.SelectedIndex < 0 Then Return ""
			Return CStr(CType(cmbChartTemplate.SelectedItem, ListItem).oData)
		End Get
	End Property

	''' <summary>
	''' Fills the chart-template list from goChartTemplateManager and selects the entry whose name
	''' matches sCurrentTemplate without regard to case.
	''' </summary>
	Private Sub InitializeChartTemplates(ByVal sCurrentTemplate As String)
        Dim nTemplate As Integer
        Dim nTemplateCount As Integer
        Dim asTemplates() As String
		Dim oItem As ListItem
        Dim sDefaultTemplate As String

		cmbChartTemplate.Items.Clear()

		' GetTemplateNames fills the array and returns how many entries to read from it.
		nTemplateCount = goChartTemplateManager.GetTemplateNames(asTemplates)

		For nTemplate = 0 To nTemplateCount - 1

	        oItem = New ListItem(asTemplates(nTemplate), asTemplates(nTemplate))
		    cmbChartTemplate.Items.Add(oItem)

			If String.Compare(sCurrentTemplate, asTemplates(nTemplate), True) = 0 Then
                cmbChartTemplate.SelectedItem = oItem
            End If
        Next

        ' When no name matched, the manager's default template name is used for the selection
        ' instead.
        If cmbChartTemplate.SelectedIndex < 0 Then
            sDefaultTemplate = goChartTemplateManager.GetDefaultTemplate()
            oItem = New ListItem(sDefaultTemplate, sDefaultTemplate)
            cmbChartTemplate.SelectedItem = oItem
        End If
    End Sub

    ''' <summary>
    ''' Saves the timeframe grid layout to the profile ini and copies the user's choices from the
    ''' table back into mbAllTimeFrames and mcolEnabledTimeFrames.
    ''' </summary>
    Public Sub SaveTimeframes()
        Dim sSourceProcedure As String = String.Empty

        Try

            Dim nRow As Integer
            Dim oPeriod As CPeriod
            Dim oIni As CIni

            oIni = New CIni(msProfilePath, "Ini")
            CGrid.SaveGrid(oIni, tdbTimeframes)

            mbAllTimeFrames = optTimeframeAll.Checked

            ' The enabled collection is rebuilt from scratch, so any period whose row is unchecked
            ' drops out of it.
            mcolEnabledTimeFrames.Clear()

            For nRow = 0 To mdtTimeFrames.Rows.Count - 1
                If CBool(mdtTimeFrames.Rows(nRow)("Enabled")) Then
                    ' A checked row is matched back to its period by description; the first period
                    ' with that text wins and a row whose text matches none is skipped.
                    For Each oPeriod In mcolAllTimeFrames.Values
                        If CStr(mdtTimeFrames.Rows(nRow)("TimeFrame")) = oPeriod.Description Then
                            mcolEnabledTimeFrames.Add(oPeriod, oPeriod)
                            Exit For
                        End If
                    Next
                End If
            Next

            oIni.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a block ID from sBaseName that neither the current tree nor the original tree already
    ''' uses, by trying the cleaned base name and then appending 1, 2 and so on.
    ''' </summary>
    Private Function NewUniqueID(ByVal sBaseName As String) As String

        sBaseName = SafeTableName(sBaseName)
        ' Underscores are removed after SafeTableName, so the candidates contain none.
        sBaseName = sBaseName.Replace("_", "")
        Dim sNewName As String
        Dim nCount As Integer
        Dim bExists As Boolean

        Do
            ' nCount starts at 0, so the first candidate has no suffix; e.g. with "Voting" and
            ' "Voting1" taken, the loop tries Voting, Voting1, then returns Voting2.
            sNewName = sBaseName & CStr(IIf(nCount > 0, nCount.ToString, ""))
            bExists = False
            ' A tree that is Nothing counts as having no IDs, so with both trees missing the base
            ' name is returned at once.
            If moTree IsNot Nothing Then bExists = moTree.Exists(sNewName)
            If moTreeOriginal IsNot Nothing Then bExists = bExists Or moTreeOriginal.Exists(sNewName)
            nCount += 1
        Loop While bExists

        NewUniqueID = sNewName
    End Function

  ''' <summary>
  ''' Finds the block control whose Name equals sBlockID, sets its description and paints its border
  ''' red when optimized or white otherwise; an unknown ID changes nothing.
  ''' </summary>
  Private Sub UpdateBlockDescription(ByVal sBlockID As String, ByVal sDescription As String, ByVal bOptimized As Boolean)
        Dim oCtl As Control

        For Each oCtl In Me.pnlFlowChart.Controls
            If TypeOf oCtl Is ctlBlock Then
                If oCtl.Name = sBlockID Then
                    Dim oBlk As ctlBlock = oCtl
                    oBlk.lblDescription.Text = sDescription
                    oBlk.fraBorder.BackColor = CType(IIf(bOptimized, Color.Red, Color.White), Color)
                    Exit Sub
                End If
            End If
        Next
	End Sub

  ''' <summary>
  ''' Returns the translated text of the first problem found in the block tree, or Nothing when
  ''' every check passes; the checks run in a fixed order, so only one message is ever reported.
  ''' </summary>
  Public Function ValidateStrategy() As String
        Dim sSourceProcedure As String = String.Empty

        Try
			Dim oChildStrips As SortedList
            Dim oVotingTree As CVotingTree
			Dim sMessage As String
			Dim nBlocks As Integer
            Dim sSymbol As String

            ' Each entry is a CVotingTree node, with moBlock its block and maoTree its child
            ' nodes.
            oChildStrips = moTree.GetTreeCollection()

            If oChildStrips.Count = 0 Then
                ValidateStrategy = TL("The strategy does not contain any blocks!")
                Exit Function
            End If

            ' first block needs to be a systems block or a voting block. Nothing else.
            Dim bNNScoreAvailable As Boolean = (goSecurity.AuthorizedARM2Funds Or goSecurity.AuthorizedARM2Futures Or goSecurity.AuthorizedARM2Stocks)
            Dim bGASignalsAvailable As Boolean = (goSecurity.AuthorizedARM3Funds Or goSecurity.AuthorizedARM3Futures Or goSecurity.AuthorizedARM3Stocks)
            Dim bConsensusAvailable As Boolean = (goSecurity.AuthorizedARM4Funds Or goSecurity.AuthorizedARM4Futures Or goSecurity.AuthorizedARM4Stocks)
            Dim bNSPAvailable As Boolean = (goSecurity.AuthorizedNSP31 Or goSecurity.AuthorizedNSP33 Or goSecurity.AuthorizedNSP35 Or goSecurity.AuthorizedNSP41)
            For Each oVotingTree In oChildStrips.Values
                ' A node with no children starts a branch, so only the block types listed here may
                ' stand there.
                If oVotingTree.maoTree.GetLength(0) = 0 Then
                    If Not (TypeOf oVotingTree.moBlock Is CBlockSystemTesting) And Not (TypeOf oVotingTree.moBlock Is CBlockGASignals) And Not (TypeOf oVotingTree.moBlock Is CBlockScoring) And Not (TypeOf oVotingTree.moBlock Is CBlockConsensus) And Not (TypeOf oVotingTree.moBlock Is CBlockNSPBase) And Not (TypeOf oVotingTree.moBlock Is CBlockFulgentAI) Then
                        sMessage = "The first block of all branches needs to be "
                        ' The message always names Systems and adds each other starting block type
                        ' only when goSecurity grants at least one of its fund, future or stock
                        ' rights, or any of the NSP rights.
                        If Not (bNNScoreAvailable Or bGASignalsAvailable Or bConsensusAvailable Or bNSPAvailable) Then
                            sMessage = sMessage & "a Systems block"
                        Else
                            sMessage = sMessage & "one of the following blocks: Systems"
                            If bNNScoreAvailable Then sMessage = sMessage & ", NN Score"
                            If bGASignalsAvailable Then sMessage = sMessage & ", GA Signals"
                            If bConsensusAvailable Then sMessage = sMessage & ", Consensus"
                            If bNSPAvailable Then sMessage = sMessage & ", NSP"
                        End If
                        sMessage = sMessage & ". Otherwise no signals are generated."
                        ValidateStrategy = TL(sMessage)
                        Exit Function
                    End If
                Else
                    ' A node that has children is not the start of a branch, and Systems and NSP
                    ' blocks are rejected there.
                    If TypeOf oVotingTree.moBlock Is CBlockSystemTesting Then
                        ValidateStrategy = TL("Systems blocks are only allowed as the first block. It would not contribute in any way.")
                        Exit Function
                    End If
                    If TypeOf oVotingTree.moBlock Is CBlockNSPBase Then
                        ValidateStrategy = TL("NSP blocks are only allowed as the first block. It would not contribute in any way.")
                        Exit Function
                    End If
                End If
			Next

			' moTree is the root and holds the strategy's last block, so this checks what the
			' chain ends with.
			If Not moTree.moBlock.AllowedAsLastBlock Then
				If TypeOf moTree.moBlock Is CBlockClassicOTVoting Then
					' A classic voting block may end the strategy only when it has more than one
					' input and every input is an Orders or Trade Plans block; e.g. two Stops
					' children pass, while Stops plus Scoring fails on the second child.
					If moTree.maoTree.GetLength(0) > 1 Then
						For nBlocks = 0 To moTree.maoTree.GetLength(0) - 1
							If Not TypeOf moTree.maoTree(nBlocks).moBlock Is CBlockStops And Not TypeOf moTree.maoTree(nBlocks).moBlock Is CBlockTradePlans Then
								ValidateStrategy = TL("The last block needs to be an Orders or a Trade Plans block. Without an Orders or Trade Plans block, no exits are generated. If an Expectancy block is used it must be the last block and it must follow an Orders or Trade Plans block. As an alternative a voting block immediately preceded by orders blocks in all branches would work as well.")
								Exit Function
							End If
						Next
					Else
						ValidateStrategy = TL("The last block needs to be an Orders or a Trade Plans block. Without an Orders or Trade Plans block, no exits are generated. If an Expectancy block is used it must be the last block and it must follow an Orders or Trade Plans block.")
						Exit Function
					End If
				Else
					ValidateStrategy = TL("The last block needs to be an Orders or a Trade Plans block. Without an Orders or Trade Plans block, no exits are generated. If an Expectancy block is used it must be the last block and it must follow an Orders or Trade Plans block.")
					Exit Function
				End If
			End If

			'Validate the Voting Block
			oVotingTree = moTree
			Dim bVotingBlockFound As Boolean = False
			' Walks down the first child from the root, stopping at the first voting-type block or
			' at a branch start; the root itself is never tested.
			While oVotingTree.maoTree.GetLength(0) > 0 And bVotingBlockFound = False
				oVotingTree = oVotingTree.maoTree(0)
				bVotingBlockFound = TypeOf oVotingTree.moBlock Is CBlockClassicOTVoting Or TypeOf oVotingTree.moBlock Is CBlockClassicARM2R2Voting Or TypeOf oVotingTree.moBlock Is CBlockClassicARM2R3Voting Or TypeOf oVotingTree.moBlock Is CBlockGASignals Or TypeOf oVotingTree.moBlock Is CBlockScoring Or TypeOf oVotingTree.moBlock Is CBlockConsensus Or TypeOf oVotingTree.moBlock Is CBlockNSPBase
			End While
			If Not bVotingBlockFound Then
				' Reaching a branch start without a voting block is an error unless that start
				' block is of the one type exempted here.
				If Not TypeOf oVotingTree.moBlock Is CBlockFulgentAI Then
					ValidateStrategy = TL("On the primary line, a voting block is required between systems and orders. Otherwise no voteline signals are generated.")
					Exit Function
				End If
			End If

			'TASK 11743 - Check for Symbols not existing in the DataBase
			For Each oVotingTree In oChildStrips.Values
				' Only blocks that name a symbol are checked, and the symbol is passed to TL to
				' fill the %1 in the message.
				sSymbol = oVotingTree.moBlock.Symbol
				If Len(sSymbol) > 0 Then
					If Not SymbolInDatabase(sSymbol) Then
						ValidateStrategy = TL("The symbol %1 is not in the FocusList, and no signals will be generated. Add it to the FocusList to make the strategy work properly.", sSymbol)
						Exit Function
					End If
				End If
			Next

			' all well
            'Issue: 12339 - Rather than saying that the strategy is all well, it would be better to say that no strategy problems were found.
            'Beside the message does not makes sense.
            ValidateStrategy = Nothing
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
		End Try
	End Function

	Private Function SymbolInDatabase(ByVal sSymbol As String) As Boolean
        SymbolInDatabase = True
  	End Function

    ''' <summary>
    ''' Enlarges the drawing one step, at most five steps beyond the zoom-in count, and reports
    ''' through the ByRef flags whether each zoom direction is still possible.
    ''' </summary>
    Public Sub ZoomIn(ByRef bZoomIn As Boolean, ByRef bZoomOut As Boolean)
        Dim sSourceProcedure As String = String.Empty

        Try
            mnZoomInCount = mnZoomInCount + 1
            ' Zooming in also undoes one zoom-out step in the count, so the two counts together
            ' track how far the view is from where it started.
            If mnZoomOutCount > 0 Then mnZoomOutCount = mnZoomOutCount - 1
            If mnZoomInCount <= 5 Then
                ' Every size and spacing is scaled by the same factor so the chart keeps its
                ' proportions.
                mnCurrentBlockHeight = mnCurrentBlockHeight * ZInFactor
                mnCurrentBlockWidth = mnCurrentBlockWidth * ZInFactor
                mnSpacingX = mnSpacingX * ZInFactor
                mnSpacingY = mnSpacingY * ZInFactor
                mnVerticalLineOffSet = mnVerticalLineOffSet * ZInFactor
                mnLineSpacingX = mnLineSpacingX * ZInFactor
                mnLineSpacingY = mnLineSpacingY * ZInFactor

                mnArrowSize = mnArrowSize * ZInFactor

                ' The font size comes from a table indexed by the new count rather than being
                ' scaled.
                Select Case mnZoomInCount
                    Case 1
                        mfFontSize = 5.5
                    Case 2
                        mfFontSize = 6
                    Case 3
                        mfFontSize = 6.5
                    Case 4
                        mfFontSize = 7
                    Case 5
                        mfFontSize = 7.5
                End Select

                ' The selected block ID is cleared before ReInitialize runs, so no block stays
                ' selected after the zoom.
                msBlockID = ""

                ReInitialize("")
                bZoomOut = True
            End If

            ' At the limit the count is clamped to 5 and zoom-in is disabled; a call made at the
            ' limit raises the count to 6, skips scaling and clamps back, though it still lowers
            ' the zoom-out count.
            If mnZoomInCount >= 5 Then
                mnZoomInCount = 5
                bZoomIn = False
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
    End Sub

    ''' <summary>
    ''' Shrinks the drawing one step, mirroring ZoomIn with ZOutFactor, its own font table and the
    ''' zoom-out count.
    ''' </summary>
    Public Sub ZoomOut(ByRef bZoomIn As Boolean, ByRef bZoomOut As Boolean)
        Dim sSourceProcedure As String = String.Empty

        Try
            mnZoomOutCount = mnZoomOutCount + 1
            If mnZoomInCount > 0 Then mnZoomInCount = mnZoomInCount - 1
            If mnZoomOutCount <= 5 Then
                mnCurrentBlockHeight = mnCurrentBlockHeight * ZOutFactor
                mnCurrentBlockWidth = mnCurrentBlockWidth * ZOutFactor
                mnSpacingX = mnSpacingX * ZOutFactor
                mnSpacingY = mnSpacingY * ZOutFactor
                mnVerticalLineOffSet = mnVerticalLineOffSet * ZOutFactor
                mnLineSpacingX = mnLineSpacingX * ZOutFactor
                mnLineSpacingY = mnLineSpacingY * ZOutFactor
                mnArrowSize = mnArrowSize * ZOutFactor

                Select Case mnZoomOutCount
                    Case 1
                        mfFontSize = 7
                    Case 2
                        mfFontSize = 6.5
                    Case 3
                        mfFontSize = 6
                    Case 4
                        mfFontSize = 5.5
                    Case 5
                        mfFontSize = 5
                End Select

                msBlockID = ""

                ReInitialize("")
                bZoomIn = True
            End If
            ' Reaching five steps out disables zoom-out through bZoomOut; a further call skips
            ' scaling and clamps the count back to 5.
            If mnZoomOutCount >= 5 Then
                mnZoomOutCount = 5
                bZoomOut = False
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
    End Sub

    ''' <summary>
    ''' Moves vote-probe mode back one record by ending the current probe and starting it again with
    ''' the same state at mnRec - 1; at record 0 nothing happens.
    ''' </summary>
    Public Sub ProbeBack(ByVal sText As String)
        Dim sSourceProcedure As String = String.Empty

        Try
            If mnRec > 0 Then
                Terminate(Nothing)
                InitVoteProbeMode(msStrategyPath, msProfilePath, msResultsPath, moTree, msProfileName, msStrategyName, mcolAllTimeFrames, mcolEnabledTimeFrames, mbAllTimeFrames, mbDynamicOptimization, moDP, moSignals, moSymbol, moResult, mnRec - 1, mtAnalyzeSettings, Nothing)
            End If
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
    End Sub

    Public Sub ProbeNext(ByVal sText As String)
        Dim sSourceProcedure As String = String.Empty

        Try
            ' Records run from 0 to moDP.NumRec - 1, so at the last record nothing happens.
            If mnRec + 1 < moDP.NumRec Then
                Terminate(Nothing)
                InitVoteProbeMode(msStrategyPath, msProfilePath, msResultsPath, moTree, msProfileName, msStrategyName, mcolAllTimeFrames, mcolEnabledTimeFrames, mbAllTimeFrames, mbDynamicOptimization, moDP, moSignals, moSymbol, moResult, mnRec + 1, mtAnalyzeSettings, Nothing)
            End If
    Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
      End Try
	End Sub

    ''' <summary>
    ''' Adds a block without the mouse by setting msAddProgID and calling LabelMouseUp with a
    ''' left-button single-click event at 0,0, as a drop from the block palette would.
    ''' </summary>
    Public Sub TestAddingBlock(ByVal sProgID As String)
        Dim sSourceProcedure As String = String.Empty

        Try
            Dim e As MouseEventArgs = New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 1)
            msAddProgID = sProgID
            LabelMouseUp(New Label(), e)


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the block control whose Name matches sBlockID through DeleteBlock, setting msBlockID
    ''' first as a user selection would.
    ''' </summary>
    Public Sub TestDeletingBlock(ByVal sBlockID As String)
        Dim sSourceProcedure As String = String.Empty

        Try

            Dim oCtl As Control
            Dim oBlk As ctlBlock

            msBlockID = sBlockID

            For Each oCtl In Me.pnlFlowChart.Controls
                If oCtl.Name = sBlockID Then

                    ' The control with that name is cast to ctlBlock, so the ID must name a block,
                    ' not another panel control.
                    oBlk = CType(oCtl, ctlBlock)
                    DeleteBlock(oBlk, True)
                    Exit For
                End If
            Next

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
	End Sub

	''' <summary>
	''' Moves a block without the mouse by loading the start and last parent and child IDs that a
	''' drag records and then raising a left-button mouse-up on that block.
	''' </summary>
	Public Sub TestMovingBlock(ByVal sBlockID As String, ByVal sStartChild As String, ByVal sStartParent As String, ByVal sLastChild As String, ByVal sLastParent As String)
        Dim sSourceProcedure As String = String.Empty

        Try
            Dim e As MouseEventArgs = New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 1)

            Dim oCtl As Control

            Dim oBlk As ctlBlock = Nothing

            msBlockID = sBlockID
            msStartChildBlockID = sStartChild
            msStartParentBlockID = sStartParent
            msLastChildBlockID = sLastChild
            msLastParentBlockID = sLastParent

            For Each oCtl In Me.pnlFlowChart.Controls
                If oCtl.Name = sBlockID Then

                    oBlk = CType(oCtl, ctlBlock)
                    Exit For
                End If
            Next
            ' If no control has the given name, oBlk is still Nothing when passed to BlockMouseUp.
            BlockMouseUp(oBlk, e)


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sSourceProcedure)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sSourceProcedure, False)
        End Try
	End Sub

    ''' <summary>
    ''' Signature for handlers told the type of a block and whether it was added, with bAdded False
    ''' for a removal.
    ''' </summary>
    Public Delegate Sub NumBlockChangedEventHandler(ByVal sType As String, ByVal bAdded As Boolean)

End Class
