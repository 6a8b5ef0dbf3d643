' Backs a strategy flowchart user control: it exposes the strategy's path, name, block trees,
' timeframe choices and disabled block types through properties over private fields, and styles
' the palette of block buttons. The event handlers share a small amount of state. msBlockID is the
' selected block, which is cleared by clicks, deleted or copied by keys, and highlighted on paint.
' msLastChildBlockID and msLastParentBlockID name the blocks that a drag marked, and these pick
' both the connection drawn in paint and where a dropped block is attached. Every edit path first
' checks goSecurity.AuthorizedEditFlowchart and mbEditMode. Each member wraps its body in the same
' exception-filter logging pattern.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports EldeLin
Imports OSDataStoreAPI

Partial Public Class ctlStrategyFlowChart
    Inherits ctlBase

#Region "Public Properties"

    ''' <summary>
    ''' The path of the strategy
    ''' </summary>
    Public Property StrategyPath() As String
        Get
            ' sNativeStack is handed to FilterNativeException inside the When filter, which runs
            ' before the stack unwinds, and is then appended to the logged trace. If the filter
            ' returns False, the exception goes on to the caller. After a logged exception, the
            ' getter ends without a Return and so yields Nothing.
            Dim sNativeStack As String = String.Empty
            Try

                Return msStrategyPath

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Only the stored field changes here. Nothing else is updated, so a caller that needs
            ' the flowchart rebuilt for a new path must trigger that separately.
            msStrategyPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as StrategyPath: a plain field-backed value whose getter logs filtered
    ''' exceptions and then returns Nothing.
    ''' </summary>
    Public Property StrategyName() As String
        Get
            Dim sNativeStack As String = String.Empty
            Try

                Return msStrategyName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msStrategyName = Value
        End Set
    End Property

    ''' <summary>
    ''' The block tree of the strategy
    ''' </summary>
    Public Property BlockTree() As CVotingTree
        Get
            Dim sNativeStack As String = String.Empty
            Try

                ' Returns the live tree held by the control, not a copy, so changes made through
                ' the returned object affect what the control holds.
                Return moTree

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As CVotingTree)
            ' Replacing the tree does not repaint or reinitialize the flowchart, unlike the
            ' DisableBlocks setter.
            moTree = Value
        End Set
    End Property

    ''' <summary>
    ''' A copy of the original block tree
    ''' </summary>
    Public Property OriBlockTree() As CVotingTree
        Get
            Dim sNativeStack As String = String.Empty
            Try

                ' Kept as a separate reference from moTree, so the edited tree and this one can be
                ' compared or swapped by the caller.
                Return moTreeOriginal

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As CVotingTree)
            moTreeOriginal = Value
        End Set
    End Property

    ''' <summary>
    ''' There is no setter, so the value changes only from inside the class. After a logged
    ''' exception the getter returns False, the Boolean default.
    ''' </summary>
    Public ReadOnly Property AllTimeframes() As Boolean
        Get
            Dim sNativeStack As String = String.Empty
            Try

                Return mbAllTimeFrames

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ' Public Read only property to determine if this strategy has dynamic optimization enabled.
    Public ReadOnly Property DynamicOptimization() As Boolean

        Get
            Dim sNativeStack As String = String.Empty
            Try

                ' Read-only like AllTimeframes; after a logged exception it returns False.
                Return mbDynamicOptimization

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get

    End Property
    Public ReadOnly Property Notes() As String
        Get
            Dim sNativeStack As String = String.Empty
            Try

                ' Read live from the notes text box on each call rather than from a stored field,
                ' so it always reflects unsaved edits.
                Return txtNotes.Text

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The list of the timeframes supported by this strategy
    ''' </summary>
    Public ReadOnly Property TimeframesCollection() As System.Collections.SortedList
        Get
            Dim sNativeStack As String = String.Empty
            Try

                ' Callers receive the control's own SortedList instance, so adding or removing
                ' entries through it changes the control's timeframe set directly.
                Return mcolAllTimeFrames

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' The name of the profile
    ''' </summary>
    Public Property ProfileName() As String
        Get
            Dim sNativeStack As String = String.Empty
            Try

                Return msProfileName

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As String)
            ' Stored only; setting the profile name does not reload anything.
            msProfileName = Value
        End Set
    End Property

    ''' <summary>
    ''' The list of block types to disable
    ''' </summary>
    Public Property DisableBlocks() As List(Of String)
        Get
            Dim sNativeStack As String = String.Empty
            Try

                Return moDisabledBlockTypes

            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
            End Try
        End Get
        Set(ByVal Value As List(Of String))
            moDisabledBlockTypes = Value
            ' Before initialization the list is just stored and presumably applied when the
            ' control first initializes. Once mbInitialized is set, every assignment rebuilds the
            ' flowchart, even if the new list is the same instance.
            If mbInitialized Then ReInitialize("")
        End Set
    End Property

#End Region

#Region "Main Subs"


#Region "Form Functions"

    ''' <summary>
    ''' Runs for the palette blocks in three passes over the same 22 controls: each is sized against
    ''' its caption label, given a translated caption, and painted white. A fourth pass gives them
    ''' one shared bold font.
    ''' </summary>
    Protected Overrides Sub InitializeNSComponents()

        ' Each block is sized against its own label, so these sizes depend on the labels' current
        ' captions and fonts.
        ctlBlockSystemTesting.SetControlSize(lblctlBlockSystemTesting)
        ctlBlockARM2R2.SetControlSize(lblctlBlockARM2R2)
        ctlBlockARM2R3.SetControlSize(lblctlBlockARM2R3)
        ctlBlockConfirmation.SetControlSize(lblctlBlockConfirmation)
        ctlBlockVoting.SetControlSize(lblctlBlockVoting)
        ctlBlockFilters.SetControlSize(lblctlBlockFilters)
        ctlBlockSeasonality.SetControlSize(lblctlBlockSeasonality)
        ctlBlockGASignals.SetControlSize(lblctlBlockGASignals)
        ctlBlockPerformance.SetControlSize(lblctlBlockPerformance)
        ctlBlockOrders.SetControlSize(lblctlBlockOrders)
        ctlBlockScoring.SetControlSize(lblctlBlockScoring)
        ctlBlockTradePlans.SetControlSize(lblctlBlockTradePlans)
        ctlBlockFulcrum.SetControlSize(lblctlBlockFulcrum)
        ctlBlockNSP31.SetControlSize(lblctlBlockNSP31)
        ctlBlockNSP33.SetControlSize(lblctlBlockNSP33)
        ctlBlockNSP35.SetControlSize(lblctlBlockNSP35)
        ctlBlockNSP41.SetControlSize(lblctlBlockNSP41)
        ctlBlockConsensus.SetControlSize(lblctlBlockConsensus)
        ctlBlockRTTrading.SetControlSize(lblctlBlockRTTrading)
        ctlBlockTradeScope.SetControlSize(lblctlBlockTradeScope)
        ctlBlockExpectancy.SetControlSize(lblctlBlockExpectancy)
        ctlBlockFulgentAI.SetControlSize(lblctlBlockFulgentAI)

        ' Captions pass through TL so they follow the active user-interface language; the English
        ' text here is the lookup key.
        ctlBlockSystemTesting.Text = TL("Systems")
        ctlBlockARM2R2.Text = TL("ARM2 R2")
        ctlBlockARM2R3.Text = TL("ARM2 R3")
        ctlBlockConfirmation.Text = TL("Confirm")
        ctlBlockVoting.Text = TL("Vote")
        ctlBlockFilters.Text = TL("Filter")
        ctlBlockSeasonality.Text = TL("Seasonality")
        ctlBlockGASignals.Text = TL("GA Signals")
        ctlBlockPerformance.Text = TL("Performance")
        ctlBlockOrders.Text = TL("Orders")
        ctlBlockScoring.Text = TL("NN Score")
        ctlBlockTradePlans.Text = TL("Trade Plans")
        ctlBlockFulcrum.Text = TL("Fulcrum")
        ctlBlockNSP31.Text = TL("NSP-31")
        ctlBlockNSP33.Text = TL("NSP-33")
        ctlBlockNSP35.Text = TL("NSP-35")
        ctlBlockNSP41.Text = TL("NSP-41")
        ctlBlockConsensus.Text = TL("Consensus")
        ctlBlockRTTrading.Text = TL("RT Trading")
        ctlBlockTradeScope.Text = TL("TradeScope")
        ctlBlockExpectancy.Text = TL("Expectancy")
        ctlBlockFulgentAI.Text = TL("Fulgent AI")

        ctlBlockSystemTesting.BackColor = Color.White
        ctlBlockARM2R2.BackColor = Color.White
        ctlBlockARM2R3.BackColor = Color.White
        ctlBlockConfirmation.BackColor = Color.White
        ctlBlockVoting.BackColor = Color.White
        ctlBlockFilters.BackColor = Color.White
        ctlBlockSeasonality.BackColor = Color.White
        ctlBlockGASignals.BackColor = Color.White
        ctlBlockPerformance.BackColor = Color.White
        ctlBlockOrders.BackColor = Color.White
        ctlBlockScoring.BackColor = Color.White
        ctlBlockTradePlans.BackColor = Color.White
        ctlBlockFulcrum.BackColor = Color.White
        ctlBlockNSP31.BackColor = Color.White
        ctlBlockNSP33.BackColor = Color.White
        ctlBlockNSP35.BackColor = Color.White
        ctlBlockNSP41.BackColor = Color.White
        ctlBlockConsensus.BackColor = Color.White
        ctlBlockRTTrading.BackColor = Color.White
        ctlBlockTradeScope.BackColor = Color.White
        ctlBlockExpectancy.BackColor = Color.White
        ctlBlockFulgentAI.BackColor = Color.White

        ' The style is OR-ed with Bold, so any italic or underline already on the first block's
        ' font is kept. For example, an Italic font becomes Italic Or Bold. All blocks then share
        ' this one Font object.
        Dim oFont As New Font(ctlBlockSystemTesting.Font, ctlBlockSystemTesting.Font.Style Or FontStyle.Bold)
        ctlBlockSystemTesting.Font = oFont
        ctlBlockARM2R2.Font = oFont
        ctlBlockARM2R3.Font = oFont
        ctlBlockConfirmation.Font = oFont
        ctlBlockVoting.Font = oFont
        ctlBlockFilters.Font = oFont
        ctlBlockSeasonality.Font = oFont
        ctlBlockGASignals.Font = oFont
        ctlBlockPerformance.Font = oFont
        ctlBlockOrders.Font = oFont
        ctlBlockScoring.Font = oFont
        ctlBlockTradePlans.Font = oFont
        ctlBlockFulcrum.Font = oFont
        ctlBlockNSP31.Font = oFont
        ctlBlockNSP33.Font = oFont
        ctlBlockNSP35.Font = oFont
        ctlBlockNSP41.Font = oFont
        ctlBlockConsensus.Font = oFont
        ctlBlockRTTrading.Font = oFont
        ctlBlockTradeScope.Font = oFont
        ctlBlockExpectancy.Font = oFont
        ctlBlockFulgentAI.Font = oFont

    End Sub

    ''' <summary>
    ''' Only the tooltips are translated here; block captions are translated in
    ''' InitializeNSComponents.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        ToolTip1.SetToolTip(optTimeframeAll, TL("Enable this strategy for all timeframes."))
        ToolTip1.SetToolTip(optTimeFrameCustom, TL("Enable this strategy for specified timeframes only."))
        ToolTip1.SetToolTip(cmbSetup, TL("Set the setup to use for signals generated by this strategy."))
        ToolTip1.SetToolTip(cmbChartTemplate, TL("Set the chart template to use for signals generated by this strategy."))

    End Sub

    Private Sub ctlStrategyFlowChart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sNativeStack As String = String.Empty
        Try

            ' The resource object is created only to reach its assembly, whose embedded resource
            ' named DRAG_CURSOR_PATH holds the drag cursor.
            Dim rsrcs As New OSVotingEngineResource.VotingEngineResource
            Dim o As IO.Stream = rsrcs.GetType.Assembly.GetManifestResourceStream(DRAG_CURSOR_PATH)
            moDragCursor = New Cursor(o)
            ' The stream is closed right after the Cursor is built from it, so moDragCursor is the
            ' only thing kept from the resource.
            o.Close()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

#End Region

#Region "Mouse Events"

    Private Sub pnlFlowChart_KeyDown(sender As Object, e As KeyEventArgs) Handles pnlFlowChart.KeyDown
        Dim sNativeStack As String = String.Empty
        Try

            ' Or evaluates both sides, and the handler leaves when either the user lacks flowchart
            ' edit rights or the control is not in edit mode.
            If Not goSecurity.AuthorizedEditFlowchart Or Not mbEditMode Then Exit Sub
            ' KeyData must equal Keys.Delete exactly, so Shift+Delete or Ctrl+Delete do not
            ' delete. The currently selected block (msBlockID) is removed.
            If e.KeyData = Keys.Delete Then
                DeleteBlock(msBlockID)
                Exit Sub
            End If
            If (e.KeyCode = Keys.C) And (e.Control) Then
                BlockCopy()
            Else
                If (e.KeyCode = Keys.X) And (e.Control) Then
                    ' Cut is copy followed by delete, and the delete happens only when BlockCopy
                    ' reports success. That way a failed copy never loses the block.
                    If BlockCopy() Then
                        DeleteBlock(msBlockID)
                    End If
                Else
                    ' Paste is reached only when the key is neither Ctrl+C nor Ctrl+X; any other
                    ' key falls through with no action.
                    If (e.KeyCode = Keys.V) And (e.Control) Then
                        BlockPaste()
                    End If
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

#End Region

    Private Sub pnlBlocks_Resize(sender As Object, e As EventArgs) Handles pnlBlocks.Resize
        Dim sNativeStack As String = String.Empty
        Try

            Dim i As Integer
            ' maoLbl is Nothing until the labels have been built, so resizes that come before that
            ' are ignored.
            If maoLbl Is Nothing Then Exit Sub
            ' resize the labels
            Dim lWidth As Integer = REGWIDTH
            For i = 0 To (maoLbl.Length - 1)
                maoLbl(i).Width = lWidth
            Next

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub


    Private Sub pnlFlowChart_Click(sender As Object, e As EventArgs) Handles pnlFlowChart.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' Repaints only when a block was actually selected. Clearing msBlockID makes the next
            ' paint skip HighlightBlock, which removes the selection highlight.
            If Len(msBlockID) > 0 Then
                msBlockID = ""
                pnlFlowChart.Invalidate()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub pnlBlocks_Click(sender As Object, e As EventArgs) Handles pnlBlocks.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' Same deselect as a click on the flowchart panel. The flowchart panel is invalidated
            ' here because the highlight is drawn there, not on the blocks panel.
            If Len(msBlockID) > 0 Then
                msBlockID = ""
                pnlFlowChart.Invalidate()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub optTimeframeAll_CheckedChanged(sender As Object, e As EventArgs) Handles optTimeframeAll.CheckedChanged
        Dim sNativeStack As String = String.Empty
        Try

            ' The grid is editable and bound to mdtTimeFrames only while the custom option is
            ' checked. Otherwise it is unbound and its headings are greyed, so the "all
            ' timeframes" state shows no list.
            tdbTimeframes.Enabled = optTimeFrameCustom.Checked
            If optTimeFrameCustom.Checked Then
                tdbTimeframes.SetDataBinding(mdtTimeFrames, "", True)
                tdbTimeframes.Splits(0).HeadingStyle.ResetForeColor()
            Else
                tdbTimeframes.SetDataBinding(Nothing, "", True)
                tdbTimeframes.Splits(0).HeadingStyle.ForeColor = SystemColors.GrayText
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    Private Sub pnlFlowChart_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles pnlFlowChart.MouseUp
        Dim sNativeStack As String = String.Empty
        Try

            ' The context menu opens at the click point only for a right click, in edit mode, by a
            ' user with flowchart edit rights; all other mouse-up events do nothing.
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If mbEditMode = True Then
                    If goSecurity.AuthorizedEditFlowchart Then
                        ContextMenuSDK.Show(pnlFlowChart, e.Location)
                    End If

                End If

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' Draws the flowchart in a fixed order: for each block, a pending drag connection, then its
    ''' link line and arrow, then its signal. After the loop come the selection highlight and the
    ''' drag rectangle, so these two end up on top of the lines.
    ''' </summary>
    Private Sub pnlFlowChart_Paint(sender As Object, e As PaintEventArgs) Handles pnlFlowChart.Paint
        Dim sNativeStack As String = String.Empty
        Dim pc As System.Drawing.Pen
        Dim g As Graphics
        Dim i As Integer
        Dim oCustBox As ctlBlock

        Dim lCX1 As Integer
        Dim lCY1 As Integer
        Dim lCX2 As Integer

        Try

            pc = New Pen(Color.Black)

            ' The pen is disposed before the early exit, because the Finally-less Try would
            ' otherwise leave it undisposed. When mbPaintFlowChart is False, nothing is drawn at
            ' all.
            If Not mbPaintFlowChart Then
                pc.Dispose()
                Exit Sub
            End If

            ' A Graphics is created from the panel rather than taken from e.Graphics, and it is
            ' disposed after the loop.
            g = pnlFlowChart.CreateGraphics

            For i = 0 To (pnlFlowChart.Controls.Count - 1)
                ' Other controls on the panel, such as labels, are skipped; only ctlBlock children
                ' get connections and arrows.
                If TypeOf pnlFlowChart.Controls.Item(i) Is ctlBlock Then
                    oCustBox = pnlFlowChart.Controls.Item(i)

                    With oCustBox
                        ' During a drag, at most one of the two named blocks (the pending child or
                        ' the pending parent) gets a preview connection drawn to it.
                        If .Name = msLastChildBlockID Then
                            DrawChildBlockConnection(oCustBox, g, pc)
                        ElseIf .Name = msLastParentBlockID Then
                            DrawParentBlockConnection(oCustBox, g, pc)
                        End If
                        ' The pen is replaced after the connection helpers, so the link line and
                        ' arrow always start from a fresh black pen, whatever those helpers did
                        ' with the previous one.
                        pc.Dispose()
                        pc = New Pen(Color.Black)

                        ' lCX1, lCY1 and lCX2 are passed to SetOffsets and then to both
                        ' DrawConnectingLine and DrawArrow, so each block's line and arrow use the
                        ' same coordinates.
                        SetOffsets(oCustBox, lCX1, lCY1, lCX2)
                        DrawConnectingLine(oCustBox, g, pc, lCX1, lCY1, lCX2)
                        DrawArrow(oCustBox, g, pc, lCX1, lCY1, lCX2)
                        DrawSignalForBlock(oCustBox, g)

                    End With
                End If

            Next i
            pc.Dispose()
            g.Dispose()

            '--- highlight the selected block (if applicable)
            If Len(msBlockID) > 0 Then
                ' Drawn after the Graphics is disposed, so HighlightBlock and DrawReversibleRect
                ' must do their own drawing rather than use g.
                HighlightBlock(msBlockID)
            End If

            If mbDrawRect Then
                DrawReversibleRect()
            End If


        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub


    ''' <summary>
    ''' Mouse up on the label of a block
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub LabelMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim sNativeStack As String = String.Empty

        Try
            ' Drops are ignored unless the user may edit the flowchart and the control is in edit
            ' mode; only a left-button release continues.
            If Not goSecurity.AuthorizedEditFlowchart Or Not mbEditMode Then Exit Sub
            If e.Button <> MouseButtons.Left Then
                Exit Sub
            End If

            ' Releasing outside the flowchart cancels the drag through ResetMove, so no block is
            ' created.
            If OutsideFlowChart() Then
                ResetMove()
                Exit Sub
            End If
            ' msAddProgID names the block type being dragged; when it is empty no drag is in
            ' progress and nothing is added.
            If Len(msAddProgID) = 0 Then Exit Sub

            ' The block object is created before placement, and DragAddBlock attaches it relative
            ' to the child and parent IDs recorded during the drag.
            Dim oNewBlock As CStrategyBlockBase = CVotingEngineLib.CreateStrategyBlock(msAddProgID)
            Dim sNewBlockID As String = DragAddBlock(oNewBlock, msLastChildBlockID, msLastParentBlockID)

            ' An empty ID means DragAddBlock did not place the block, so its settings are never
            ' touched.
            If Len(sNewBlockID) > 0 Then
                ' Settings are deleted under the strategy path before they are loaded, so the load
                ' runs with that block's stored settings removed.
                oNewBlock.DeleteSettings(msStrategyPath)
                oNewBlock.LoadSettings(msStrategyPath, msProfilePath, msResultsPath, "")

                ' Only blocks whose new ID starts with "TradePlan" have their settings saved right
                ' away; other block types stay unsaved here.
                If (sNewBlockID.StartsWith("TradePlan")) Then
                    oNewBlock.SaveSettings(msStrategyPath, True)
                End If

                ' Updates the flowchart block description of the new block
                UpdateBlockDescription(oNewBlock.UniqueID, oNewBlock.Description, (Not oNewBlock.MechanicalExits) Or (Not oNewBlock.NoOptimization))

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeStack)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub


#End Region

End Class
