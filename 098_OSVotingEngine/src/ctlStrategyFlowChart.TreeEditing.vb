Option Strict Off
Option Explicit On
Imports System.ComponentModel
Imports EldeLin
Imports OSUtility
Imports VB = Microsoft.VisualBasic
Partial Public Class ctlStrategyFlowChart
    Inherits ctlBase

    '-------------------------------------------------------------------------------------------------------------------
    'Constants
    '-------------------------------------------------------------------------------------------------------------------
    '--------------------------------------------------------------------------------------------------------------------
    'Private Modular Variables
    '--------------------------------------------------------------------------------------------------------------------

    'Keeps track of where block originally was before
    'user dragged it.
    'Properties of block on form
    'Spacing between blocks
    'Keeps track of location of mouse
    'Keeps track of the mouse - user's position on
    'the block after he/she clicked.
    'Homebrewed events
    'Info about strategy
    'String vars for easy reference


    Private Function GetLeftVerticalParent(ByRef nLeftPos As Integer) As String

        Dim oCtl As Control
        Dim nDiff As Integer
        Dim nCnt As Integer
        Dim sParent As String
        Dim colTrees As SortedList
        Dim nHalfHeight As Integer
        Dim nHalfWidth As Integer

        nHalfHeight = mnCurrentBlockHeight \ 2
        nHalfWidth = mnCurrentBlockWidth \ 2
        sParent = ""

        'Get collection to possible parents relative to tree location.
        'RIGHT NOW ONLY FULL NODES CAN BE PARENTS

        colTrees = moTree.GetTreeCollection()

        'Loop thru insert spaces on the form.

        For nCnt = 0 To pnlFlowChart.Controls.Count - 1

            oCtl = pnlFlowChart.Controls.Item(nCnt)

            If (TypeOf oCtl Is ctlBlock) Then
                'Find all potential parents below the block in
                'the left vertcal.
                'LEFT VERTICAL

                If mnY - mnOffsetY + nHalfHeight > oCtl.Bottom And oCtl.Left - mnSpacingX \ 2 < mnX - mnOffsetX + nHalfWidth Then

                    ' Every ctlBlock's Name must be a key in the tree collection. Only blocks
                    ' accepting multiple connections can be parents here.
                    If CType(colTrees.Item(oCtl.Name), CVotingTree).moBlock.AcceptsMultipleConnections = True Then
                        ' The first candidate in control order fixes nDiff. Later candidates win
                        ' only if they are no farther away horizontally, so the last such
                        ' candidate is returned.
                        If nDiff = 0 Then
                            nDiff = mnX - mnOffsetX + nHalfWidth - oCtl.Left
                        End If
                        If mnX - mnOffsetX + mnCurrentBlockWidth \ 2 - oCtl.Left <= nDiff Then
                            'Pick all parents starting with those that are closer
                            'to Y
                            sParent = oCtl.Name
                            nLeftPos = oCtl.Left - mnSpacingX \ 2
                        End If
                    End If
                End If
            End If
        Next nCnt

        GetLeftVerticalParent = sParent

    End Function


    Private Function GetRightVerticalParent(ByRef nRightPos As Integer) As String
        Dim oCtl As Control
        Dim nDiff As Integer
        Dim nCnt As Integer
        Dim sParent As String
        Dim colTrees As SortedList
        Dim nHalfHeight As Integer
        Dim nHalfWidth As Integer

        nHalfHeight = mnCurrentBlockHeight \ 2
        nHalfWidth = mnCurrentBlockWidth \ 2
        sParent = ""

        'Get collection to possible parents relative to tree location.
        'RIGHT NOW ONLY FULL NODES CAN BE PARENTS

        colTrees = moTree.GetTreeCollection()

        'Loop thru insert spaces on the form.

        For nCnt = 0 To pnlFlowChart.Controls.Count - 1

            oCtl = pnlFlowChart.Controls.Item(nCnt)

            If (TypeOf oCtl Is ctlBlock) Then
                'Find all potential parents below the block in
                'the right vertical.
                'RIGHT VERTICAL

                If mnY - mnOffsetY + nHalfHeight > oCtl.Bottom And oCtl.Left + oCtl.Width + mnSpacingX \ 2 > mnX - mnOffsetX + nHalfWidth Then

                    If CType(colTrees.Item(oCtl.Name), CVotingTree).moBlock.AcceptsMultipleConnections = True Then
                        If nDiff = 0 Then
                            nDiff = oCtl.Left + oCtl.Width - (mnX - mnOffsetX + nHalfWidth)
                        End If
                        If oCtl.Left + oCtl.Width - (mnX - mnOffsetX + nHalfWidth) <= nDiff Then
                            'Pick all parents starting with those that are closer
                            'to Y
                            sParent = oCtl.Name
                            nRightPos = oCtl.Left + oCtl.Width + mnSpacingX \ 2
                        End If
                    End If
                End If
            End If
        Next nCnt

        GetRightVerticalParent = sParent

    End Function


    Private Function DetermineFirstChild(ByVal sParentBlockID As String) As String

        Dim oCtl As Control
        Dim nNewRightEdge As Integer
        Dim nCnt As Integer
        Dim sChild As String
        Dim nHalfHeight As Integer

        nHalfHeight = mnCurrentBlockHeight \ 2
        sChild = ""
        'Loop thru insert spaces on the form.

        For nCnt = 0 To pnlFlowChart.Controls.Count - 1

            oCtl = pnlFlowChart.Controls.Item(nCnt)

            If (TypeOf oCtl Is ctlBlock) Then

                'Find all potential children to the right of the
                'block.

                'Line up left vertical of drawing with center of parent block.
                'INSIDE VERTICAL

                If mnY - mnOffsetY + nHalfHeight <= oCtl.Bottom + mnSpacingY \ 2 And _
                    mnY - mnOffsetY + nHalfHeight >= oCtl.Top - mnSpacingY \ 2 Then
                    If oCtl.Left + oCtl.Width > nNewRightEdge Then
                        If oCtl.Name <> sParentBlockID Then
                            sChild = oCtl.Name
                            nNewRightEdge = oCtl.Left + oCtl.Width
                        End If
                    End If
                End If
            End If
        Next nCnt

        DetermineFirstChild = sChild

    End Function

    Private Function FalseDrag() As Boolean

        Dim nHalfHeight As Integer
        Dim nHalfWidth As Integer

        nHalfHeight = mnCurrentBlockHeight \ 2
        nHalfWidth = mnCurrentBlockWidth \ 2
        FalseDrag = False
        ' The drag counts as false inside an exclusive box of ORIG_LINE_SPACING_Y round the
        ' original centre on both axes. Example: a block at (100, 50) sized 80 x 40 has its centre
        ' at (140, 70), so the mouse must sit within 131 to 149 in X and 61 to 79 in Y.
        If mnX < moBlockOrigLocation.X + nHalfWidth + ORIG_LINE_SPACING_Y And _
            mnX > moBlockOrigLocation.X + nHalfWidth - ORIG_LINE_SPACING_Y And _
            (mnY < moBlockOrigLocation.Y + nHalfHeight + ORIG_LINE_SPACING_Y And _
            mnY > moBlockOrigLocation.Y + nHalfHeight - ORIG_LINE_SPACING_Y) Then

            FalseDrag = True

        End If

    End Function

    Private Function OutsideFlowChart() As Boolean

        'Checks for end of insert space on the form.
        'Relative to the block drawn on the form.

        Dim nHalfHeight As Integer
        Dim nHalfWidth As Integer

        nHalfHeight = mnCurrentBlockHeight \ 2
        nHalfWidth = mnCurrentBlockWidth \ 2
        OutsideFlowChart = False
        ' The dragged block's centre is tested against the panel bounds as its container reports
        ' them. Landing exactly on an edge counts as outside.
        If (mnX - mnOffsetX + nHalfWidth >= pnlFlowChart.Left + pnlFlowChart.Width Or _
            mnX - mnOffsetX + nHalfWidth <= pnlFlowChart.Left) Or _
            ((mnY - mnOffsetY + nHalfHeight >= pnlFlowChart.Bottom) Or _
            (mnY - mnOffsetY + nHalfHeight <= pnlFlowChart.Top)) Then
            OutsideFlowChart = True
        End If

    End Function


    Private Sub MoveTree(ByVal colTreeList As SortedList)

        Dim oTreeToMove As CVotingTree
        Dim oNewParent As CVotingTree
        Dim oOldParent As CVotingTree
        Dim oNewChild As CVotingTree
        Dim oOldChild As CVotingTree
        Dim oTopParent As CVotingTree
        Dim bHorizontal As Boolean
        Dim bRestructured As Boolean

        'First delete the branch from the end of the tree
        oTreeToMove = colTreeList.Item(msBlockID)

        'Get the old child block id
        oOldChild = colTreeList.Item(msStartChildBlockID)

        'A tree can NOT be formed by getting pulled away from its parent
        'If the tree is pulled away from its parent. Make the child
        'become the parent. If not parentsless add the tree to it.

        If Len(msStartParentBlockID) > 0 Then
            oOldParent = colTreeList.Item(msStartParentBlockID)
            ' bHorizontal stays True when the block hangs directly off the parent recorded at the
            ' start of the drag. Otherwise the tree that actually holds it becomes oOldParent.
            oTopParent = GetTopParent(colTreeList, oTreeToMove.moBlock.UniqueID)

            If oTopParent Is Nothing Then
                bHorizontal = True
            Else
                If oOldParent.moBlock.UniqueID = oTopParent.moBlock.UniqueID Then
                    bHorizontal = True
                Else
                    oOldParent = oTopParent
                    bHorizontal = False
                End If
            End If

            'Get the root/parent of the strategy
            'Find the start parent block ID by walking through each
            'binary tree
        Else
            ' With no recorded start parent, the block is either the root (horizontal) or a child
            ' found in some other tree.
            oOldParent = GetTopParent(colTreeList, msBlockID)
            If oOldParent Is Nothing Then
                bHorizontal = True
            Else
                bHorizontal = False
            End If
        End If

        'Get the new child block ID only if
        'there is one.
        oNewChild = colTreeList.Item(msLastChildBlockID)

        'Get the new parent block ID only if there is one.
        oNewParent = colTreeList.Item(msLastParentBlockID)

        ' A refused move returns before RestructureTree, so the tree is left as it was before the
        ' drag.
        If ValidateMove(oTreeToMove, oNewChild, oNewParent) = True Then

            ' RestructureTree returns False only when there was no old parent, which tells
            ' InsertExistingTree that the moved block was the root.
            bRestructured = RestructureTree(oTreeToMove, oOldChild, oOldParent, bHorizontal)

            'Add in the tree
            InsertExistingTree(colTreeList, oTreeToMove, oOldChild, oOldParent, oNewChild, oNewParent, bRestructured)

        End If

    End Sub

    Private Function ValidateMove(ByVal oTreeToMove As CVotingTree, ByVal oNewChild As CVotingTree, ByVal oNewParent As CVotingTree) As Boolean

        ValidateMove = True

        'This function checks if validates to see if the new tree and the
        'trees that it will be inserted between doesn't exist in the
        'tree to move. This is to avoid loops
        If Not oNewChild Is Nothing Then
            ' The loop check runs only when the moved block has side branches. Its slot 0 is
            ' replaced during the move, so the old chain below it is not counted.
            If oTreeToMove.maoTree.Length > 1 Then
                If ExistsInTree(oTreeToMove, oNewChild.moBlock.UniqueID, True) = True Then
                    Return False
                End If
            End If

            If oNewChild.moBlock.UniqueID = oTreeToMove.moBlock.UniqueID Then
                Return False
            End If
        End If

        If Not oNewParent Is Nothing Then

            If oTreeToMove.maoTree.Length > 1 Then
                If ExistsInTree(oTreeToMove, oNewParent.moBlock.UniqueID, True) = True Then
                    Return False
                End If
            End If

            If oNewParent.moBlock.UniqueID = oTreeToMove.moBlock.UniqueID Then
                Return False
            End If

            ' With no new child the block is appended to the parent. A parent that already has
            ' children and takes a single connection is refused here, because the append routine
            ' would leave the block unattached.
            If oNewChild Is Nothing Then
                If oNewParent.maoTree.Length <> 0 Then
                    If oNewParent.moBlock.AcceptsMultipleConnections = False Then
                        Return False
                    End If
                End If
            End If

        End If

    End Function

    Private Function RestructureTree(ByRef oTreeToMove As CVotingTree, ByRef oOldChild As CVotingTree, ByRef oOldParent As CVotingTree, ByVal bHorizontal As Boolean) As Boolean

        If Not oOldChild Is Nothing And Not oOldParent Is Nothing And bHorizontal = True Then
            If oOldChild.moBlock.UniqueID <> oTreeToMove.moBlock.UniqueID Then
                ' The old parent's first slot skips the moved block and points straight at its
                ' former child.
                oOldParent.maoTree(0) = oOldChild
                Return True
            Else
                If oOldParent.maoTree.Length > 1 Then
                    CleanUpTopParent(oTreeToMove, oOldParent)
                Else
                    oOldParent.maoTree = New CVotingTree() {}
                End If
                Return True
            End If
        ElseIf Not oOldParent Is Nothing And bHorizontal = True Then
            ' The moved block is taken out of the old parent's child array.
            If oOldParent.maoTree.Length > 1 Then
                CleanUpTopParent(oTreeToMove, oOldParent)
            Else
                oOldParent.maoTree = New CVotingTree() {}
            End If
            Return True
        Else
            ' bHorizontal is False only when MoveTree found a holding parent, so oOldParent is set
            ' on this path.
            If bHorizontal = False Then
                If oOldParent.maoTree.Length > 1 Then
                    CleanUpTopParent(oTreeToMove, oOldParent)
                Else
                    If Not oOldChild Is Nothing Then
                        oOldParent.maoTree(0) = oOldChild
                    Else
                        oOldParent.maoTree = New CVotingTree() {}
                    End If
                End If
                Return True
            End If
        End If

    End Function

    Private Sub InsertExistingTree(ByRef oTreeList As SortedList, ByRef oTreeToMove As CVotingTree, ByRef oOldChild As CVotingTree, ByRef oOldParent As CVotingTree, ByRef oNewChild As CVotingTree, ByRef oNewParent As CVotingTree, ByVal bRestructered As Boolean)

        'Insert the tree based on location
        If Not oNewChild Is Nothing And Not oNewParent Is Nothing Then

            InsertExistingInBetween(oTreeToMove, oOldChild, oOldParent, oNewChild, oNewParent)

        ElseIf Not oNewParent Is Nothing Then

            InsertExistingAtEnd(oTreeToMove, oOldChild, oNewParent)

        ElseIf Not oNewChild Is Nothing Then

            InsertExistingAtBeginning(oTreeList, oTreeToMove, oOldChild, oNewChild, oNewParent)

        Else
            ' This path is reached when the block was dropped clear of every other block. If it
            ' was the root, its former child becomes the root; with no child, the tree is left
            ' with no block.
            If bRestructered = False Then
                If oOldChild Is Nothing Then
                    moTree.maoTree = New CVotingTree() {}
                    moTree.moBlock = Nothing
                Else
                    moTree = oOldChild
                End If
            End If
        End If

    End Sub

    Private Sub InsertExistingInBetween(ByRef oTreeToMove As CVotingTree, ByRef oOldChild As CVotingTree, ByRef oOldParent As CVotingTree, ByRef oNewChild As CVotingTree, ByRef oNewParent As CVotingTree)

        ' InitTreeArray allocates only when the array is empty, so side branches in slots 1 and up
        ' survive and only slot 0 is rewired.
        InitTreeArray(oTreeToMove, 1)
        If oOldParent Is Nothing Then
            oTreeToMove.maoTree(0) = oNewChild
            InitTreeArray(oNewParent, 1)
            oNewParent.maoTree(0) = oTreeToMove
            ' With no old parent, the moved block was the root, so the root passes to its former
            ' child.
            moTree = oOldChild
        Else
            oTreeToMove.maoTree(0) = oNewChild
            'Return the branch back at the beginning of tree
            InitTreeArray(oNewParent, 1)
            oNewParent.maoTree(0) = oTreeToMove
        End If

    End Sub

    Private Sub InsertExistingAtBeginning(ByRef oTreeList As SortedList, ByRef oTreeToMove As CVotingTree, ByRef oOldChild As CVotingTree, ByRef oNewChild As CVotingTree, ByRef oNewParent As CVotingTree)

        Dim nCounter As Integer

        ' This replaces the caller's reference, which is Nothing on this path, with the tree that
        ' holds the new child.
        oNewParent = GetTopParent(oTreeList, oNewChild.moBlock.UniqueID)
        If Not oNewParent Is Nothing Then
            ' Every slot holding the new child is replaced, so the moved block sits above the
            ' child wherever it hung.
            For nCounter = 0 To oNewParent.maoTree.Length - 1
                'Insert the tree before the child
                If oNewParent.maoTree(nCounter).moBlock.UniqueID = oNewChild.moBlock.UniqueID Then
                    'Make sure the block passed was a full block
                    'Ignore spaces
                    InitTreeArray(oTreeToMove, 1)
                    'Remove the old tree
                    oTreeToMove.maoTree(0) = oNewChild
                    oNewParent.maoTree(nCounter) = oTreeToMove
                End If
            Next
        Else
            'Make sure the block passed was a full block
            'Ignore spaces
            'Remove the old tree
            InitTreeArray(oTreeToMove, 1)
            oTreeToMove.maoTree(0) = oNewChild
        End If

        ' This keeps moTree pointing at the root. If the new child was the root, the moved block
        ' now sits above it. If the moved block was the root, its former child or the new holder
        ' takes over.
        If moTree.moBlock.UniqueID = oNewChild.moBlock.UniqueID Then
            moTree = oTreeToMove
        ElseIf moTree.moBlock.UniqueID = oTreeToMove.moBlock.UniqueID Then
            'If you are dragging the top line of the tree
            'Make the grand child the parent
            If Not oOldChild Is Nothing Then
                moTree = oOldChild
            Else
                If Not oNewParent Is Nothing Then
                    moTree = oNewParent
                End If
            End If
        End If

    End Sub

    Private Sub InsertExistingAtEnd(ByRef oTreeToMove As CVotingTree, ByRef oOldChild As CVotingTree, ByRef oNewParent As CVotingTree)

        Dim nCount As Integer

        'Remove the old array
        If oTreeToMove.maoTree.Length > 1 Then
            For nCount = 0 To oTreeToMove.maoTree.Length - 2
                oTreeToMove.maoTree(nCount) = oTreeToMove.maoTree(nCount + 1)
            Next nCount
            ReDim Preserve oTreeToMove.maoTree(oTreeToMove.maoTree.Length - 2)
        Else
            oTreeToMove.maoTree = New CVotingTree() {}
        End If
        'Make sure the block passed was a top parent block
        'Ignore spaces

        If oNewParent.maoTree.Length = 0 Then
            InitTreeArray(oNewParent, 1)
            oNewParent.maoTree(oNewParent.maoTree.Length - 1) = oTreeToMove
        Else
            ' A parent that already has children and takes a single connection gets nothing.
            ' ValidateMove refuses that case for moves.
            If oNewParent.moBlock.AcceptsMultipleConnections = True Then
                'Enlarge the parent block
                ReDim Preserve oNewParent.maoTree(oNewParent.maoTree.Length)
                oNewParent.maoTree(oNewParent.maoTree.Length - 1) = oTreeToMove
            End If
        End If

        ' If the root itself was moved under another block, its former child becomes the root.
        If moTree.moBlock.UniqueID = oTreeToMove.moBlock.UniqueID Then
            moTree = oOldChild
        End If

    End Sub

    Private Sub InsertNewTree(ByRef oTreeList As SortedList, ByRef oBlock As CStrategyBlockBase, ByVal sUniqueID As String, ByRef oNewChild As CVotingTree, ByRef oNewParent As CVotingTree)

        Dim oTree As CVotingTree

        If Not oNewChild Is Nothing And Not oNewParent Is Nothing Then

            ' The last argument is 1 where slot 0 is filled right after, and 0 where the block is
            ' appended as a leaf.
            oTree = New CVotingTree(oBlock, sUniqueID, 1)
            InsertNewInBetween(oTree, oNewChild, oNewParent)

        ElseIf Not oNewParent Is Nothing Then

            oTree = New CVotingTree(oBlock, sUniqueID, 0)
            InsertNewAtEnd(oTree, oNewParent)

        ElseIf Not oNewChild Is Nothing Then

            oTree = New CVotingTree(oBlock, sUniqueID, 1)
            InsertNewAtBeginning(oTreeList, oTree, oNewChild)

        Else

            ' When the block is dropped clear of all blocks, the new block becomes the root above
            ' the whole existing tree.
            oTree = New CVotingTree(oBlock, sUniqueID, 1)
            oTree.maoTree(0) = moTree
            moTree = oTree

        End If

    End Sub

    Private Sub InsertNewInBetween(ByRef oNewTree As CVotingTree, ByRef oNewChild As CVotingTree, ByRef oNewParent As CVotingTree)

        'Insert tree between two trees.
        oNewParent.maoTree(0) = oNewTree
        oNewTree.maoTree(0) = oNewChild

    End Sub


    Private Sub InsertNewAtBeginning(ByRef oTreeList As SortedList, ByRef oNewTree As CVotingTree, ByRef oNewChild As CVotingTree)

        Dim oParent As CVotingTree
        Dim nCount As Integer

        'SHOULD ONLY BE ONE PARENT???????????????
        'Get the tree at the start of the child.
        oParent = GetTopParent(oTreeList, oNewChild.moBlock.UniqueID)
        'Attach the tree before this child to the new block
        oNewTree.maoTree(0) = oNewChild
        'See if a tree is before the child
        If Not oParent Is Nothing Then
            ' Every slot of the holder that pointed at the child now points at the new block. With
            ' no holder, the child was the root and the new block replaces it.
            With oParent
                For nCount = 0 To .maoTree.Length - 1
                    'Insert the tree before the child
                    If .maoTree(nCount).moBlock.UniqueID = oNewChild.moBlock.UniqueID Then
                        'Make sure the block passed was a full block
                        'Ignore spaces
                        .maoTree(nCount) = oNewTree
                    End If
                Next
            End With
        Else
            'Reset the root of the tree
            moTree = oNewTree
        End If

    End Sub

    Private Sub InsertNewAtEnd(ByRef oNewTree As CVotingTree, ByRef oNewParent As CVotingTree)


        If oNewParent.maoTree.Length = 0 Then
            InitTreeArray(oNewParent, 1)
            oNewParent.maoTree(oNewParent.maoTree.Length - 1) = oNewTree
        Else
            'Make sure the block passed was a top parent block
            'Ignore spaces
            If oNewParent.moBlock.AcceptsMultipleConnections = True Then
                ReDim Preserve oNewParent.maoTree(oNewParent.maoTree.Length)
                oNewParent.maoTree(oNewParent.maoTree.Length - 1) = oNewTree
            End If
        End If

    End Sub

    Private Sub DeleteTree(ByRef oTreeList As SortedList, ByRef oTreeToDelete As CVotingTree, ByRef oChild As CVotingTree, ByRef oParent As CVotingTree)

        If Not oChild Is Nothing Then
            If Not oParent Is Nothing Then
                ' The parent's first slot bypasses the deleted block, and its other slots are left
                ' alone.
                oParent.maoTree(0) = oChild
            End If
        Else
            If Not oParent Is Nothing Then
                'Take one away from the array
                If oParent.maoTree.Length > 1 Then
                    CleanUpTopParent(oTreeToDelete, oParent)
                Else
                    'Remove the old array
                    oParent.maoTree = New CVotingTree() {}
                End If
            Else
                ' With no parent given, the holder is looked up. If none is found, the deleted
                ' block was the root.
                oParent = GetTopParent(oTreeList, oTreeToDelete.moBlock.UniqueID)
                If Not oParent Is Nothing Then
                    CleanUpTopParent(oTreeToDelete, oParent)
                Else
                    'Reset the root of the tree
                    If oTreeToDelete.maoTree.Length > 0 Then
                        ' Only the deleted root's first child is kept as the new root.
                        moTree = oTreeToDelete.maoTree(0)
                    Else
                        moTree.maoTree = New CVotingTree() {}
                        moTree.moBlock = Nothing
                    End If
                End If
            End If
        End If

    End Sub

    Private Function GetTopParent(ByVal colTreeList As SortedList, ByVal sBlockID As String) As CVotingTree

        Dim nCount As Integer
        Dim oParent As CVotingTree = Nothing
        Dim oParentTree As CVotingTree

        'This function walks through the complete tree
        'It returns the smallest complete binary tree.

        For Each oParentTree In colTreeList.Values
            With oParentTree
                'Loop through all the children
                'To find the child block id
                For nCount = 0 To .maoTree.Length - 1
                    ' Only direct children are compared, and the first match in the list's sorted
                    ' key order wins. Nothing means no tree holds the block as a child.
                    If .maoTree(nCount).moBlock.UniqueID = sBlockID Then
                        oParent = oParentTree
                        Exit For
                    End If
                Next nCount
            End With

            If Not oParent Is Nothing Then
                Exit For
            End If

        Next

        GetTopParent = oParent

    End Function

    Private Sub CleanUpTopParent(ByRef oTreeToDelete As CVotingTree, ByRef oParent As CVotingTree)

        Dim nChildCount As Integer
        Dim nCount As Integer
        Dim nStart As Integer

        'Loop through all the children
        'To find the child block id
        For nChildCount = 0 To oParent.maoTree.Length - 1
            If oParent.maoTree(nChildCount).moBlock.UniqueID = oTreeToDelete.moBlock.UniqueID Then
                If oParent.maoTree(nChildCount).maoTree.Length > 0 Then
                    ' A matching child that has children is replaced by its own first child, and
                    ' any further branches it held are not carried over. Example: parent [A, B, C]
                    ' where B holds [D] becomes [A, D, C].
                    oParent.maoTree(nChildCount) = oParent.maoTree(nChildCount).maoTree(0)
                Else
                    'The tree to delete has no child,
                    'so it is taken out of the parent's maoTree
                    nStart = nChildCount
                    ' A childless match is removed by shifting the rest left. Example: [A, B, C]
                    ' with B removed becomes [A, C]. A single entry leaves an empty array.
                    For nCount = nStart To oParent.maoTree.Length - 2
                        oParent.maoTree(nCount) = oParent.maoTree(nCount + 1)
                    Next nCount
                    ReDim Preserve oParent.maoTree(oParent.maoTree.Length - 2)
                    ' The loop's upper bound was fixed before the array shrank, so carrying on
                    ' would read past the new end. At most one childless match is removed per
                    ' call.
                    Return
                End If
            End If
        Next nChildCount


    End Sub

    Private Function ExistsInTree(ByVal oTree As CVotingTree, ByVal sBlockID As String, _
        ByVal bIgnoreInitial As Boolean) As Boolean

        Dim nCount As Integer
        Dim bExists As Boolean

        ' The root itself counts as a match, even when bIgnoreInitial is True.
        If oTree.moBlock.UniqueID = sBlockID Then
            'Parent can not be a child. This will check the .maoElements
            'If this part of the tree has been referenced before.
            Return True
        Else
            For nCount = 0 To oTree.maoTree.Length - 1
                If bIgnoreInitial = False Then
                    bExists = ExistsInTree(oTree.maoTree(nCount), sBlockID, False)
                Else
                    ' Only the first child of the top-level tree is skipped, because a move
                    ' overwrites slot 0 with the new child. The recursive calls pass False, so
                    ' every deeper slot is searched.
                    bIgnoreInitial = False
                End If
                If bExists = True Then Exit For
            Next nCount
            ExistsInTree = bExists

        End If
    End Function

    Private Sub InitTreeArray(ByRef oTree As CVotingTree, ByVal nElements As Integer)

        'Make sure you don't redimension the array if it already
        'has elements in it. If you do that the complete
        'reference of a newly created object is referenced to a 
        'previous object.  If an array is erased a new array with
        'the same name can be created but this array doesn't have
        'the references that was in the old array in the newly created
        'array. When an array is redim preserved it is resized but the
        'items are still the same pointers without creating a new instance
        'of the object.

        If nElements > 0 Then
            ' Arrays that already have elements are left untouched whatever nElements asks for,
            ' and a count of zero or less does nothing.
            If oTree.maoTree.Length = 0 Then
                ReDim oTree.maoTree(nElements - 1)
            End If
        End If

    End Sub


    Public Sub Terminate(ByVal oIni As CIni)

        Dim sMsg As String = String.Empty
        Try

            'If the ini is not passed in then go ahead
            'and create it and dispose of it at the end of 
            'this function. 
            Dim bCleanIni As Boolean
            ' When no ini is passed, one is opened on the profile path and disposed here. A
            ' caller's ini is left open.
            If oIni Is Nothing Then
                oIni = New CIni(msProfilePath, "Ini")
                bCleanIni = True
            End If

            If Not oIni Is Nothing AndAlso mbEditMode = True Then
                'Save grid
                CGrid.SaveGrid(oIni, tdbTimeframes)
            End If

            If bCleanIni = True Then
                oIni.Dispose()
            End If

        Catch ex As Exception When modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, sMsg)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.NewLine & ControlChars.NewLine & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.NewLine & sMsg, False)
        End Try

    End Sub

    Private Sub Initialize( _
      ByVal sStrategyPath As String, _
      ByVal sProfilePath As String, _
      ByVal sResultsPath As String, _
      ByVal oTree As CVotingTree, _
      ByVal sProfileName As String, _
      ByVal sStrategyName As String, _
      ByVal colAllTimeFrames As SortedList, _
      ByVal colEnabledTimeFrames As SortedList, _
      ByVal bAllTimeframes As Boolean, _
      ByVal sCurrentSetup As String, _
      ByVal sCurrentTemplate As String, _
      ByVal bDynOptimized As Boolean, _
      ByVal sNotes As String, _
      ByVal delAddParam As CStrategyBlockBase.DelegateAddStrategyFinderParameter _
    )

        Dim oIni As CIni

        'Create ini class
        oIni = New CIni(sProfilePath, "Ini")

        mnZoomInCount = 5
        mcolStrategies = New SortedList

        'Initialize variables.
        mdelAddParam = delAddParam
        msStrategyPath = sStrategyPath
        msProfilePath = sProfilePath
        msResultsPath = sResultsPath
        msProfileName = sProfileName
        msStrategyName = sStrategyName
        mcolAllTimeFrames = colAllTimeFrames
        mcolEnabledTimeFrames = colEnabledTimeFrames
        mbAllTimeFrames = bAllTimeframes
        mbDynamicOptimization = False
        chkDynamicOptimization.Visible = False

        'bind the tree to the drawing
        moTree = oTree

        'Make a copy of the tree for cancel purposes

        If Not oTree Is Nothing Then
            'Get a copy of the original tree
            moTreeOriginal = oTree.Clone()

            'Set the date that voting on this setup was last done
            mdSettingsDate = oTree.mdSettingsDate
        Else
            ' With no tree passed, moTree stays Nothing and mdSettingsDate keeps its earlier
            ' value.
            moTreeOriginal = New CVotingTree()
        End If

        'Initialize the drawing
        InitDrawing("")

        If mdelAddBlock Is Nothing Then
            'Initialize grid.
            InitializeTimeframes(oIni)

            'Load SetupCombo box.
            InitializeSetups(sCurrentSetup)

            'Load Chart Template combo box
            InitializeChartTemplates(sCurrentTemplate)
        End If

        oIni.Dispose()
        mbInitialized = True

        InitializeSDKMenus()

    End Sub

End Class
