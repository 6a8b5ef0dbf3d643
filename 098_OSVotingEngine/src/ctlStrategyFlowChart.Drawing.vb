' Builds and paints a strategy flow chart: each node of the voting tree becomes a ctlBlock control
' placed in pnlFlowChart, and helpers draw connectors, arrows, signal triangles, highlights and
' drag feedback around those controls. InitDrawing runs ProcessTree twice: a sizing pass that only
' measures how far left the layout reaches, then a placing pass shifted so the leftmost block
' lands inside the panel. Children sit to the left of their parent and stack downward, with a
' first child's subtree height taken from GetVerticalSize. While a block is dragged, the shared
' fields mnX/mnY (mouse) and mnOffsetX/mnOffsetY (grab offset) feed DrawReversibleRect and the
' Determine* hit tests, and ResetMove clears that drag state. The file also validates edits typed
' into the timeframes grid.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports EldeLin
Imports OSUtility
Imports OSGraphs
Imports C1.Win
Imports OSDataStoreAPI
Imports OSDataStoreAPI.modData
Imports OSDataStoreAPI.cDataStore

Partial Public Class ctlStrategyFlowChart
    Inherits ctlBase


    'Var to store delegate in


    ''' <summary>
    ''' Data validation for timeframe cell edits
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub tdbTimeFrames_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTimeframes.BeforeColUpdate
        ' Only filled by the exception filter below; the text it holds is appended to the logged
        ' stack trace.
        Dim sNATIVE_EXCEPTION As String = String.Empty

        Try

            Dim sFrom As String
            Dim oCell As C1.Win.C1TrueDBGrid.C1DisplayColumn

            oCell = e.Column
            ' The DataField names the mdtTimeFrames column the grid column is bound to, so that
            ' column's DataType decides what counts as valid text.
            sFrom = oCell.DataColumn.DataField

            'Validate both lower and upper frequencies
            If CGrid.ValidateGridData(e, Me.mdtTimeFrames.Columns(sFrom).DataType, tdbTimeframes.Columns(e.ColIndex).Text) = False Then
                ' Cancel the edit by resetting the columns text to the OldValue
                tdbTimeframes.Columns(e.ColIndex).Text = e.OldValue
            End If

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNATIVE_EXCEPTION)
            ' The catch only runs when FilterNativeException returns True; otherwise the exception
            ' keeps propagating out of the event handler.
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNATIVE_EXCEPTION, True)
        End Try

    End Sub


    ''' <summary>
    ''' Lays out the blocks of the current strategy tree in the flow chart panel
    ''' </summary>
    ''' <param name="sUniqueID">ID of the block that is shown without a description (string)</param>
    ''' <remarks></remarks>
    Private Sub InitDrawing(ByVal sUniqueID As String)
        Dim oSize As Size
        Dim nMaxX As Integer
        Dim nMaxY As Integer

        ' Every block in both layout passes shares this one size, so spacing maths can use
        ' mnCurrentBlockWidth/Height in place of each control's own size.
        oSize = New Size(mnCurrentBlockWidth, mnCurrentBlockHeight)

        ' Spacing and arrow size are capped at 25, 25 and 4 pixels so a zoomed-in layout never
        ' uses gaps larger than these limits.
        If mnSpacingY > 25 Then mnSpacingY = 25
        If mnSpacingX > 25 Then mnSpacingX = 25
        If mnArrowSize > 4 Then mnArrowSize = 4

        If mnVerticalLineOffSet > ORIG_VERT_OFFSET Then
            mnVerticalLineOffSet = ORIG_VERT_OFFSET
        End If

        If mnLineSpacingX > ORIG_LINE_SPACING_X Then
            mnLineSpacingX = ORIG_LINE_SPACING_X
        End If

        If mnLineSpacingY > ORIG_LINE_SPACING_Y Then
            mnLineSpacingY = ORIG_LINE_SPACING_Y
        End If


        ' Layout is suspended so the many Controls.Add calls made by the placing pass don't each
        ' trigger a relayout.
        pnlFlowChart.SuspendLayout()

        'figure out how large
        If moTree Is Nothing = False Then
            ' Sizing pass: bDetermineSize is True, so no controls are added; because children go
            ' left of their parent, nMaxX ends as the most negative X reached (starting from 0).
            ProcessTree(moTree, New Point(0, 0), oSize, New Point(mnCurrentBlockWidth + mnSpacingX, 0), True, nMaxX, nMaxY, sUniqueID, 0)
            'Now draw things
            ProcessTree(moTree, New Point(0 - nMaxX + ORIG_LINE_SPACING_Y, ORIG_LINE_SPACING_Y), oSize, New Point(mnCurrentBlockWidth + mnSpacingX, 0), False, 0, 0, sUniqueID, 0)
        End If

        pnlFlowChart.Refresh()
        pnlFlowChart.ResumeLayout()

    End Sub


    ''' <summary>
    ''' Recursively creates one ctlBlock per tree node at oPosition and then recurses into the
    ''' children. oPosition is a ByVal structure, so each call moves only its own copy. oConnectTo
    ''' is the vector from this block back to its parent's position, and nLevel is the child's index
    ''' among its siblings, not its depth.
    ''' </summary>
    Private Sub ProcessTree(ByVal oTree As CVotingTree, ByVal oPosition As Point, ByVal oSize As Size, ByVal oConnectTo As Point, _
                ByVal bDetermineSize As Boolean, ByRef nMaxX As Integer, ByRef nMaxY As Integer, ByVal sUniqueID As String, ByVal nLevel As Integer)

        Dim oConnect As Point
        Dim oCurrentLocation As Point = oPosition
        Dim oBlock As ctlBlock

        Dim nConnectX As Integer
        Dim nConnectY As Integer
        Dim nVerticalHeight As Integer
        Dim nCount As Integer
        Dim sText As String = ""

        ' A node without a block produces nothing, and its children are not visited.
        If oTree.moBlock Is Nothing Then
            'Do  nothing
        Else
            nMaxY = 0
            oBlock = New ctlBlock()


            sText = oTree.moBlock.Description()

            ' Only the block whose UniqueID equals sUniqueID gets empty text; an empty sUniqueID
            ' matches no block.
            If Len(sUniqueID) > 0 Then
                If oTree.moBlock.UniqueID = sUniqueID Then
                    sText = "" 'set this to empty because we don't want to use a description.
                End If
            End If

            ' A non-Nothing mdelAddBlock switches blocks to checkbox mode. With template types and
            ' auto-select on an enabled strategy, a block is checked exactly when its Name is in
            ' the template. Auto-select without a template unchecks everything. Otherwise the
            ' checkbox mirrors the block's stored BlockChecked.
            If mdelAddBlock IsNot Nothing Then
                oBlock.mbUseCheckBox = True
                If moTemplateCheckedBlockTypes IsNot Nothing Then
                    'Select the current block if it's type matches one of the template types
                    If mbAutoSelectChcked AndAlso mbStrategyEnabled Then
                        If moTemplateCheckedBlockTypes.Contains(oTree.moBlock.Name) Then
                            oBlock.Checked = True
                            oTree.moBlock.BlockChecked = True
                        Else
                            oTree.moBlock.BlockChecked = False
                        End If
                    Else
                        oBlock.Checked = oTree.moBlock.BlockChecked
                    End If
                Else
                    If mbAutoSelectChcked AndAlso mbStrategyEnabled Then
                        oBlock.Checked = False
                        oTree.moBlock.BlockChecked = False
                    Else
                        oBlock.Checked = oTree.moBlock.BlockChecked
                    End If
                End If
                oBlock.Cursor = Cursors.Hand
                ' Under auto-select the user can't change any checkbox. Otherwise a checkbox is
                ' disabled when the block's Name matches an entry in moDisabledBlockTypes,
                ' compared case-insensitively.
                If mbAutoSelectChcked Then
                    oBlock.chkType.Enabled = False
                Else
                    If moDisabledBlockTypes IsNot Nothing Then
                        For nCount = 0 To moDisabledBlockTypes.Count - 1
                            If StrComp(oTree.moBlock.Name, moDisabledBlockTypes.Item(nCount), CompareMethod.Text) = 0 Then
                                oBlock.chkType.Enabled = False
                            End If
                        Next
                    End If
                End If
            End If
            ' These block types are always disabled and unchecked in every mode, and this
            ' overrides any auto-selection applied above.
            If TypeOf oTree.moBlock Is CBlockClassicARM2R2Voting _
                OrElse TypeOf oTree.moBlock Is CBlockClassicARM2R3Voting _
                OrElse TypeOf oTree.moBlock Is CBlockNSP _
                OrElse TypeOf oTree.moBlock Is CBlockNSP33 _
                OrElse TypeOf oTree.moBlock Is CBlockNSP35 _
                OrElse TypeOf oTree.moBlock Is CBlockNSP41 _
                Then
                oBlock.chkType.Enabled = False
                oBlock.Checked = False
                oTree.moBlock.BlockChecked = False  'Disabled blocks are unchecked
            End If

            'Set its properties
            oBlock.Initialize(oTree.moBlock.UniqueID, sText, oConnectTo, nLevel, mdelAddParam Is Nothing AndAlso mbEditMode, Not oTree.moBlock.MechanicalExits Or Not oTree.moBlock.NoOptimization)
            oBlock.Size = oSize
            oBlock.Location = oPosition
            ' Which control gets the bold type font follows the same checkbox-mode test, because
            ' in checkbox mode the type is shown by chkType.
            If mdelAddBlock IsNot Nothing Then
                oBlock.chkType.Font = New Font(oBlock.Font.FontFamily, mfFontSize, FontStyle.Bold, GraphicsUnit.Point)
            Else
                oBlock.lblType.Font = New Font(oBlock.Font.FontFamily, mfFontSize, FontStyle.Bold, GraphicsUnit.Point)
            End If
            oBlock.lblDescription.Font = New Font(oBlock.Font.FontFamily, mfFontSize, FontStyle.Regular, GraphicsUnit.Point)

            ' Set it in the total size of the array
            If oPosition.X < nMaxX Then nMaxX = oPosition.X
            If oPosition.Y > nMaxY Then nMaxY = oPosition.Y


            ' Only the placing pass adds the control to the panel, wires its events and registers
            ' the block in mcolStrategies by UniqueID.
            If Not bDetermineSize Then

                'Add it to the collection of strategies
                pnlFlowChart.Controls.Add(oBlock)

                'Add Individual block handlers
                AddHandler oBlock.Click, AddressOf Me.BlockClick
                AddHandler oBlock.DoubleClick, AddressOf Me.BlockDoubleClick
                AddHandler oBlock.CheckChanged, AddressOf Me.BlockCheckedChanged
                AddHandler oBlock.MouseUp, AddressOf Me.BlockMouseUp
                AddHandler oBlock.MouseDown, AddressOf Me.BlockMouseDown
                AddHandler oBlock.MouseMove, AddressOf Me.BlockMouseMove
                AddHandler oBlock.DeleteBlock, AddressOf Me.DeleteBlock
                AddHandler oBlock.CopyBlock, AddressOf Me.BlockCopy
                AddHandler oBlock.PasteBlock, AddressOf Me.BlockPaste

                'Add to collection 
                mcolStrategies.Add(oTree.moBlock.UniqueID, oTree.moBlock)

            End If

            ' Moves the local copy one block width plus mnSpacingX to the left; all children start
            ' from this column.
            oPosition.Offset(-(oBlock.Size.Width + mnSpacingX), 0) 'Were the new starting point for the last node

            With oTree
                For nCount = 0 To .maoTree.Length - 1
                    ' Each later sibling's connector is pushed right by mnLineSpacingX and down by
                    ' mnLineSpacingY, so lines to the same parent don't overlap. The vertical push
                    ' is 0 and mnLineSpacingY for the first two siblings and mnVerticalLineOffSet
                    ' for every later one.
                    nConnectX = nCount * mnLineSpacingX
                    nVerticalHeight = CInt(IIf(nCount < 2, nCount * mnLineSpacingY, mnVerticalLineOffSet))

                    ' oConnect is the parent's position minus the child's position plus those
                    ' pushes. Example: parent at (500,10), width 100, spacing 25: child 0 at
                    ' (375,10) gets (125,0).
                    oConnect = New Point(oCurrentLocation.X - oPosition.X + nConnectX, oCurrentLocation.Y - oPosition.Y + nVerticalHeight)
                    ' nConnectY is never reset in the loop and accumulates across iterations, but
                    ' only its value after the first child (that child's subtree height) is used,
                    ' in the nCount = 0 offset below.
                    GetVerticalSize(.maoTree(nCount), nConnectY)
                    ProcessTree(.maoTree(nCount), oPosition, oSize, oConnect, bDetermineSize, nMaxX, nMaxY, sUniqueID, nCount)
                    ' After the first child the next sibling also drops past the first child's
                    ' subtree height. Later siblings drop by only one block height plus
                    ' mnSpacingY.
                    If nCount = 0 Then
                        oPosition.Offset(0, oBlock.Size.Height + mnSpacingY + nConnectY)    'Were the new starting point for the last node
                    Else
                        oPosition.Offset(0, oBlock.Size.Height + mnSpacingY)    'Were the new starting point for the last node
                    End If
                Next
            End With

            ' The sizing pass only measures, so its block and fonts are released here.
            If bDetermineSize Then
                ' The measuring block was never added to the panel, so the sizing pass disposes it
                ' along with the three fonts created for it.
                oBlock.Dispose()
                If mdelAddBlock IsNot Nothing Then
                    oBlock.chkType.Font.Dispose()
                Else
                    oBlock.lblType.Font.Dispose()
                End If
                oBlock.lblDescription.Font.Dispose()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds to nSize, which the caller must initialise, one block height plus mnSpacingX for every
    ''' child beyond the first at every depth. Example: a node with three leaf children adds 2 ×
    ''' (height + mnSpacingX).
    ''' </summary>
    Private Sub GetVerticalSize(ByVal oTree As CVotingTree, ByRef nSize As Integer)
        Dim nCount As Integer
        With oTree
            For nCount = 0 To .maoTree.Length - 1
                GetVerticalSize(.maoTree(nCount), nSize)
                If nCount > 0 Then
                    nSize += mnCurrentBlockHeight + mnSpacingX
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Draws or erases a block-sized XOR outline at the drag position (mouse minus grab offset) in
    ''' screen coordinates. A second call with the same fields restores the screen, which is why
    ''' ResetMove calls it while mbDrawRect is set.
    ''' </summary>
    Private Sub DrawReversibleRect()

        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)
        Dim P1 As Point = pnlFlowChart.PointToScreen(New Point(mnX - mnOffsetX, mnY - mnOffsetY))
        Dim P2 As Point = pnlFlowChart.PointToScreen(New Point(mnX - mnOffsetX + mnCurrentBlockWidth, mnY - mnOffsetY))
        Dim P3 As Point = pnlFlowChart.PointToScreen(New Point(mnX - mnOffsetX, mnY - mnOffsetY + mnCurrentBlockHeight))
        Dim P4 As Point = pnlFlowChart.PointToScreen(New Point(mnX - mnOffsetX + mnCurrentBlockWidth, mnY - mnOffsetY + mnCurrentBlockHeight))

        ControlPaint.DrawReversibleLine(P1, P2, Color.Black)
        ControlPaint.DrawReversibleLine(P1, P3, Color.Black)
        ControlPaint.DrawReversibleLine(P3, P4, Color.Black)
        ControlPaint.DrawReversibleLine(P2, P4, Color.Black)

        ' Dropping is allowed only while the outline's centre lies within the panel bounds;
        ' otherwise goMouse reports no drop support and the drag cursor isn't set.
        If mnX - mnOffsetX + nRectWidth >= pnlFlowChart.Left + pnlFlowChart.Width _
            Or mnX - mnOffsetX + nRectWidth <= pnlFlowChart.Left _
            Or mnY - mnOffsetY + nRectHeight >= pnlFlowChart.Bottom _
            Or mnY - mnOffsetY + nRectHeight <= pnlFlowChart.Top Then
            goMouse.DropSupported = False
        Else
            goMouse.DropSupported = True
            Cursor.Current = moDragCursor
        End If
    End Sub

    ''' <summary>
    ''' Redraw the block
    ''' </summary>
    ''' <param name="sBlockID"></param>
    ''' <remarks></remarks>
    Private Sub HighlightBlock(ByVal sBlockID As String)

        ' Draws a 2-pixel black frame one pixel outside the control whose Name equals sBlockID. It
        ' paints straight onto the panel through CreateGraphics, so the next repaint of the panel
        ' removes it.
        Dim ctl As Control
        Dim oPen As Pen
        Dim rect As New Rectangle
        Dim oDrag As Graphics
        Dim oSize As System.Drawing.Size
        Dim oLocation As System.Drawing.Point

        For Each ctl In pnlFlowChart.Controls
            If ctl.Name = sBlockID Then
                oDrag = pnlFlowChart.CreateGraphics
                oPen = New Pen(Color.Black, 2)

                ' The frame uses the shared block size plus 2, not the control's own size.
                oSize = New Size(mnCurrentBlockWidth + 2, mnCurrentBlockHeight + 2)
                oLocation = New Point(ctl.Location.X - 1, ctl.Location.Y - 1)


                pnlFlowChart.SuspendLayout()
                rect = New Rectangle(oLocation, oSize)
                oDrag.DrawRectangle(oPen, rect)
                pnlFlowChart.ResumeLayout()

                oPen.Dispose()
                oDrag.Dispose()
                Exit For
            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws the line from the block's right-edge midpoint towards its parent. A non-zero
    ''' ConnectOffsetY gives an elbow: across to nPosX1, down or up to nPosY, then across to nPosX2
    ''' only for the first two siblings (Level &lt; 2). With a zero offset it draws one straight
    ''' line to (nPosX2, nPosY).
    ''' </summary>
    Private Sub DrawConnectingLine(ByVal oBlock As ctlBlock, ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal nPosX1 As Integer, ByVal nPosX2 As Integer, ByVal nPosY As Integer)
        With oBlock
            If .ConnectOffsetY Then
                oGraphics.DrawLine(oPen, .Left + .Width, .Top + .Height \ 2, nPosX1, .Top + .Height \ 2)
                oGraphics.DrawLine(oPen, nPosX1, .Top + .Height \ 2, nPosX1, nPosY)
                If .Level < 2 Then
                    oGraphics.DrawLine(oPen, nPosX1, nPosY, nPosX2, nPosY)
                End If
            Else
                oGraphics.DrawLine(oPen, .Left + .Width, .Top + .Height \ 2, nPosX2, nPosY)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Filled triangle at the line's end. For the first two siblings it points right with its tip
    ''' on (nPosX2, nPosY). For later siblings it sits on the vertical run at nPosX1; with
    ''' mnArrowSize 4 the points are (x, y-4), (x-4, y) and (x+4, y).
    ''' </summary>
    Private Sub DrawArrow(ByVal oBlock As ctlBlock, ByVal oGraphics As Graphics, ByVal oPen As Pen, ByVal nPosX1 As Integer, ByVal nPosX2 As Integer, ByVal nPosY As Integer)


        Dim oPoints(2) As Point

        If oBlock.Level < 2 Then
            oPoints(0) = New Point(nPosX2, nPosY)
            oPoints(1) = New Point(nPosX2 - mnArrowSize, nPosY - mnArrowSize)
            oPoints(2) = New Point(nPosX2 - mnArrowSize, nPosY + mnArrowSize)
        Else
            oPoints(0) = New Point(nPosX1, nPosY - mnArrowSize)
            oPoints(1) = New Point(nPosX1 - mnArrowSize, nPosY)
            oPoints(2) = New Point(nPosX1 + mnArrowSize, nPosY)
        End If

        oGraphics.DrawPolygon(oPen, oPoints)
        Using oBrush As New SolidBrush(Color.Black)
            oGraphics.FillPolygon(oBrush, oPoints)
        End Using


    End Sub

    Private Sub DrawSignalForBlock(ByVal oBlock As ctlBlock, ByVal oGraphics As Graphics)
        Dim nOffset As Integer = 2
        Dim oSolidBrush As New SolidBrush(Color.Black)
        Dim oTriangleArr() As PointF

        ' Simplifies to mnZoomInCount + 5, so the triangle grows one pixel per zoom step: 5 at
        ' zoom 0, 8 at zoom 3.
        Dim nHeight As Integer = (mnZoomInCount * 2) + (5 - mnZoomInCount)
        ReDim oTriangleArr(2)
        With oBlock
            'XPoints
            oTriangleArr(0).X = .Left + .Width + nOffset
            ' CInt rounds halves to even, so the apex sits 2 pixels in for height 5 (2.5) but 4
            ' for height 7 (3.5).
            oTriangleArr(1).X = .Left + .Width + nOffset + CInt(nHeight / 2)
            oTriangleArr(2).X = .Left + .Width + nOffset + nHeight

            'Green UpArrow
            If .FirstSignal = enuSignals.enuSignalsLong Or .SecondSignal = enuSignals.enuSignalsExit Then
                'YPoints
                oTriangleArr(0).Y = .Top + .Height \ 2 - nOffset
                ' Both triangles share the same X points, 2 pixels right of the block. The green
                ' one points up above the midline and the red one points down below it, so a block
                ' matching both tests shows both.
                oTriangleArr(1).Y = .Top + .Height \ 2 - nOffset - nHeight
                oTriangleArr(2).Y = .Top + .Height \ 2 - nOffset

                oSolidBrush.Color = Color.Green
                oGraphics.FillPolygon(oSolidBrush, oTriangleArr)

            End If
            'Red downArrow

            If .FirstSignal = enuSignals.enuSignalsShort Or .SecondSignal = enuSignals.enuSignalsShort Then
                'YPoints
                oTriangleArr(0).Y = .Top + .Height \ 2 + nOffset
                oTriangleArr(1).Y = .Top + .Height \ 2 + nOffset + nHeight
                oTriangleArr(2).Y = .Top + .Height \ 2 + nOffset

                oSolidBrush.Color = Color.Red
                oGraphics.FillPolygon(oSolidBrush, oTriangleArr)

            End If
        End With
        oSolidBrush.Dispose()


    End Sub

    ''' <summary>
    ''' Draws the drop preview on the right of a block while a dragged block is being connected as a
    ''' child. The pen is ByRef: it is disposed and replaced with a 2-pixel pen, so the caller's
    ''' variable then holds the new pen and the caller must dispose that one.
    ''' </summary>
    Private Sub DrawChildBlockConnection(ByRef oBlock As ctlBlock, ByRef oGraphics As Graphics, ByRef oPen As Pen)

        If ValidChildConnection() Then

            With oBlock
                oPen.Dispose()
                oPen = New Pen(Color.Black, 2)
                ' With a last parent recorded, or when this block is the tree root, the preview
                ' spans the whole gap to the next column. Otherwise it spans half the gap and adds
                ' a short rise of mnSpacingY \ 2. Both draw a square marker ORIG_LINE_SPACING_Y
                ' wide that starts 5 pixels left of and above the gap's midpoint.
                If VB.Len(msLastParentBlockID) > 0 Or moTree.moBlock.UniqueID = oBlock.Name Then
                    'This is a brand new child connection. Must draw a line and a rectangle.
                    DrawLineAndRectangle(oGraphics, oPen,
                                     .Left + .Width,
                                     .Top + .Height \ 2,
                                     .Left + .Width + mnSpacingX,
                                     .Top + .Height \ 2,
                                     .Left + .Width + mnSpacingX \ 2 - 5,
                                     .Top + .Height \ 2 - 5,
                                     ORIG_LINE_SPACING_Y,
                                     ORIG_LINE_SPACING_Y)
                Else
                    DrawLineAndRectangle(oGraphics, oPen,
                                     .Left + .Width,
                                     .Top + .Height \ 2,
                                     .Left + .Width + mnSpacingX \ 2,
                                     .Top + .Height \ 2,
                                     .Left + .Width + mnSpacingX \ 2 - 5,
                                     .Top + .Height \ 2 - 5,
                                     ORIG_LINE_SPACING_Y,
                                     ORIG_LINE_SPACING_Y)
                    oGraphics.DrawLine(oPen, .Left + .Width + mnSpacingX \ 2,
                                           .Top + .Height \ 2,
                                           .Left + .Width + mnSpacingX \ 2,
                                           .Top + .Height \ 2 - mnSpacingY \ 2)

                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Draws the drop preview on a block when the dragged block would become its parent connection.
    ''' It draws only when no last child is recorded and ValidParentConnection passes, and it
    ''' replaces the ByRef pen the same way DrawChildBlockConnection does.
    ''' </summary>
    Private Sub DrawParentBlockConnection(ByRef oBlock As ctlBlock, ByRef oGraphics As Graphics, ByRef oPen As Pen)
        Dim nNumConnections As Integer
        Dim nLineX1 As Integer
        Dim nLineX2 As Integer
        Dim nLineY1 As Integer
        Dim nLineY2 As Integer
        With oBlock

            If VB.Len(msLastChildBlockID) = 0 Then
                If ValidParentConnection() Then
                    oPen.Dispose()
                    oPen = New Pen(Color.Black, 2)
                    If DetermineVerticalParent() = .Name Then 'Only draw the horizontal part if self is parent vertical

                        ' GetNumConnections returns child count minus one, so a block with zero or
                        ' one child takes the short-stub branch, and 0 also comes back when there
                        ' is no tree.
                        nNumConnections = GetNumConnections(.Name)
                        If nNumConnections < 1 Then
                            nLineX1 = .Left
                            nLineX2 = .Left - mnSpacingX \ 2
                            nLineY1 = .Bottom - mnSpacingY + mnLineSpacingY \ 2
                            nLineY2 = .Bottom + mnSpacingY
                        Else
                            nLineX1 = .Left
                            nLineX2 = .Left
                            nLineY1 = .Bottom
                            nLineY2 = .Bottom + mnSpacingY
                        End If


                        If nNumConnections > 0 Then
                            ' Each extra connection shifts the marker right by mnLineSpacingY - 2,
                            ' plus 2. Example: 3 children (2 connections) and mnLineSpacingY 10
                            ' shift X by 10 and both Y values by 8.
                            nLineX1 += ((nNumConnections - 1) * (mnLineSpacingY - 2)) + 2  'We need to take into account the last node
                            nLineX2 += ((nNumConnections - 1) * (mnLineSpacingY - 2)) + 2
                            nLineY1 += ((nNumConnections - 1) * (mnLineSpacingY - 2))
                            nLineY2 += ((nNumConnections - 1) * (mnLineSpacingY - 2))
                        End If


                        ' In the branch with connections Y1 always ends at the block's bottom edge
                        ' after this clamp, because it started there and was only pushed down.
                        If nLineY1 > .Bottom Then
                            nLineY1 = .Bottom
                        End If

                        If nNumConnections < 1 Then
                            oGraphics.DrawLine(oPen, nLineX1, nLineY1, nLineX2, nLineY1)
                        End If


                        DrawLineAndRectangle(oGraphics, oPen, nLineX2, nLineY1, nLineX2, nLineY2, nLineX2 - 5, nLineY2, ORIG_LINE_SPACING_Y, ORIG_LINE_SPACING_Y)
                    Else
                        'Draw just the Horizontal Line. We are not connecting to the vertical parent, so we want to start from .Top + .Height \ 2
                        DrawLineAndRectangle(oGraphics, oPen,
                                     .Left,
                                     .Top + .Height \ 2,
                                     .Left - mnSpacingX \ 2 + 5,
                                     .Top + .Height \ 2,
                                     .Left - mnSpacingX \ 2 - 5,
                                     .Top + .Height \ 2 - 5,
                                     ORIG_LINE_SPACING_Y,
                                     ORIG_LINE_SPACING_Y)
                    End If

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Draws a line and then the rectangle outline with the same pen. Neither ByRef argument is
    ''' reassigned here.
    ''' </summary>
    Private Sub DrawLineAndRectangle(ByRef oGraphics As Graphics, ByRef oPen As Pen, ByVal nLineX1 As Integer, ByVal nLineY1 As Integer, ByVal nLineX2 As Integer, ByVal nLineY2 As Integer, _
                                     ByVal nRectX As Integer, ByVal nRectY As Integer, ByVal nRectWidth As Integer, ByVal nRectHeight As Integer)

        oGraphics.DrawLine(oPen, nLineX1, nLineY1, nLineX2, nLineY2)
        oGraphics.DrawRectangle(oPen, New Rectangle(nRectX, nRectY, nRectWidth, nRectHeight))

    End Sub

    ''' <summary>
    ''' Returns True when no block is being dragged (msBlockID empty). Returns False when the
    ''' dragged block is the recorded last child or last parent, compared case-insensitively, or
    ''' when it has more than one child and ExistsInTree finds the last child under it.
    ''' </summary>
    Private Function ValidChildConnection() As Boolean
        Dim oVoteBlock As CVotingTree

        If VB.Len(msBlockID) > 0 Then
            'They are trying to connect to the same block
            If VB.StrComp(msBlockID, msLastChildBlockID, CompareMethod.Text) = 0 _
            Or VB.StrComp(msBlockID, msLastParentBlockID, CompareMethod.Text) = 0 Then
                Return False
            Else
                ' Looks up the dragged block's tree node by ID in the whole tree's collection, so
                ' msBlockID is expected to be a key of that collection.
                oVoteBlock = moTree.GetTreeCollection.Item(msBlockID)
                With oVoteBlock
                    If .maoTree.Length > 1 Then
                        'Check to see if the child is being connected to one of its sibilings
                        If ExistsInTree(oVoteBlock, msLastChildBlockID, True) = True Then
                            Return False
                        End If
                    End If
                End With
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Same rules as ValidChildConnection but checks only the last parent, and compares with =
    ''' instead of the case-insensitive StrComp.
    ''' </summary>
    Private Function ValidParentConnection() As Boolean
        Dim oVoteBlock As CVotingTree

        If VB.Len(msBlockID) > 0 Then
            'They are trying to connect to the same block
            If msBlockID = msLastParentBlockID Then
                Return False
            Else
                oVoteBlock = moTree.GetTreeCollection.Item(msBlockID)
                With oVoteBlock
                    If .maoTree.Length > 1 Then
                        'Check to see if the child is being connected to one of its sibilings
                        If ExistsInTree(oVoteBlock, msLastParentBlockID, True) = True Then
                            Return False
                        End If
                    End If
                End With
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Computes the connector end points used by DrawConnectingLine and DrawArrow. The intermediate
    ''' values are Single and, with Option Strict Off, round to even when stored in the Integer
    ''' ByRef outputs. Example: Width 100, ConnectOffsetX 125 and right edge 400 give 400 + 12.5 =
    ''' 412.5, so nPosX1 is 412.
    ''' </summary>
    Private Sub SetOffsets(ByVal oBlock As ctlBlock, ByRef nPosX1 As Integer, ByRef nPosX2 As Integer, ByRef nPosY As Integer)
        Dim nConnectOffsetX As Single
        Dim nConnectOffsetY As Single

        nConnectOffsetX = oBlock.ConnectOffsetX - oBlock.Width
        nConnectOffsetY = oBlock.ConnectOffsetY
        With oBlock
            'Horizontal position for line x1 and x2 will always be the same
            nPosX1 = .Left + .Width + nConnectOffsetX / 2
            ' The first two siblings end one mnSpacingX past the block's right edge; later
            ' siblings end at the full connect offset.
            If .Level < 2 Then
                nPosX2 = .Left + .Width + mnSpacingX
            Else
                nPosX2 = .Left + .Width + nConnectOffsetX
            End If

            'Vertical position will always be the same
            nPosY = .Top + .Height \ 2 + nConnectOffsetY

        End With
    End Sub

    ''' <summary>
    ''' Result is the node's child count minus one, so a single child gives 0 and an empty child
    ''' array gives -1. It stays 0 when there is no tree or the lookup returns Nothing.
    ''' </summary>
    Private Function GetNumConnections(ByVal sUniqueID As String) As Integer
        Dim oVoteBlock As CVotingTree
        If moTree Is Nothing Then
            GetNumConnections = 0
        Else
            oVoteBlock = moTree.GetTreeCollection.Item(sUniqueID)
            If oVoteBlock IsNot Nothing Then
                GetNumConnections = oVoteBlock.maoTree.Length - 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Ends any drag: erases the outline if one is showing, then clears every recorded block ID,
    ''' the grab offset and both mouse-drag flags.
    ''' </summary>
    Private Sub ResetMove()

        ' Erasing must happen before mbDrawRect is cleared, or the XOR outline would be left on
        ' screen.
        If mbDrawRect = True Then
            DrawReversibleRect()
        End If

        msAddProgID = ""
        msStartChildBlockID = ""
        msStartParentBlockID = ""
        msLastParentBlockID = ""
        msLastChildBlockID = ""

        mnOffsetX = 0
        mnOffsetY = 0

        goMouse.Dragging = False
        goMouse.Reset()

        mbDrawRect = False
        mbDragging = False

    End Sub

    ''' <summary>
    ''' Finds the blocks around the drop point when a connection starts, scanning panel controls in
    ''' order so the last match wins. Horizontal tests use raw mnX while vertical tests subtract
    ''' mnOffsetY. Both IDs come back empty when nothing matches.
    ''' </summary>
    Private Sub DetermineInitialChildParentBlocks(ByRef sChildBlockID As String, ByRef sParentBlockID As String)
        Dim ctl As Control
        Dim nCount As Integer
        Dim nLeftVerticalBlock As Integer
        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)

        sChildBlockID = ""
        sParentBlockID = ""


        For nCount = 0 To pnlFlowChart.Controls.Count - 1
            ctl = pnlFlowChart.Controls.Item(nCount)

            If TypeOf ctl Is ctlBlock Then

                'Determine parent on initial connection
                If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                    And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                    And ctl.Left + nRectWidth > mnX Then
                    nLeftVerticalBlock = ctl.Left
                    sParentBlockID = ctl.Name
                End If

                'Determine child on initial connection
                If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                    And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                    And ctl.Left + ctl.Width + mnSpacingX >= mnX - nRectWidth _
                    And ctl.Left + ctl.Width < nLeftVerticalBlock Then
                    sChildBlockID = ctl.Name
                End If

            End If

        Next

    End Sub

    Private Sub DetermineCurrentChildParentBlocks(ByRef sChildBlockID As String, ByRef sParentBlockID As String)
        Dim ctl As Control
        Dim nCount As Integer
        Dim nLeftVerticalBlock As Integer
        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)

        sChildBlockID = ""
        sParentBlockID = ""

        ' Returns both IDs empty when the outline's centre lies outside the panel bounds.
        If mnX - mnOffsetX + nRectWidth <= pnlFlowChart.Left _
            Or mnX - mnOffsetX + nRectWidth >= pnlFlowChart.Left + pnlFlowChart.Width _
            Or mnY - mnOffsetY + nRectHeight >= pnlFlowChart.Bottom _
            Or mnY - mnOffsetY + nRectHeight <= pnlFlowChart.Top Then
            Exit Sub
        End If

        For nCount = 0 To pnlFlowChart.Controls.Count - 1
            ctl = pnlFlowChart.Controls.Item(nCount)

            If TypeOf ctl Is ctlBlock Then

                'Find T2... which is the left most block
                If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                    And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                    And ctl.Left + nRectWidth >= mnX - mnOffsetX + nRectWidth _
                    And ctl.Left - (mnSpacingX + nRectWidth) <= mnX - mnOffsetX + nRectWidth Then
                    nLeftVerticalBlock = ctl.Left
                    sParentBlockID = ctl.Name
                End If

                ' Child match: the centre X is at most mnSpacingX plus half a block right of the
                ' block's right edge, and the block ends left of the parent found so far.
                If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                    And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                    And ctl.Left + ctl.Width + (mnSpacingX + nRectWidth) >= mnX - mnOffsetX + nRectWidth _
                    And ctl.Left + ctl.Width < nLeftVerticalBlock Then
                    sChildBlockID = ctl.Name
                End If

            End If

        Next

    End Sub


    ''' <summary>
    ''' Returns the block in the outline's vertical band that lies to its right, where its left edge
    ''' minus mnSpacingY \ 2 exceeds the outline's centre X. Returns "" once the centre is left of
    ''' the panel's left edge.
    ''' </summary>
    Private Function DetermineFirstHorizontalParent() As String
        Dim ctl As Control
        Dim nCount As Integer
        Dim nLeftVerticalBlock As Integer
        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)
        Dim nLeftParent As Integer
        Dim nRightParent As Integer
        Dim sRighParent As String = ""
        Dim sLeftParent As String = ""

        If mnX - mnOffsetX + nRectWidth <= pnlFlowChart.Left Then
            Return ""
        Else

            For nCount = 0 To pnlFlowChart.Controls.Count - 1
                ctl = pnlFlowChart.Controls.Item(nCount)

                If TypeOf ctl Is ctlBlock Then

                    If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                        And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                        And ctl.Left - mnSpacingY \ 2 > mnX - mnOffsetX + nRectWidth Then
                        ' The first match fixes nLeftVerticalBlock and it is never lowered. Later
                        ' matches at or left of that edge replace sLeftParent. A first match at X
                        ' 0 leaves the 0 sentinel in place, so the next match resets it.
                        If nLeftVerticalBlock = 0 Then
                            nLeftVerticalBlock = ctl.Left
                        End If
                        If ctl.Left <= nLeftVerticalBlock Then
                            sLeftParent = ctl.Name
                        End If
                    End If

                End If

            Next

            If VB.Len(sLeftParent) > 0 Then
                Dim sLeftVerticalParent As String = GetLeftVerticalParent(nLeftParent)
                sRighParent = GetRightVerticalParent(nRightParent)


                ' When either vertical parent exists, the result is dropped once the outline's
                ' left X is at least mnSpacingX left of the first matched block's left edge.
                If VB.Len(sLeftVerticalParent) > 0 Or VB.Len(sRighParent) > 0 Then
                    If mnX - mnOffsetX <= nLeftVerticalBlock - mnSpacingX Then
                        sLeftParent = ""
                    End If
                End If
            End If

            Return sLeftParent

        End If
    End Function


    ''' <summary>
    ''' Scans blocks in the outline's vertical band for ever-larger right edges, and keeps the
    ''' latest one whose right edge minus half a block lies left of the outline's centre. Returns ""
    ''' once the centre passes the panel's right edge.
    ''' </summary>
    Private Function DetermineFinalHorizontalParent() As String
        Dim ctl As Control
        Dim nCount As Integer
        Dim nLeftVerticalBlock As Integer
        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)
        Dim nRightVerticalBlock As Integer
        Dim nLeftParent As Integer
        Dim nRightParent As Integer
        Dim sRighParent As String = ""
        Dim sRightVerticalParent As String = ""

        If mnX - mnOffsetX + nRectWidth >= pnlFlowChart.Left + pnlFlowChart.Width Then
            Return ""
        Else

            For nCount = 0 To pnlFlowChart.Controls.Count - 1
                ctl = pnlFlowChart.Controls.Item(nCount)

                If TypeOf ctl Is ctlBlock Then

                    'Find T1.. which will be the right most block
                    If mnY - mnOffsetY + nRectHeight <= ctl.Bottom + mnSpacingY \ 2 _
                        And mnY - mnOffsetY + nRectHeight >= ctl.Top - mnSpacingY \ 2 _
                        And ctl.Left + ctl.Width > nRightVerticalBlock Then
                        nRightVerticalBlock = ctl.Left + ctl.Width
                        ' nRightVerticalBlock grows with every block in the band, even when that
                        ' block is not taken as the parent, so a later block must reach further
                        ' right to be considered.
                        If nRightVerticalBlock - nRectWidth < mnX - mnOffsetX + nRectWidth Then
                            sRighParent = ctl.Name
                            nLeftVerticalBlock = ctl.Left + ctl.Width
                        End If
                    End If

                End If

            Next

            If VB.Len(sRighParent) > 0 Then
                Dim sLeftVerticalParent As String = GetLeftVerticalParent(nLeftParent)
                sRightVerticalParent = GetRightVerticalParent(nRightParent)


                ' When either vertical parent exists, the result is dropped once the outline's
                ' left X is at least mnSpacingX right of the chosen block's right edge.
                If VB.Len(sLeftVerticalParent) > 0 Or VB.Len(sRightVerticalParent) > 0 Then
                    If mnX - mnOffsetX >= nLeftVerticalBlock + mnSpacingX Then
                        sRighParent = ""
                    End If
                End If
            End If

            Return sRighParent

        End If
    End Function

    ''' <summary>
    ''' Picks the vertical parent for the dragged outline from GetLeftVerticalParent and
    ''' GetRightVerticalParent, which also return edge positions through ByRef. Returns "" when the
    ''' outline's centre is outside the panel.
    ''' </summary>
    Private Function DetermineVerticalParent() As String

        Dim ctl As Control
        Dim nCount As Integer
        Dim nLeftVerticalBlock As Integer
        Dim nRectHeight As Integer = (mnCurrentBlockHeight \ 2)
        Dim nRectWidth As Integer = (mnCurrentBlockWidth \ 2)
        Dim nRightVerticalBlock As Integer
        Dim sRighParent As String = ""
        Dim sLeftParent As String = ""

        If mnX - mnOffsetX + nRectWidth >= pnlFlowChart.Left + pnlFlowChart.Width _
            Or mnX - mnOffsetX + nRectWidth <= pnlFlowChart.Left _
            Or mnY - mnOffsetY + nRectHeight >= pnlFlowChart.Bottom _
            Or mnY - mnOffsetY + nRectHeight <= pnlFlowChart.Top Then
            Return ""
        Else

            sLeftParent = GetLeftVerticalParent(nLeftVerticalBlock)
            sRighParent = GetRightVerticalParent(nRightVerticalBlock)

            ' Equal names, including both empty, are returned as they are. If only one side is
            ' found, that side wins.
            If sLeftParent = sRighParent Then
                DetermineVerticalParent = sLeftParent
            Else
                If VB.Len(sLeftParent) > 0 And VB.Len(sRighParent) = 0 Then
                    DetermineVerticalParent = sLeftParent
                    Exit Function
                End If
                If VB.Len(sLeftParent) = 0 And VB.Len(sRighParent) > 0 Then
                    DetermineVerticalParent = sRighParent
                    Exit Function
                End If

                ' With two different candidates the one closer to the outline's centre X wins, and
                ' ties go right. Example: centre 300, left position 250 and right position 380
                ' give 50 < 80, so the left candidate is returned.
                If mnX - mnOffsetX + nRectWidth - nLeftVerticalBlock < nRightVerticalBlock - (mnX - mnOffsetX + nRectWidth) Then
                    DetermineVerticalParent = sLeftParent
                Else
                    DetermineVerticalParent = sRighParent
                End If

            End If

        End If

    End Function

End Class
