' Copies, pastes, drags, selects and deletes strategy blocks on the flowchart panel. A copy turns
' the selected block's CStrategyBlockBase into bytes with BinaryFormatter and puts them on the
' clipboard. A paste reads those bytes back through CBlockBinder, inserts the block with
' DragAddBlock, saves its settings and recompiles the strategy's scripts. In a drag, a mouse-down
' on a palette label or an existing block sets mnX/mnY, the offsets and mbDragging; mouse-moves
' then track msLastChildBlockID and msLastParentBlockID as the drop target, and BlockMouseUp moves
' the tree. The handlers share msBlockID (the selected block), moTree and the drag flags, and each
' change ends with ResetMove and then ReInitialize.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.InteropServices
Imports EldeLin
Imports EldeLin.modMain
Imports EldeLin.modLocalize

Partial Public Class ctlStrategyFlowChart
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Raised with the block's Name and True when DragAddBlock adds a block, and with False when
    ''' DeleteBlock removes one.
    ''' </summary>
    Public Shadows Event NumBlockChanged As NumBlockChangedEventHandler

    ''' <summary>
    ''' Selects the given block by storing its Name, which is its UniqueID, in msBlockID, and then
    ''' copies it through the public overload, so the selection changes as a side effect.
    ''' </summary>
    Private Sub BlockCopy(ByVal oCopy As ctlBlock)

        msBlockID = oCopy.Name
        BlockCopy()

    End Sub

    ''' <summary>
    ''' Returns True only once the bytes are on the clipboard; with no selection, an unknown ID or a
    ''' logged error it returns the default False.
    ''' </summary>
    Public Function BlockCopy() As Boolean

        Dim sStackTrace As String = String.Empty
        Try

            Dim oVotBlock As CVotingTree
            Dim ostm As New MemoryStream()
            Dim oBinFormatter As New BinaryFormatter

            If Len(msBlockID) = 0 Then Exit Function
            ' The tree collection is keyed by UniqueID, the same string used as the ctlBlock's
            ' Name, so msBlockID can look up the node directly.
            oVotBlock = moTree.GetTreeCollection().Item(msBlockID)
            If oVotBlock Is Nothing Then Exit Function
            Dim oSerialize As EldeLin.CStrategyBlockBase

            ' Only the block object is serialized, not its CVotingTree node, so the copy carries
            ' no children and no place in the tree.
            oSerialize = oVotBlock.moBlock
            oBinFormatter.Serialize(ostm, oSerialize)
            ' MemoryStream.ToArray still returns the buffer after Close, so closing the stream
            ' first does not lose the data.
            ostm.Close()
            ' The Byte() is stored under its type name "System.Byte[]", which is the format
            ' BlockPaste checks for.
            Clipboard.SetDataObject(ostm.ToArray)

            Return True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Menu wrapper around BlockPaste, which logs its own errors; only what its exception filter
    ''' lets through reaches this catch.
    ''' </summary>
    Private Sub BlockPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sStackTrace As String = String.Empty
        Try

            BlockPaste()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' The pasted block is placed relative to the block named by msBlockID, in the same way as a
    ''' drop at the end of a drag.
    ''' </summary>
    Public Sub BlockPaste()

        Dim sStackTrace As String = String.Empty
        ' Set only after goMouse.Busy, so the Finally block restores the cursor and clears the
        ' status text only when they were changed, and not after the early exit for a clipboard
        ' without block bytes.
        Dim bBusy As Boolean = False
        Try

            Dim ostm As MemoryStream
            ' CBlockBinder rejects any type outside the block's own types and a short framework
            ' list, so bytes another program left on the clipboard cannot create other objects.
            Dim oBinFormatter As New BinaryFormatter With {.Binder = New CBlockBinder}
            Dim sParent As String
            Dim difBlock As EldeLin.CStrategyBlockBase
            Dim oTree As CVotingTree
            Dim ob As Byte()
            Dim vbData As System.Windows.Forms.IDataObject
            Dim sCompileError As String

            sParent = ""

            vbData = Clipboard.GetDataObject
            ' Text or images copied from another program leave no byte array, so the paste ends
            ' here without a busy cursor.
            If Not vbData.GetDataPresent("System.Byte[]") Then Exit Sub
            goMouse.Busy()
            bBusy = True

            'Deserialize block
            ob = vbData.GetData("System.Byte[]")
            ' Each paste deserializes a new object, so pasting the same bytes twice gives two
            ' separate blocks.
            ostm = New MemoryStream(ob)
            difBlock = CType(oBinFormatter.Deserialize(ostm), EldeLin.CStrategyBlockBase)

            goProcess.ProcessMajor = TL("Copying block: %1", difBlock.Name)

            ' sParent is filled only when the first child of the top node holds the same block as
            ' the node itself; otherwise it stays empty and the position comes from msBlockID
            ' alone.
            oTree = GetTopParent(moTree.GetTreeCollection, msBlockID)
            If oTree IsNot Nothing Then
                If oTree.maoTree(0).moBlock.UniqueID = oTree.moBlock.UniqueID Then sParent = oTree.moBlock.UniqueID
            End If

            ' DragAddBlock returns an empty string when the user declines an ARM2 block, and then
            ' no settings are written and nothing is compiled.
            If Len(DragAddBlock(difBlock, msBlockID, sParent)) > 0 Then

                ' Settings stored under the block's ID are removed, saved afresh from the pasted
                ' object and then loaded back, so the file and the in-memory block agree before
                ' compiling.
                difBlock.DeleteSettings(msStrategyPath)
                difBlock.SaveSettings(msStrategyPath, True)
                difBlock.LoadSettings(msStrategyPath, msProfilePath, msResultsPath, "")

                'New - we need to recompile
                If OSVBA.CIDE.GetInstance.Compile(EldeLin.enuVBACompileProject.enuCompileStrategies, IO.Path.GetFileNameWithoutExtension(msStrategyPath), False, False, True, True, difBlock.SettingsDate, sCompileError) Then
                    ' When Compile returns True, the bool-function scripts listed as failed in
                    ' sCompileError are removed for this strategy, which is named by the strategy
                    ' file's name without its extension.
                    OSVBA.CIDE.DeleteFailedScripts(OSVBA.CIDE.GetFailedFileVBAErrorMsg(sCompileError), EldeLin.enumVBAScriptType.enuBoolFunc, IO.Path.GetFileNameWithoutExtension(msStrategyPath))
                End If
                ' The frame turns red when the block lacks mechanical exits or is optimized, the
                ' same rule BlockDoubleClick applies after an edit.
                UpdateBlockDescription(difBlock.UniqueID, difBlock.Description(), Not difBlock.MechanicalExits Or Not difBlock.NoOptimization)

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
               "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        Finally
            If bBusy Then
                goMouse.Done()
                goProcess.ProcessMajor = ""
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the new block's ID, or an empty string when the ARM2 prompt is declined. An empty
    ''' tree, or a tree whose root has no block, gets the block as a new root; otherwise
    ''' InsertNewTree places it by the child and parent nodes. SortedList returns Nothing for an ID
    ''' it lacks, so an empty child or parent ID passes Nothing.
    ''' </summary>
    Private Function DragAddBlock(ByVal oBlock As EldeLin.CStrategyBlockBase, ByVal sLastChildBlockID As String, ByVal sLastParentBlockID As String) As String

        Dim oTree As CVotingTree
        Dim oTreeLastChild As CVotingTree
        Dim oTreeLastParent As CVotingTree
        Dim colTree As SortedList
        Dim sID As String

        'Don't add ARM2 Blocks unless required
        If TypeOf oBlock Is CBlockClassicARM2R2Voting Or TypeOf oBlock Is CBlockClassicARM2R3Voting Then
            ' Any answer other than Yes cancels the add; ResetMove clears the drag state so an
            ' abandoned drop leaves no target behind.
            If MsgBox(TL("This ARM2 block was specifically designed to work within the framework of an ARM2 Strategy.\nTo experiment with ARM2, Dalriza suggests starting with a copy one of the default ARM2 strategies, \nand modifying the copy as required.") & vbCrLf & vbCrLf & TL("Are you sure you want to add the ARM2 block to this strategy?"), CType(MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.Critical + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, MsgBoxStyle), TL("Adding ARM2 Block")) <> MsgBoxResult.Yes Then
                ResetMove()
                Return ""
            End If
        End If

        ' The ID comes from the block's Name through NewUniqueID, so a pasted copy does not reuse
        ' the ID stored with the copied block.
        sID = NewUniqueID(oBlock.Name())

        If moTree Is Nothing Then
            moTree = New CVotingTree(oBlock, sID, 0)
        Else
            If moTree.moBlock Is Nothing Then
                moTree = New CVotingTree(oBlock, sID, 0)
            Else
                colTree = moTree.GetTreeCollection()
                oTreeLastChild = colTree.Item(sLastChildBlockID)
                oTreeLastParent = colTree.Item(sLastParentBlockID)
                InsertNewTree(colTree, oBlock, sID, oTreeLastChild, oTreeLastParent)
            End If
        End If

        ' Drag state is cleared before the flowchart is rebuilt, and ReInitialize is given the new
        ' ID.
        ResetMove()
        ReInitialize(sID)

        'Update the number of open blocks
        RaiseEvent NumBlockChanged(oBlock.Name(), True)

        Return sID

    End Function

    ''' <summary>
    ''' Starts dragging a new block from the palette. Only a left press in edit mode by an
    ''' authorized user counts.
    ''' </summary>
    Private Sub LabelMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        'Set up dragging of new blocks.

        Dim sStackTrace As String = String.Empty
        Try

            ' The offsets are half a block, so the drag rectangle is centred on the pointer. For a
            ' block 120 by 40 they are 60 and 20.
            Dim nHalfWidth As Integer = mnCurrentBlockWidth \ 2
            Dim nHalfHeight As Integer = mnCurrentBlockHeight \ 2
            Dim oControl As Control = CType(sender, Control)

            If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
            If Not mbEditMode Then Exit Sub
            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

            ' Clearing the selection and repainting removes any highlight while a new block is
            ' dragged.
            msBlockID = ""
            pnlFlowChart.Invalidate()

            'Set the half range variables:
            mnOffsetX = nHalfWidth
            mnOffsetY = nHalfHeight
            'Set the coordinates:
            mnX = pnlBlocks.Location.X + oControl.Location.X + e.X
            mnY = pnlBlocks.Location.Y + oControl.Location.Y + e.Y
            'Set mouse drag flag:
            mbDragging = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Tracks a palette drag, where the label's Tag supplies the ProgID stored in msAddProgID for
    ''' the drop. A label with an empty Tag cannot be dragged.
    ''' </summary>
    Private Sub LabelMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Code to handle mouse move of new blocks.

        Dim sStackTrace As String = String.Empty
        Try

            Dim oControl As Control = CType(sender, Control)
            Dim sLastParentBlockID2 As String = ""

            If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
            If Not mbEditMode Then Exit Sub
            If Not mbDragging Then Exit Sub
            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
            If Len(CStr(oControl.Tag)) = 0 Then Exit Sub

            msAddProgID = CType(oControl.Tag, String)
            goMouse.Dragging = True

            'If something is being dragged set the rectangle visability flag:
            If mbDrawRect Then DrawReversibleRect()


            ' The previous target is kept so that a change of target can be detected after the new
            ' one is worked out.
            Dim sLastChildBlockID As String = msLastChildBlockID
            sLastParentBlockID2 = msLastParentBlockID

            'Set the new coordinates:
            mnX = pnlBlocks.Location.X + oControl.Location.X + e.X
            mnY = pnlBlocks.Location.Y + oControl.Location.Y + e.Y
            'Set the visable flag to True:
            mbDrawRect = True
            'Draw the new rectangle:
            DetermineCurrentChildParentBlocks(msLastChildBlockID, msLastParentBlockID)

            ' When no child or parent lies under the pointer, the first horizontal parent is
            ' tried. Failing that, the vertical parent and then the final horizontal parent are
            ' tried; if the last one is found it becomes the child and the parent is cleared, so
            ' only one target remains.
            If Len(msLastChildBlockID) = 0 And Len(msLastParentBlockID) = 0 Then
                msLastParentBlockID = DetermineFirstHorizontalParent()
                If Len(msLastParentBlockID) = 0 Then
                    msLastParentBlockID = DetermineVerticalParent()
                    msLastChildBlockID = DetermineFinalHorizontalParent()
                    If Len(msLastChildBlockID) > 0 Then msLastParentBlockID = ""
                End If
            End If

            ' A changed target needs a full repaint of the panel. Otherwise only the rectangle is
            ' redrawn at the new point, pairing with the call made above while mbDrawRect was set.
            If StrComp(sLastChildBlockID, msLastChildBlockID, CompareMethod.Text) <> 0 Or StrComp(sLastParentBlockID2, msLastParentBlockID, CompareMethod.Text) <> 0 Then
                pnlFlowChart.Invalidate()
            Else
                DrawReversibleRect()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Moving focus to the panel lets it receive the keyboard after a click on a block.
    ''' </summary>
    Private Sub BlockClick(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sStackTrace As String = String.Empty
        Try

            pnlFlowChart.Focus()

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the block's settings in edit mode, or when the builder or finder delegate is set.
    ''' Otherwise it runs ClickVote for the block with the current symbol, its signals and its
    ''' result. The block is looked up in mcolStrategies by the control's Name.
    ''' </summary>
    Private Sub BlockDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        'Code to display the settings screen for the scenario dialog.

        Dim sStackTrace As String = String.Empty
        Try

            Dim oControl As ctlBlock = CType(sender, ctlBlock)
            EldeLin.modOTError.Log("BlockDoubleClick on " & oControl.Name)

            Dim oOSMod As EldeLin.CStrategyBlockBase = CType(mcolStrategies(oControl.Name), EldeLin.CStrategyBlockBase)

            If mbEditMode OrElse mdelAddParam IsNot Nothing OrElse mdelAddBlock IsNot Nothing Then  'Show the settings screens always in edit mode
                ' The first click of the double click may have started a drag, which must end
                ' before a dialog opens.
                If mbDragging Then
                    goMouse.Dragging = False
                    mbDrawRect = False
                    mbDragging = False
                End If

                'NOTE: mdelAddBlock is only assigned to on Strategy Builder; mdelAddParam is only assigned to on Strategy Historical Finder
                If mdelAddBlock IsNot Nothing Then  'Set read only if opened from Strategy Builder
                    ' The shown code never sets BlockReadOnly back to False, so the block object
                    ' stays read-only after this.
                    oOSMod.BlockReadOnly = True
                End If

                'Check for 1st block on left side of strategy
                If TypeOf oOSMod Is CBlockClassicConfirmation Then
                    ' Worked out before EditSettingsEx so that the settings screen knows whether a
                    ' higher timeframe enters the block from the left.
                    DirectCast(oOSMod, CBlockClassicConfirmation).HigherTimeframesEnteringBlock = CStrategyMain.ContainsHigherTimeFrameOnLeftSide(moTree, oOSMod.UniqueID)
                End If

                EldeLin.modOTError.Log("BlockDoubleClick on " & oControl.Name & " calls EditSettingsEx")
                oOSMod.EditSettingsEx("", msStrategyPath, mdelAddParam, mdelAddBlock)

                ' The block's label and frame are refreshed from the edited settings, with the
                ' same red-frame rule used after a paste.
                oControl.lblDescription.Text = oOSMod.Description()
                oControl.fraBorder.BackColor = CType(IIf(Not oOSMod.MechanicalExits Or Not oOSMod.NoOptimization, Color.Red, Color.White), Drawing.Color)
            Else
                Dim colSignals As EldeLin.CVotingSignalsBase = moSignals.GetSignals(oOSMod.UniqueID)
                Dim oResult As EldeLin.CVotingResultBase = moResult.GetResult(oOSMod.UniqueID, moDP.Symbol, moDP.Country, moDP.Exchange, moDP.SymbolType)

                EldeLin.modOTError.Log("BlockDoubleClick on " & oControl.Name & " calls ClickVote")
                oOSMod.ClickVote(1, CType(1, Short), "", oOSMod.UniqueID, moDP, oResult, colSignals, mtAnalyzeSettings, moSymbol, moDP.Periodicity, moDP.Compression, mnRec, msStrategyPath)
            End If

            ' The selected block is highlighted again after the dialog or the vote, so the
            ' selection stays visible.
            If Len(msBlockID) > 0 Then HighlightBlock(msBlockID)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Acts only when mdelAddBlock is set, that is, when blocks are picked with check boxes. It
    ''' stores the new state on the block and passes the ID, the Name, the state and the edit mode
    ''' to the delegate.
    ''' </summary>
    Private Sub BlockCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        'Handles any change to the check state of the block.

        Dim sStackTrace As String = String.Empty
        Try

            Dim oControl As ctlBlock = CType(sender, ctlBlock)
            Dim oOSMod As EldeLin.CStrategyBlockBase = CType(mcolStrategies.Item(oControl.Name), EldeLin.CStrategyBlockBase)

            If mdelAddBlock IsNot Nothing Then
                oOSMod.BlockChecked = oControl.Checked
                mdelAddBlock.Invoke(oControl.Name, oOSMod.Name().ToString(), oControl.Checked, mbEditMode)
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Ends a drag of an existing block. FalseDrag or mbIgnoreMouseUp turns the release into a
    ''' plain reset.
    ''' </summary>
    Private Sub BlockMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Code to handle the mouse button when it is released.

        Dim sStackTrace As String = String.Empty
        Try

            Dim oControl As ctlBlock = CType(sender, ctlBlock)
            Dim colTree As SortedList
            Dim eAns As MsgBoxResult = MsgBoxResult.Yes

            If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
            If Not mbEditMode Then Exit Sub
            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

            If FalseDrag() Or mbIgnoreMouseUp Then
                ResetMove() 'clear vars that may have been set by mousedown.
                Exit Sub
            End If

            If Len(msBlockID) > 0 Then
                ' A drop with no child and no parent target means the block was let go away from
                ' every block, and that is treated as a request to delete it. Yes, which is also
                ' the default when a target exists, leads to MoveTree; No or Cancel only resets.
                If Len(msLastChildBlockID) = 0 And Len(msLastParentBlockID) = 0 Then
                    ' Flowchart painting stays off while the message box is open and is turned on
                    ' again once it closes.
                    mbPaintFlowChart = False
                    eAns = MsgBox("Are you sure you want to delete this block?", MsgBoxStyle.YesNoCancel, "Delete block")
                    mbPaintFlowChart = True
                End If
                If eAns = MsgBoxResult.Yes Then
                    colTree = moTree.GetTreeCollection()
                    MoveTree(colTree)
                End If
                ResetMove() 'resets vars
                ReInitialize("")
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Selects the pressed block for any button, but only a left press starts a drag.
    ''' </summary>
    Private Sub BlockMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Set up dragging of existing objects.

        Dim sStackTrace As String = String.Empty
        Try

            Dim nHalfWidth As Integer
            Dim nHalfHeight As Integer

            nHalfWidth = mnCurrentBlockWidth \ 2
            nHalfHeight = mnCurrentBlockHeight \ 2
            Dim oControl As ctlBlock = CType(sender, ctlBlock)

            If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
            If Not mbEditMode Then Exit Sub
            ' Clearing msBlockID before the repaint removes the old highlight; the block's own
            ' Name then becomes the selection.
            msBlockID = ""
            pnlFlowChart.Invalidate()
            msBlockID = oControl.Name

            'Set the initial selected block border:
            HighlightBlock(msBlockID)

            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub

            'We need to know when drop occurs with right mouse button
            If oControl.LastMouseButton = MouseButtons.Right Then
                mbIgnoreMouseUp = True
                Exit Sub 'DO NOT START DRAGGING IN CASE OF RIGHT MOUSE
            Else
                mbIgnoreMouseUp = False
            End If

            'Initialize 
            msStartChildBlockID = ""
            msStartParentBlockID = ""

            ' The offset is the point where the block was grabbed, not half its size as for
            ' palette labels, so the block does not jump under the pointer. mnX/mnY start at the
            ' block's centre.
            mnOffsetX = e.X
            mnOffsetY = e.Y
            mnX = oControl.Location.X + nHalfWidth
            mnY = oControl.Location.Y + nHalfHeight
            moBlockOrigLocation = oControl.Location

            'Get the original child and original parent block id
            DetermineInitialChildParentBlocks(msStartChildBlockID, msStartParentBlockID)
            If Len(msStartChildBlockID) = 0 And Len(msStartParentBlockID) = 0 Then
                msStartChildBlockID = DetermineFirstChild(msBlockID)
            End If

            'Set drag flag:
            mbDragging = True

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Tracks a drag of an existing block and updates its drop target in the same way
    ''' LabelMouseMove does.
    ''' </summary>
    Private Sub BlockMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Code to handle mouse move of existing blocks.

        Dim sStackTrace As String = String.Empty
        Try

            Dim oControl As ctlBlock = CType(sender, ctlBlock)
            Dim lLeft As Integer
            Dim sLastParentBlockID2 As String = ""

            If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
            If Not mbEditMode Then Exit Sub
            If Not mbDragging Then Exit Sub
            If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
            If oControl.LastMouseButton = MouseButtons.Right Then Exit Sub

            If mbDragging Then

                ' If something is already selected, and the rectangle is visible:
                If mbDrawRect Then DrawReversibleRect()

                'Set dragging pointer & flag visibility flag:
                mbDrawRect = True
                goMouse.Dragging = True

                'Set the new coordinates:
                mnX = oControl.Location.X + e.X
                mnY = oControl.Location.Y + e.Y

                Dim sLastChildBlockID As String = msLastChildBlockID
                sLastParentBlockID2 = msLastParentBlockID

                DetermineCurrentChildParentBlocks(msLastChildBlockID, msLastParentBlockID)

                If Len(msLastChildBlockID) = 0 And Len(msLastParentBlockID) = 0 Then
                    msLastParentBlockID = DetermineFirstHorizontalParent()
                    If Len(msLastParentBlockID) = 0 Then
                        msLastParentBlockID = DetermineVerticalParent()
                        msLastChildBlockID = DetermineFinalHorizontalParent()
                        If Len(msLastChildBlockID) > 0 Then msLastParentBlockID = ""
                    End If
                End If

                If StrComp(sLastChildBlockID, msLastChildBlockID, CompareMethod.Text) <> 0 Or StrComp(sLastParentBlockID2, msLastParentBlockID, CompareMethod.Text) <> 0 Then
                    pnlFlowChart.Invalidate()
                Else
                    DrawReversibleRect()
                End If
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, True)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the flowchart control whose Name is the ID and deletes it with a confirmation. An
    ''' empty ID, or an ID with no matching control, does nothing.
    ''' </summary>
    Friend Sub DeleteBlock(ByVal sBlockID As String)

        Dim oControl As Control 'frmControl
        Dim oBlock As ctlBlock

        If Len(sBlockID) Then
            For Each oControl In pnlFlowChart.Controls
                If oControl.Name = sBlockID Then
                    oBlock = CType(oControl, ctlBlock)
                    DeleteBlock(oBlock)
                    Exit Sub
                End If
            Next oControl
        End If

    End Sub

    ''' <summary>
    ''' Public entry that always asks the user before deleting.
    ''' </summary>
    Friend Sub DeleteBlock(ByVal oBlock As ctlBlock)

        Dim sStackTrace As String = String.Empty
        Try

            DeleteBlock(oBlock, False)

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Sub

    ''' <summary>
    ''' With bSilent set the prompt is skipped. The block's centre goes into mnX/mnY before
    ''' DetermineInitialChildParentBlocks, just as BlockMouseDown sets it before that call.
    ''' </summary>
    Private Sub DeleteBlock(ByVal oBlock As ctlBlock, ByVal bSilent As Boolean)

        Dim nHalfWidth As Integer = mnCurrentBlockWidth \ 2
        Dim nHalfHeight As Integer = mnCurrentBlockHeight \ 2
        Dim eAns As MsgBoxResult = MsgBoxResult.Yes
        Dim oTree As CVotingTree
        Dim oTreeDest As CVotingTree
        Dim oTreeParent As CVotingTree
        Dim colTree As SortedList

        If Not goSecurity.AuthorizedEditFlowchart Then Exit Sub
        If Not mbEditMode Then Exit Sub

        If bSilent Then
            eAns = MsgBoxResult.Yes
        Else
            eAns = MsgBox("Are you sure you want to delete this block?", MsgBoxStyle.YesNoCancel, "Delete block")
        End If
        mnX = oBlock.Location.X + nHalfWidth
        mnY = oBlock.Location.Y + nHalfHeight

        If eAns = MsgBoxResult.Yes Then
            'Need to determine parent and child blocks BEFORE re-initialization
            DetermineInitialChildParentBlocks(msStartChildBlockID, msStartParentBlockID)

            'Avoids an error when deleting the last block in the flowchart.
            If msStartChildBlockID = oBlock.Name Then
                msStartChildBlockID = ""
            End If
            colTree = moTree.GetTreeCollection()
            oTree = colTree.Item(oBlock.Name)

            oTreeDest = colTree.Item(msStartChildBlockID)
            oTreeParent = colTree.Item(msStartParentBlockID)
            ' A parent without children is treated as no parent, and its ID is cleared as well.
            If oTreeParent IsNot Nothing Then
                If oTreeParent.maoTree.Length = 0 Then
                    oTreeParent = Nothing
                    msStartParentBlockID = ""
                End If
            End If
            DeleteTree(colTree, oTree, oTreeDest, oTreeParent)

            ResetMove()
            ReInitialize("")

            ' oTree still refers to the removed node after DeleteTree, so its block's Name can be
            ' reported.
            RaiseEvent NumBlockChanged(oTree.moBlock.Name(), False)
        End If

    End Sub

    ''' <summary>
    ''' Outside edit mode it returns Yes and does nothing. In edit mode an invalid strategy asks
    ''' whether to save anyway, and any answer other than Yes is returned at once, so the caller can
    ''' stop before timeframes and the dynamic-optimization flag are stored.
    ''' </summary>
    Public Function SaveChanges() As Microsoft.VisualBasic.MsgBoxResult

        Dim sStackTrace As String = String.Empty
        Try

            Dim sValid As String
            Dim enResult As MsgBoxResult = MsgBoxResult.Yes
            If mbEditMode Then
                sValid = ValidateStrategy()
                If Len(sValid) > 0 Then
                    enResult = MsgBox(sValid & vbCrLf & vbCrLf & TL("Would you like to save anyway?"), CType(MsgBoxStyle.AbortRetryIgnore + MsgBoxStyle.OkCancel + MsgBoxStyle.Question, MsgBoxStyle), TL("Invalid Strategy"))
                    If enResult <> MsgBoxResult.Yes Then
                        Return enResult
                    End If
                End If

                'DO NOT SAVE STRATEGY FROM HERE; LET USER HIT SAVE BUTTON ON SCREEN IF SAVING INDIVIDUAL STRATEGY
                SaveTimeframes()
                mbDynamicOptimization = chkDynamicOptimization.Checked
            End If

            Return enResult

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sStackTrace, False)
        End Try

    End Function

    ''' <summary>
    ''' Binds only the types a copied block is made of, so that the bytes another program put on the clipboard make no
    ''' other object: the program's own types (none of the global assembly cache), and of the framework's the values,
    ''' enums, arrays, collections and their comparers, versions, colours and data tables (a generic type's arguments
    ''' alike).
    ''' </summary>
    Private NotInheritable Class CBlockBinder
        Inherits Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Type.GetType is told to throw, so an unknown type fails here instead of returning
        ''' Nothing; a known type outside the allowed set fails with SerializationException.
        ''' </summary>
        Public Overrides Function BindToType(ByVal sAssemblyName As String, ByVal sTypeName As String) As Type
            Dim oType As Type = Type.GetType(sTypeName & ", " & sAssemblyName, True)
            If Not IsBlockType(oType) Then Throw New Runtime.Serialization.SerializationException("Not a strategy block type: " & sTypeName)
            Return oType
        End Function

        ''' <summary>
        ''' Arrays are judged by their element type, and a generic type passes only when every type
        ''' argument passes. Types from assemblies outside the global assembly cache are accepted.
        ''' The core library is excluded from that rule even if it is not reported as cached, so its
        ''' types must pass the list below.
        ''' </summary>
        Private Shared Function IsBlockType(ByVal oType As Type) As Boolean
            If oType.IsArray Then Return IsBlockType(oType.GetElementType())
            If oType.IsGenericType AndAlso Not oType.GetGenericArguments().All(AddressOf IsBlockType) Then Return False
            If Not oType.Assembly.GlobalAssemblyCache AndAlso oType.Assembly IsNot GetType(Object).Assembly Then Return True
            ' The dot appended to the namespace lets System.Collections itself match, while a
            ' namespace that only begins with those letters does not. For example, List(Of String)
            ' passes, since System.Collections.Generic matches and String is listed, but
            ' Dictionary(Of String, Object) fails because Object is in neither group.
            Return oType.IsPrimitive OrElse oType.IsEnum OrElse (oType.Namespace & ".").StartsWith("System.Collections.") OrElse
                {"System.String", "System.Decimal", "System.DateTime", "System.TimeSpan", "System.Version", "System.CultureAwareComparer",
                 "System.OrdinalComparer", "System.Globalization.CompareInfo", "System.Data.DataTable", "System.Drawing.Color",
                 "Microsoft.VisualBasic.Collection"}.Contains(oType.FullName)
        End Function
    End Class

End Class
