' Prepares the strategy flowchart control either for editing or for showing the advisor vote at
' one bar, and lays out the block palette, side frames and flowchart panel to suit that mode.
' InitEditMode and InitVoteProbeMode both call Initialize first. They then set the mode fields
' that later handlers read: mbEditMode, mdelAddBlock, moDP, moSignals and mnRec. In edit mode,
' SetComponent turns palette labels into drag sources, gated by security permissions. In vote
' mode, GetBlockSignal copies each block's signals for the chosen bar onto it, and HideControls
' removes the palette. CheckBlock, AddSDKBlock_Click and ReInitialize change the blocks and
' rebuild the drawing, keeping each block's signals and the scroll position.
Imports Microsoft.VisualBasic
Imports EldeLin
Imports OSUtility
Imports OSUtility.modAppUtils
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Math
Imports System.ComponentModel
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart.ChartGroupsCollection
Imports C1.Win.C1Chart.ChartTextsCollection
Imports System.ComponentModel.Design
Imports OSDataStoreAPI

Partial Public Class ctlStrategyFlowChart
    Inherits ctlBase

    '====================================================================================
    '   This class and its collaborators allow a trading method to be defined as a series 
    '   of steps or rules.  The plotting/trading engine (outside of voting engine) uses 
    '   the trading method within a loop that processes every bar to generate trading 
    '   signals. 
    '   
    '   A trading method can be defined to operate on multiple time frames allowing a type
    '   of self confirmation to occur by using signals from each timeframe during the
    '   various voting processes.  Unless signals are generated on each timeframe for the
    '   same bar (end of day or lower timeframe bar), the signals from each timeframe can 
    '   only be used when they are fresh, e.g. at the end of the bar signal is fresh until
    '   a new bar is completed.
    '
    '   Every strategy block that is instantiated provides information to other blocks in 
    '   the flowchart that use information into their rule processing.
    '====================================================================================

#Region " Methods "

    '====================================================================================
    ' Purpose:  Initialize ctlStrategyFlowChart for Edit Mode use of flowchart
    '====================================================================================
    Public Sub InitEditMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, _
            ByVal sResultsPath As String, _
            ByVal oTree As CVotingTree, _
            ByVal sProfileName As String, _
            ByVal sStrategyName As String, _
            ByVal colAllTimeFrames As SortedList, _
            ByVal colEnabledTimeFrames As SortedList, _
            ByVal bAllTimeFrames As Boolean, _
            ByVal sSetup As String, _
            ByVal sTemplate As String, _
            ByVal bDynOptimized As Boolean, _
            ByVal sNotes As String, _
            ByVal sTitle As String, _
            ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter, _
            ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock)

        Dim sNativeInfo As String = String.Empty
        Dim nCtlIdx As Integer
        Dim lMinHeight As Integer
        Dim aoBlockLabel() As ctlBlockLabel
        Dim oLastLabel As Label
        Dim bEnabled As Boolean

        ' Edit mode is on when no parameter delegate is given, and it is forced on whenever a
        ' block delegate is given. With a block delegate the notes frame is hidden; without one it
        ' is shown.
        Try

            mbEditMode = delAddParam Is Nothing

            mdelAddBlock = delAddBlock
            If Not mdelAddBlock Is Nothing Then
                mbEditMode = True
                Me.fraNotes.Visible = False
            Else
                Me.fraNotes.Visible = True
            End If
            ' Initialize receives every argument first. The data, symbol, signal and result fields
            ' are then cleared and mnRec is set to -1, so values from an earlier vote display do
            ' not carry into edit mode.
            Initialize(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, colAllTimeFrames, colEnabledTimeFrames, bAllTimeFrames, sSetup, sTemplate, bDynOptimized, sNotes, delAddParam)
            moDP = Nothing
            moSymbol = Nothing
            moSignals = Nothing
            moResult = Nothing
            mnRec = -1

            '   Only enable the blocks that are enabled by security
            bEnabled = goSecurity.AuthorizedEditFlowchart()

            ' Each SetComponent call makes a palette label visible and tags it with the class ID
            ' of the block it inserts. The label is enabled only when the user may edit the
            ' flowchart.
            SetComponent(Me.ctlBlockSystemTesting, "OSVotingEngine.CBlockSystemTesting", bEnabled)
            SetComponent(ctlBlockPerformance, "OSVotingEngine.CBlockSystemRanking", bEnabled)
            SetComponent(Me.ctlBlockVoting, "OSVotingEngine.CBlockClassicOTVoting", bEnabled)
            SetComponent(ctlBlockOrders, "OSVotingEngine.CBlockStops", bEnabled)
            SetComponent(Me.ctlBlockConfirmation, "OSVotingEngine.CBlockClassicConfirmation", bEnabled)
            SetComponent(ctlBlockFilters, "OSVotingEngine.CBlockFilter", bEnabled)
            SetComponent(ctlBlockSeasonality, "OSVotingEngine.CBlockSeasonality", bEnabled)
            SetComponent(ctlBlockTradePlans, "OSVotingEngine.CBlockTradePlans", bEnabled)
            SetComponent(ctlBlockFulcrum, "OSVotingEngine.CBlockFulcrum", bEnabled)
            SetComponent(ctlBlockExpectancy, "OSVotingEngine.CBlockExpectancy", bEnabled)

            ' These optional labels start hidden and are shown only by the permission checks
            ' below. The two round labels also need one of the listed .kb files in UserAppPath,
            ' while the scoring label needs only the permission.
            ctlBlockARM2R2.Visible = False
            ctlBlockARM2R3.Visible = False
            ctlBlockScoring.Visible = False
            ctlBlockGASignals.Visible = False
            ctlBlockConsensus.Visible = False
            If goSecurity.AuthorizedARM2Stocks() Or goSecurity.AuthorizedARM2Futures() Or goSecurity.AuthorizedARM2Funds() Then
                If IO.File.Exists(UserAppPath & "\Stocks1.kb") OrElse IO.File.Exists(UserAppPath & "\Funds1.kb") _
                        OrElse IO.File.Exists(UserAppPath & "\Futures2.kb") Then               '   Set/Hide ARM2 Round 2 button
                    SetComponent(Me.ctlBlockARM2R2, "OSVotingEngine.CBlockClassicARM2R2Voting", bEnabled)
                    SetComponent(Me.ctlBlockARM2R3, "OSVotingEngine.CBlockClassicARM2R3Voting", bEnabled)
                End If
                SetComponent(ctlBlockScoring, "OSVotingEngine.CBlockScoring", bEnabled)
            End If
            If goSecurity.AuthorizedARM3Stocks() Or goSecurity.AuthorizedARM3Futures() _
                      Or goSecurity.AuthorizedARM3Funds() Then
                SetComponent(ctlBlockGASignals, "OSVotingEngine.CBlockGASignals", bEnabled)
            End If
            If goSecurity.AuthorizedARM4Stocks() Or goSecurity.AuthorizedARM4Futures() Or goSecurity.AuthorizedARM4Funds() Then
                SetComponent(ctlBlockConsensus, "OSVotingEngine.CBlockConsensus", bEnabled)
            End If
            ctlBlockNSP31.Visible = False
            ctlBlockNSP33.Visible = False
            ctlBlockNSP35.Visible = False
            ctlBlockNSP41.Visible = False
            ' Each of the four numbered labels is shown only when its own permission is granted.
            If goSecurity.AuthorizedNSP31() Then
                SetComponent(ctlBlockNSP31, "OSVotingEngine.CBlockNSP", bEnabled)
            End If

            If goSecurity.AuthorizedNSP33() Then
                SetComponent(ctlBlockNSP33, "OSVotingEngine.CBlockNSP33", bEnabled)
            End If
            If goSecurity.AuthorizedNSP35() Then
                SetComponent(ctlBlockNSP35, "OSVotingEngine.CBlockNSP35", bEnabled)
            End If
            If goSecurity.AuthorizedNSP41() Then
                SetComponent(ctlBlockNSP41, "OSVotingEngine.CBlockNSP41", bEnabled)
            End If
            ' Seasonality was set up in the first group, but hiding it here means it ends up
            ' visible only when AuthorizedSeasonality2 is granted. The Fulcrum label below follows
            ' the same pattern with AuthorizedFulcrumBlock.
            ctlBlockSeasonality.Visible = False     '   To hide Seasonality
            If goSecurity.AuthorizedSeasonality2() Then   '   To control the authorization by user permission
                SetComponent(ctlBlockSeasonality, "OSVotingEngine.CBlockSeasonality", bEnabled)
            End If

            '   Fulcrum Block
            ctlBlockFulcrum.Visible = False
            If goSecurity.AuthorizedFulcrumBlock Then
                SetComponent(ctlBlockFulcrum, "OSVotingEngine.CBlockFulcrum", bEnabled)
            End If

            ' The real-time trading label stays hidden in edit mode because it is not passed to
            ' SetComponent here.
            ctlBlockRTTrading.Visible = False

            '   Position block labels all vertically starting from top
            aoBlockLabel = New ctlBlockLabel() {Me.ctlBlockSystemTesting, ctlBlockPerformance, Me.ctlBlockVoting, _
                    ctlBlockOrders, Me.ctlBlockConfirmation, _
                    ctlBlockFilters, ctlBlockSeasonality, _
                    ctlBlockTradePlans, ctlBlockExpectancy, _
                    ctlBlockFulcrum, Me.ctlBlockARM2R2, Me.ctlBlockARM2R3, ctlBlockScoring, ctlBlockGASignals, ctlBlockConsensus, _
                    ctlBlockNSP31, ctlBlockNSP33, ctlBlockNSP35, ctlBlockNSP41, ctlBlockRTTrading, ctlBlockTradeScope, ctlBlockFulgentAI}
            ' aoBlockLabel and maoLbl must list the same blocks in the same order. The loop below
            ' uses one index both to test a block's visibility and to move its caption label.
            maoLbl = New Label() {lblctlBlockSystemTesting, _
                lblctlBlockPerformance, _
                lblctlBlockVoting, _
                lblctlBlockOrders, _
                lblctlBlockConfirmation, _
                lblctlBlockFilters, _
                lblctlBlockSeasonality, _
                lblctlBlockTradePlans, _
                lblctlBlockExpectancy, _
                lblctlBlockFulcrum, _
                lblctlBlockARM2R2, _
                lblctlBlockARM2R3, _
                lblctlBlockScoring, _
                lblctlBlockGASignals, _
                lblctlBlockConsensus, lblctlBlockNSP31, lblctlBlockNSP33, lblctlBlockNSP35, lblctlBlockNSP41, lblctlBlockRTTrading, lblctlBlockTradeScope, lblctlBlockFulgentAI}

            ' Label 0 stays where it was placed and anchors the column. Each later label whose
            ' block is visible goes 28 pixels below the last label that was moved. For example,
            ' with label 0 at Top 10 and block 2 hidden, labels 1 and 3 land at 38 and 66, while
            ' label 2 keeps its old position.
            oLastLabel = maoLbl(0)
            For nCtlIdx = 1 To aoBlockLabel.Length - 1

                If aoBlockLabel(nCtlIdx).Visible Then
                    maoLbl(nCtlIdx).Top = oLastLabel.Top + 28
                    maoLbl(nCtlIdx).Width = REGWIDTH
                    maoLbl(nCtlIdx).Left = oLastLabel.Left
                    oLastLabel = maoLbl(nCtlIdx)
                End If
            Next nCtlIdx
            ' Without a block delegate, the palette panel ends at the bottom of the last placed
            ' label and the setup, template and timeframe frames are shown. With a block delegate,
            ' the panel fills the control height less ORIG_LINE_SPACING_Y and those frames are
            ' hidden.
            If mdelAddBlock Is Nothing Then
                pnlBlocks.Height = oLastLabel.Top + oLastLabel.Height
                pnlBlocks.Visible = True
                Me.fraTimeFrames.Visible = True
                Me.fraSetup.Visible = True
                Me.fraChartTemplate.Visible = True
            Else
                pnlBlocks.Height = Me.Height - ORIG_LINE_SPACING_Y
                pnlBlocks.Visible = True
                Me.fraTimeFrames.Visible = False
                Me.fraSetup.Visible = False
                Me.fraChartTemplate.Visible = False
            End If


            ' The setup and template frames stack under the palette with 5-pixel gaps and a fixed
            ' height of 41. The timeframe frame takes the space that remains, down to 8 pixels
            ' above the control's bottom edge.
            Me.fraSetup.Top = pnlBlocks.Bottom + 5
            Me.fraSetup.Height = 41
            Me.fraChartTemplate.Top = Me.fraSetup.Bottom + 5
            Me.fraChartTemplate.Height = 41
            Me.fraTimeFrames.Top = Me.fraChartTemplate.Bottom + 8
            Me.fraTimeFrames.Height = Me.Bottom - 8 - Me.fraTimeFrames.Top

            '   Adjust the maximum height and width of the flowchart control based on
            '   the neighboring control's parameters
            lMinHeight = Me.pnlFlowChart.Top - (Me.lblAdvisorVoting.Top + Me.lblAdvisorVoting.Height)
            ' With no parameter delegate, the flowchart stops left of the palette with a gap equal
            ' to its own left margin. For example, Left 8 with the palette at 600 gives width 584,
            ' ending at 592. Otherwise the flowchart spans the control width less 8 and both
            ' margins.
            If delAddParam Is Nothing Then
                Me.pnlFlowChart.Width = Me.pnlBlocks.Left - Me.pnlFlowChart.Left * 2
            Else
                pnlFlowChart.Width = Me.Size.Width - 4 * 2 - Me.pnlFlowChart.Left * 2
            End If
            Me.pnlFlowChart.Top = pnlBlocks.Top
            ' Bottom minus Height is the notes frame's Top, so the flowchart's height runs down to
            ' ORIG_LINE_SPACING_Y above the notes.
            Me.pnlFlowChart.Height = fraNotes.Bottom - fraNotes.Height - ORIG_LINE_SPACING_Y
            Me.fraNotes.Width = Me.pnlFlowChart.Width
            ' The caption above the flowchart is cleared and hidden because edit mode shows no
            ' vote date.
            Me.lblAdvisorVoting.Text = ""
            Me.lblAdvisorVoting.Visible = False
            Me.lblAdvisorVoting.Width = Me.pnlFlowChart.Width
            txtNotes.Text = sNotes

            ' Anchoring all four sides lets the flowchart grow and shrink with the control after
            ' this fixed layout.
            Me.pnlFlowChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            ' With a block delegate, the frames and the dynamic optimization box are hidden again
            ' and the flowchart takes the palette panel's height, overriding the height set above.
            If Not mdelAddBlock Is Nothing Then
                Me.fraSetup.Visible = False
                Me.fraChartTemplate.Visible = False
                Me.fraTimeFrames.Visible = False
                chkDynamicOptimization.Visible = False
                pnlFlowChart.Height = pnlBlocks.Height
            End If

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            ' Only exceptions that pass FilterNativeException reach this handler. sNativeInfo
            ' holds the native details the filter gathered, and they are appended to the logged
            ' stack trace.
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '====================================================================================
    ' Purpose:  Initialize ctlStrategyFlowChart for Advisor Voting Mode use of flowchart
    '====================================================================================
    Public Sub InitVoteProbeMode(ByVal sStrategyPath As String, ByVal sProfilePath As String, _
            ByVal sResultsPath As String, _
            ByVal oTree As CVotingTree, _
            ByVal sProfileName As String, _
            ByVal sStrategyName As String, _
            ByVal colAllTimeFrames As SortedList, _
            ByVal colEnabledTimeframes As SortedList, _
            ByVal bAllTimeframes As Boolean, _
            ByVal bDynOptimized As Boolean, _
            ByVal oDP As CNSDPBase, _
            ByVal oSignals As CVotingSignalsBase, _
            ByVal oSymbol As INSSymbol, _
            ByVal oResult As CVotingResultBase, _
            ByVal nRec As Integer, _
            ByVal tSettings As TypeAnalyzeSettings, _
            ByVal delAddBlock As CStrategyBlockBase.DelegateAddStrategyMakerBlock)

        ' Sets up the read-only vote display for record nRec. Edit mode is turned off, the
        ' analysis settings are stored, and Initialize runs with empty setup, template and notes
        ' and no parameter delegate.
        Dim sNativeInfo As String = String.Empty
        Dim oSignal As CVotingSignalsBase
        Dim oBlock As ctlBlock
        Dim nIdx As Integer
        Dim oFirstSignal As enuSignals
        Dim oSecondSignal As enuSignals

        Try

            mbEditMode = False
            mdelAddBlock = delAddBlock
            mtAnalyzeSettings = tSettings
            Initialize(sStrategyPath, sProfilePath, sResultsPath, oTree, sProfileName, sStrategyName, _
                    colAllTimeFrames, colEnabledTimeframes, bAllTimeframes, "", "", bDynOptimized, "", Nothing)
            ' These fields hold the data source, symbol, bar index, signals and result that the
            ' display reads. moDP must be set before the caption below reads its date.
            moDP = oDP
            moSymbol = oSymbol
            mnRec = nRec

            moSignals = oSignals
            moResult = oResult

            '   Adjust pane parameters to cover range for display
            pnlFlowChart.Width = Me.Size.Width - pnlFlowChart.Left * 2

            ' The flowchart spans the full width less both margins. With a block delegate it
            ' starts at the palette's top and no caption is shown. Otherwise it sits 8 pixels
            ' below a caption giving the bar's date in long date format.
            If Not delAddBlock Is Nothing Then
                Me.pnlFlowChart.Top = pnlBlocks.Top
                Me.pnlFlowChart.Height = Me.Height - ORIG_LINE_SPACING_Y
                Me.lblAdvisorVoting.Visible = False
            Else
                pnlFlowChart.Top = lblAdvisorVoting.Top + lblAdvisorVoting.Height + 8
                lblAdvisorVoting.Text = "Advisor voting for " & Format(moDP.Date(nRec), "Long Date")
                lblAdvisorVoting.Visible = True
                lblAdvisorVoting.Width = pnlFlowChart.Width
            End If
            pnlFlowChart.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right

            '   If strategy Block is active or inactive and just display either type
            '   (inactive Voting Panes are never displayed
            For nIdx = 0 To Me.pnlFlowChart.Controls.Count - 1
                ' Each block on the panel is looked up in moSignals by its control name, and
                ' GetBlockSignal writes that block's first and second signal at nRec onto it. With
                ' a block delegate, the blocks keep the signals they already have.
                If TypeOf (Me.pnlFlowChart.Controls(nIdx)) Is ctlBlock Then
                    oBlock = Me.pnlFlowChart.Controls(nIdx)

                    If delAddBlock Is Nothing Then
                        oSignal = moSignals.GetSignals(oBlock.Name)
                        GetBlockSignal(oDP, oSignal, nRec, oFirstSignal, oSecondSignal)

                        oBlock.FirstSignal = oFirstSignal
                        oBlock.SecondSignal = oSecondSignal
                    End If
                End If
            Next nIdx

            ' The palette, frames and optimization box are hidden last, so only the flowchart and
            ' caption remain. The refresh then repaints the blocks with their new signals.
            HideControls()
            pnlFlowChart.Refresh()

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '====================================================================================
    '   Purpose:    Check for specific block is enabled
    '   Inputs:     Strategy Block Type           sType               e.g. "TI.IndexVoting"
    '   Outputs:    None
    '   Assumes:
    '   Revisions:
    '====================================================================================
    Public Function CheckBlock(ByVal sType As String, ByVal bChecked As Boolean) As String
        ' Sets BlockChecked to bChecked on each panel block whose strategy block Name matches
        ' sType, looking each block up in mcolStrategies by its control name. It returns an empty
        ' string, or Nothing after a logged error.
        Dim sNativeInfo As String = String.Empty
        Dim sResult As String
        Dim oStrategyBlock As CStrategyBlockBase
        Dim nIdx As Integer
        Dim oControl As Control
        Dim oBlock As ctlBlock
        Dim bDoCheck As Boolean

        Try

            ' See if there is an existing block in the collection
            For nIdx = 0 To Me.pnlFlowChart.Controls.Count - 1
                oControl = Me.pnlFlowChart.Controls(nIdx)
                If TypeOf (oControl) Is ctlBlock Then
                    oBlock = oControl
                    oStrategyBlock = mcolStrategies.Item(oBlock.Name)

                    ' Several blocks can share a type, so the loop continues after a match and
                    ' updates all of them. A relayout follows only if at least one block matched;
                    ' with no match nothing changes.
                    If oStrategyBlock.Name() = sType Then
                        oStrategyBlock.BlockChecked = bChecked
                        bDoCheck = True
                    End If
                End If
            Next nIdx

            '   Need to Reset drawing layout
            If bDoCheck Then ReInitialize("")

            sResult = ""

            Return sResult

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            Return Nothing

        End Try
    End Function

    '===================================================================================
    '  Purpose: Hide unused Controls
    '===================================================================================
    Private Sub HideControls()
        ' Hides every palette label, along with the palette panel, the setup, template and
        ' timeframe frames and the dynamic optimization check box, so only the flowchart remains.
        Me.ctlBlockSystemTesting.Visible = False
        Me.ctlBlockPerformance.Visible = False
        Me.ctlBlockVoting.Visible = False
        Me.ctlBlockOrders.Visible = False
        Me.ctlBlockConfirmation.Visible = False
        Me.ctlBlockFilters.Visible = False
        Me.ctlBlockExpectancy.Visible = False
        Me.ctlBlockSeasonality.Visible = False
        Me.ctlBlockARM2R2.Visible = False
        Me.ctlBlockARM2R3.Visible = False
        Me.ctlBlockScoring.Visible = False
        Me.ctlBlockGASignals.Visible = False
        Me.ctlBlockConsensus.Visible = False
        Me.ctlBlockNSP31.Visible = False
        Me.ctlBlockNSP33.Visible = False
        Me.ctlBlockNSP35.Visible = False
        Me.ctlBlockNSP41.Visible = False
        Me.ctlBlockTradePlans.Visible = False
        Me.ctlBlockFulcrum.Visible = False
        Me.ctlBlockRTTrading.Visible = False
        ctlBlockTradeScope.Visible = False
        ctlBlockFulgentAI.Visible = False

        Me.pnlBlocks.Visible = False
        Me.fraTimeFrames.Visible = False
        Me.fraSetup.Visible = False
        Me.fraChartTemplate.Visible = False
        Me.chkDynamicOptimization.Visible = False
    End Sub

    '====================================================================================
    '   Purpose:    Handle initializing SDK menu items
    '   Revisions:  Moved from initialize to a seperate procedure 9/24/04
    '====================================================================================
    Private Sub InitializeSDKMenus()
        ' The SDK context menu is built only when there is no parameter delegate and the control
        ' is in edit mode. It holds a Paste item, a separator, then one Add item per registered
        ' strategy block.
        Dim sDesc As String

        '   Create SDK menu structure
        If mdelAddParam Is Nothing Then
            If mbEditMode Then
                ContextMenuSDK.MenuItems.Add("Paste", New EventHandler(AddressOf BlockPaste_Click))

                ContextMenuSDK.MenuItems.Add("-")
                For Each sDesc In modSDK.gcolAllStrategyBlocksPath.Keys
                    Dim sProgID As String
                    sProgID = modSDK.gcolAllStrategyBlocksPath(sDesc)
                    ' Blocks whose description contains VotingEngine, compared case-insensitively,
                    ' are left out. Each added item carries the description key in its Tag, which
                    ' AddSDKBlock_Click reads.
                    If InStr(sDesc, "VotingEngine", Microsoft.VisualBasic.CompareMethod.Text) = 0 Then
                        ContextMenuSDK.MenuItems.Add("Add " & sDesc, New EventHandler(AddressOf AddSDKBlock_Click)).Tag = sDesc
                    End If
                Next sDesc
            End If
        End If

    End Sub
    '====================================================================================
    '   Purpose:    Handle selection of a block to add to the flowchart from the SDK menu
    '====================================================================================
    Private Sub AddSDKBlock_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sNativeInfo As String = String.Empty
        Dim oMenu As MenuItem           '   Accesses MenuItem Tag property

        Try
            ' Does nothing unless the user may edit the flowchart and the control is in edit mode.
            ' It also stops when the clicked item's Tag is empty.
            If Not goSecurity.AuthorizedEditFlowchart Or Not mbEditMode Then Exit Sub

            oMenu = sender
            msAddProgID = oMenu.Tag
            If Len(msAddProgID) = 0 Then Exit Sub

            Dim oStrategyBlock As CStrategyBlockBase
            oStrategyBlock = CVotingEngineLib.CreateStrategyBlock(msAddProgID)

            ' The new block is placed relative to the last child and parent block IDs. Only a
            ' non-empty result from DragAddBlock leads to the settings delete and reload and the
            ' description update.
            If Len(DragAddBlock(oStrategyBlock, msLastChildBlockID, msLastParentBlockID)) > 0 Then
                oStrategyBlock.DeleteSettings(msStrategyPath)
                oStrategyBlock.LoadSettings(msStrategyPath, msProfilePath, msResultsPath, "")
                ' The third argument is True when MechanicalExits is False or NoOptimization is
                ' False.
                UpdateBlockDescription(oStrategyBlock.UniqueID, oStrategyBlock.Description, Not oStrategyBlock.MechanicalExits Or Not oStrategyBlock.NoOptimization)

            End If

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    '===================================================================================
    ' Purpose:  This procedure runs through the collection of vote lines on the current
    '           track and gets the last signal representing the
    '           first and second signal for the specified track, record.
    '   Revisions:  Removed trace procedure calls    11/22/04
    '===================================================================================
    Public Shared Sub GetBlockSignal(ByVal oDP As CNSDPBase, _
                                     ByVal oSignals As CVotingSignalsBase, _
                                     ByVal nRec As Integer, _
                                     ByRef nFirstSig As enuSignals, _
                                     ByRef nSecondSig As enuSignals)
        ' Shared, so it needs no control instance. Both outputs start at 0, meaning no signal, and
        ' the data source's periodicity and compression choose which signal series are read.
        Dim sNativeInfo As String = String.Empty
        Dim nSignalIdx As Integer
        Dim oSignal As enuSignals
        Dim anSignal() As Integer
        Dim anDateIdx() As Integer
        Dim anEntitySpecificSignalData() As Short
        Dim nCompression As Short
        Dim nPeriodicity As enuPeriodicity
        Dim nTrackIdx As Integer
        Dim bActiveVote As Boolean
        Dim bPendingVote As Boolean
        Dim nSignalPeriodicity As enuPeriodicity
        Dim nSignalCompression As Short
        Dim nCategoryID As Integer

        Try
            nCompression = oDP.Compression
            nPeriodicity = oDP.Periodicity

            nFirstSig = 0
            nSecondSig = 0

            ' Track signals are read only when the set has no final vote. Each track gives at most
            ' one signal at nRec, taken from an active or pending vote. The first hit fills
            ' nFirstSig, the next fills nSecondSig, and the track scan then stops.
            If Not oSignals.HasVote Then

                '   Review signals for this voting (single block) up to signal for this bar
                For nTrackIdx = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1

                    ' TrackSignals returns the number of entries to read from anSignal and
                    ' anDateIdx for this track. The early exit on a date past nRec relies on those
                    ' entries being in ascending date order.
                    For nSignalIdx = 0 To oSignals.TrackSignals(nPeriodicity, nCompression, nTrackIdx, "", bActiveVote, bPendingVote, nSignalPeriodicity, nSignalCompression, anSignal, anDateIdx, Nothing, nCategoryID) - 1
                        '   while looking for the record of interest, must also request the category ID
                        '   of the signal at this index.  Much of the fetch of this data is not highly
                        '   accessed in the program.
                        If CInt(anDateIdx.GetValue(nSignalIdx)) = nRec And (bActiveVote = True Or bPendingVote) Then
                            ' For example, if track 0 and track 1 each have a signal at nRec, the
                            ' first becomes nFirstSig and the second nSecondSig, and no later
                            ' tracks are read.
                            oSignal = OSUtility.modSignals.SignalEnum(CInt(anSignal.GetValue(nSignalIdx)))
                            If nFirstSig = 0 Then
                                nFirstSig = oSignal
                                Exit For
                            Else
                                nSecondSig = oSignal
                                Exit For
                            End If
                        ElseIf CInt(anDateIdx.GetValue(nSignalIdx)) > nRec Then
                            Exit For
                        End If
                    Next nSignalIdx

                    If nSecondSig <> 0 Then
                        Exit For
                    End If
                Next nTrackIdx

            End If


            '   Review all final vote signals (at any track location)
            For nSignalIdx = 0 To oSignals.VotedSignals(nPeriodicity, nCompression, anSignal, anDateIdx, Nothing, anEntitySpecificSignalData, anEntitySpecificSignalData) - 1
                ' The final vote signals are checked whether or not a vote exists. A voted signal
                ' at nRec replaces nFirstSig, while nSecondSig keeps any track value. The early
                ' exit here assumes the same ascending date order.
                If CInt(anDateIdx.GetValue(nSignalIdx)) = nRec Then
                    oSignal = OSUtility.modSignals.SignalEnum(CInt(anSignal.GetValue(nSignalIdx)))
                    nFirstSig = oSignal
                    Exit For
                ElseIf CInt(anDateIdx.GetValue(nSignalIdx)) > nRec Then
                    Exit For
                End If
            Next nSignalIdx

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub


    Public Sub GetValues(ByRef oTree As CVotingTree, ByRef sNewStrategyPath As String, ByRef sNotes As String)
        ' Hands back the current tree, or a new CVotingTree when none is loaded, after stamping it
        ' with the settings date, setup and chart template. The strategy path and the notes text
        ' are returned through the other ByRef arguments.
        Dim sNativeInfo As String = String.Empty
        Try
            If moTree Is Nothing Then
                oTree = New CVotingTree
            Else
                oTree = moTree
            End If
            oTree.mdSettingsDate = mdSettingsDate
            oTree.msSetup = Setup
            oTree.msTemplate = ChartTemplate
            sNewStrategyPath = msStrategyPath
            sNotes = txtNotes.Text

        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    '====================================================================================
    '   Purpose:    Set up a block label that can be dragged onto the flowchart
    '   Inputs:     oBlockLabel     block label to set up
    '               sProgID         class ID of the strategy block that the label inserts
    '               bEnabled        whether the label can be used
    '   Revisions:  Add Flowchart Security 2.51 
    '               Make non-selectable block disabled & Flowchart security 3.1.50
    '               Re-orgnaized the order of the blocks placement 3.1.55
    '====================================================================================
    Private Sub SetComponent(ByVal oBlockLabel As ctlBlockLabel, _
                            ByVal sProgID As String, _
                            ByVal bEnabled As Boolean)

        ' The Tag holds the class ID the label inserts. Handlers are removed before being added,
        ' so a label set up twice, as Seasonality and Fulcrum can be in InitEditMode, still raises
        ' each mouse event to one handler. RemoveHandler does nothing for a handler that is not
        ' attached.
        oBlockLabel.Tag = sProgID
        oBlockLabel.Visible = True
        oBlockLabel.Enabled = bEnabled
        ' A disabled label gets the control's regular font and background, so it no longer stands
        ' out from the panel.
        If Not bEnabled Then
            oBlockLabel.Font = New Font(Me.Font, FontStyle.Regular)
            oBlockLabel.BackColor = Me.BackColor
        End If
        RemoveHandler oBlockLabel.MouseDown, AddressOf LabelMouseDown
        RemoveHandler oBlockLabel.MouseMove, AddressOf LabelMouseMove
        RemoveHandler oBlockLabel.MouseUp, AddressOf LabelMouseUp
        AddHandler oBlockLabel.MouseDown, AddressOf LabelMouseDown
        AddHandler oBlockLabel.MouseMove, AddressOf LabelMouseMove
        AddHandler oBlockLabel.MouseUp, AddressOf LabelMouseUp

    End Sub

    '====================================================================================
    '   Purpose:    Reload all blocks that are in use to recalculate element and 
    '               display patterns since order of checking will vary by type of
    '               trade method used
    '   Revisions: 
    '====================================================================================
    Private Sub ReInitialize(ByVal sUniqueID As String)
        Dim oControl As Control
        Dim oBlock As ctlBlock
        Dim nCtlIdx As Integer
        Dim nArrayIdx As Integer = 0
        Dim anControl() As String
        Dim anFirstSignal() As enuSignals
        Dim anSecondSignal() As enuSignals
        ' AutoScrollPosition reads back negative offsets but must be set with positive ones, so
        ' the absolute values are saved for restoring the scroll after the rebuild.
        Dim aoPoint As New Point(Math.Abs(Me.pnlFlowChart.AutoScrollPosition.X), _
                                    Math.Abs(Me.pnlFlowChart.AutoScrollPosition.Y))

        '   Loop through all controls in the flowchart control and get
        '   the name and signals associated with the displayed objects
        ReDim anControl(Me.pnlFlowChart.Controls.Count - 1)
        ' The arrays are sized to the full control count, which is enough because nArrayIdx
        ' advances once per loop pass.
        ReDim anFirstSignal(Me.pnlFlowChart.Controls.Count - 1)
        ReDim anSecondSignal(Me.pnlFlowChart.Controls.Count - 1)

        ' mcolStrategies is replaced with an empty list before InitDrawing runs with sUniqueID.
        mcolStrategies = New SortedList
        ' Removing a block shifts the next control into the same index, so nCtlIdx advances only
        ' past controls that are not blocks. Each removed block's name and signals are saved, and
        ' its event handlers are detached from this control.
        While nCtlIdx <= Me.pnlFlowChart.Controls.Count - 1
            oControl = Me.pnlFlowChart.Controls(nCtlIdx)
            If TypeOf (oControl) Is ctlBlock Then
                oBlock = oControl
                anControl(nArrayIdx) = oBlock.Name
                anFirstSignal(nArrayIdx) = oBlock.FirstSignal
                anSecondSignal(nArrayIdx) = oBlock.SecondSignal
                Me.pnlFlowChart.Controls.Remove(oBlock)
                RemoveHandler oBlock.Click, AddressOf BlockClick
                RemoveHandler oBlock.DoubleClick, AddressOf BlockDoubleClick
                RemoveHandler oBlock.CheckChanged, AddressOf BlockCheckedChanged
                RemoveHandler oBlock.MouseUp, AddressOf BlockMouseUp
                RemoveHandler oBlock.MouseDown, AddressOf BlockMouseDown
                RemoveHandler oBlock.MouseMove, AddressOf BlockMouseMove
                RemoveHandler oBlock.DeleteBlock, AddressOf DeleteBlock

            Else
                nCtlIdx = nCtlIdx + 1
            End If
            nArrayIdx = nArrayIdx + 1

        End While


        nCtlIdx = 0
        '   Reset all drawing parameters by calling Initialize
        InitDrawing(sUniqueID)

        '   Make sure all blocks are listed from ListBox selection and drag selection
        While nCtlIdx <= Me.pnlFlowChart.Controls.Count - 1
            ' Blocks present after InitDrawing get back the signals saved under the same control
            ' name. A block whose name was not saved keeps its current signals.
            oControl = Me.pnlFlowChart.Controls(nCtlIdx)
            If TypeOf (oControl) Is ctlBlock Then
                oBlock = oControl
                For nArrayIdx = 0 To anControl.GetLength(0) - 1
                    If oBlock.Name = anControl(nArrayIdx) Then
                        oBlock.FirstSignal = anFirstSignal(nArrayIdx)
                        oBlock.SecondSignal = anSecondSignal(nArrayIdx)
                        Exit For
                    End If
                Next nArrayIdx
            End If
            nCtlIdx = nCtlIdx + 1
        End While

        ' After the repaint, the saved scroll offset is reapplied between SuspendLayout and
        ' ResumeLayout, so the view returns to where the user left it.
        pnlFlowChart.Refresh()
        Me.pnlFlowChart.SuspendLayout()
        Me.pnlFlowChart.AutoScrollPosition = aoPoint
        Me.pnlFlowChart.ResumeLayout()

    End Sub

#End Region

End Class
