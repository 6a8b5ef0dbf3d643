' Stands in for the ComponentOne True DBGrid for WinForms: the grid members the suite calls, built on
' the WinForms DataGridView. Splits are one split over the whole grid; there are no group rows.

Namespace C1.Win.C1TrueDBGrid.BaseGrid

    ''' <summary>
    ''' Base of the grid; designer files cast to it to set these members.
    ''' </summary>
    Public Class Frame
        Inherits DataGridView

        Private mbAllowSort As Boolean = True

        ''' <summary>
        ''' Kept but never read, so the DataGridView keeps its usual look whatever the value. The
        ''' real grid changes how its cells and headings are drawn for each mode.
        ''' </summary>
        Public Property FlatStyle As FlatModeEnum = FlatModeEnum.Standard
        Public ReadOnly Property Images As New List(Of Image)
        Private msPropBag As String

        ''' <summary>Layout saved by the designer: the stand-in builds the columns it defines (DataCols) from it.</summary>
        Public Property PropBag As String
            Get
                Return msPropBag
            End Get
            Set(value As String)
                msPropBag = value
                LoadLayout(value)
            End Set
        End Property

        Protected Overridable Sub LoadLayout(sPropBag As String)
        End Sub

        Public Property AllowSort As Boolean
            Get
                Return mbAllowSort
            End Get
            Set(value As Boolean)
                mbAllowSort = value
                For Each oCol As DataGridViewColumn In MyBase.Columns
                    oCol.SortMode = SortModeFor(oCol)
                Next
            End Set
        End Property

        Private Function SortModeFor(oCol As DataGridViewColumn) As DataGridViewColumnSortMode
            Return If(mbAllowSort AndAlso Not TypeOf oCol Is DataGridViewCheckBoxColumn, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
        End Function

        Protected Overrides Sub OnColumnAdded(e As DataGridViewColumnEventArgs)
            MyBase.OnColumnAdded(e)
            e.Column.SortMode = SortModeFor(e.Column)
        End Sub
    End Class

End Namespace

Namespace C1.Win.C1TrueDBGrid

    Public Enum RowTypeEnum
        DataRow
    End Enum

    Public Enum SortDirEnum
        None
        Ascending
        Descending
    End Enum

    Public Enum MarqueeEnum
        DottedCellBorder
        HighlightRow
        NoMarquee
        DashedCellBorder
    End Enum

    Public Enum RowSizingEnum
        None
    End Enum

    Public Enum FlatModeEnum
        Standard
        Flat
        Off
    End Enum

    Public Enum MultiSelectEnum
        None
        Simple
    End Enum

    Public Enum DirectionAfterEnterEnum
        MoveDown
    End Enum

    Public Enum AlignHorzEnum
        General
        Center
    End Enum

    Public Enum BorderTypeEnum
        None
        Flat
    End Enum

    Public Enum LineStyleEnum
        None
        [Single]
    End Enum

    Public Delegate Sub BeforeColUpdateEventHandler(sender As Object, e As BeforeColUpdateEventArgs)
    Public Delegate Sub ColEventHandler(sender As Object, e As ColEventArgs)
    Public Delegate Sub FetchRowStyleEventHandler(sender As Object, e As FetchRowStyleEventArgs)
    Public Delegate Sub FetchCellStyleEventHandler(sender As Object, e As FetchCellStyleEventArgs)
    Public Delegate Sub OwnerDrawCellEventHandler(sender As Object, e As OwnerDrawCellEventArgs)
    Public Delegate Sub FilterEventHandler(sender As Object, e As FilterEventArgs)

    Public Class C1TrueDBGrid
        Inherits BaseGrid.Frame

        Private ReadOnly mdictColumns As New Dictionary(Of DataGridViewColumn, C1DataColumn)
        Private meMarquee As MarqueeEnum = MarqueeEnum.DottedCellBorder
        Private mbExtendRight As Boolean
        Private mbColDirty As Boolean
        Private mbColCancelled As Boolean
        Private moOldValue As Object
        Private mbLayout As Boolean
        Private moManager As CurrencyManager
        Private moChildGrid As C1TrueDBGrid
        Private moParentGrid As C1TrueDBGrid

        Public Event BeforeColUpdate As BeforeColUpdateEventHandler
        Public Event AfterColUpdate As ColEventHandler
        Public Event AfterColEdit As ColEventHandler
        Public Event HeadClick As ColEventHandler
        Public Event Change As EventHandler
        Public Event AfterUpdate As EventHandler
        Public Event FetchRowStyle As FetchRowStyleEventHandler
        Public Event FetchCellStyle As FetchCellStyleEventHandler
        Public Event OwnerDrawCell As OwnerDrawCellEventHandler
        Public Event AfterSort As FilterEventHandler

        Public Sub New()
            AllowUserToAddRows = False
            AllowUserToDeleteRows = False
            AllowUserToResizeRows = False
            MyBase.MultiSelect = False
            SelectionMode = DataGridViewSelectionMode.CellSelect
            Columns = New C1DataColumnCollection(Me)
            Splits = New SplitCollection(Me)
            SelectedRows = New SelectedRowCollection(Me)
            HeadingStyle = New Style(ColumnHeadersDefaultCellStyle, Me)
            SelectedStyle = New Style(New DataGridViewCellStyle With {.BackColor = SystemColors.Highlight, .ForeColor = SystemColors.HighlightText})
            EvenRowStyle = New Style(New DataGridViewCellStyle)
            OddRowStyle = New Style(New DataGridViewCellStyle)
            RowDivider = New GridLines(Me)
            Border = New FrameBorder(Me)
        End Sub

        Public Shadows ReadOnly Property Columns As C1DataColumnCollection
        Public ReadOnly Property Splits As SplitCollection
        ''' <summary>Row indexes picked by the program (or its selection helper), painted in SelectedStyle.</summary>
        Public Shadows ReadOnly Property SelectedRows As SelectedRowCollection
        Public ReadOnly Property HeadingStyle As Style
        Public ReadOnly Property SelectedStyle As Style
        Public ReadOnly Property EvenRowStyle As Style
        Public ReadOnly Property OddRowStyle As Style
        Public ReadOnly Property RowDivider As GridLines
        Public ReadOnly Property Border As FrameBorder
        Public ReadOnly Property PreviewInfo As New PreviewInfo
        Public ReadOnly Property PrintInfo As New PrintInfo

        ''' <summary>
        ''' Nothing reads this value, and the base grid's own MultiSelect stays False, so clicking
        ''' record selectors never picks several rows. In the real grid, Simple lets the user select
        ''' many rows that way. Here rows are selected only through SelectedRows.
        ''' </summary>
        Public Shadows Property MultiSelect As MultiSelectEnum
        Public Property FetchRowStyles As Boolean
        Public Property AllowColSelect As Boolean = True
        Public Property AllowRowSelect As Boolean = True
        Public Property AllowArrows As Boolean = True
        Public Property AllowFilter As Boolean = True
        ''' <summary>
        ''' Kept but never read, so no filter row appears under the headings. The real grid shows an
        ''' editable filter bar there. Filtering happens only when code sets a column's FilterText.
        ''' </summary>
        Public Property FilterBar As Boolean
        ''' <summary>
        ''' Kept but never read. Arrow keys stop at the last cell of a row, where the real grid with
        ''' this set moves on to the next row.
        ''' </summary>
        Public Property WrapCellPointer As Boolean
        Public Property DirectionAfterEnter As DirectionAfterEnterEnum
        Public Property EditDropDown As Boolean = True
        Public Property MaintainRowCurrency As Boolean
        Public Property UseColumnStyles As Boolean = True
        Public Property GroupByAreaVisible As Boolean = True
        Public Property AllowVerticalSplit As Boolean
        Public Property GroupByCaption As String

        ''' <summary>Drops down under this grid's selected row while it holds rows; it is not shown over this grid.</summary>
        Public Property ChildGrid As C1TrueDBGrid
            Get
                Return moChildGrid
            End Get
            Set(value As C1TrueDBGrid)
                moChildGrid = value
                If value IsNot Nothing Then value.moParentGrid = Me
                PlaceChildGrid()
            End Set
        End Property

        ' Rows keep their height and columns their order: the grid is made so and no caller allows either.
        Public Property AllowRowSizing As RowSizingEnum = RowSizingEnum.None
        Public Property AllowColMove As Boolean

        Public Property MarqueeStyle As MarqueeEnum
            Get
                Return meMarquee
            End Get
            Set(value As MarqueeEnum)
                meMarquee = value
                ' Every style but HighlightRow selects a single cell, and every style but
                ' NoMarquee fills it with the highlight colours. So DottedCellBorder and
                ' DashedCellBorder paint the current cell like a selection here, where the real
                ' grid only outlines it.
                SelectionMode = If(value = MarqueeEnum.HighlightRow, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
                ' Without a marquee the current cell is not coloured.
                DefaultCellStyle.SelectionBackColor = If(value = MarqueeEnum.NoMarquee, SystemColors.Window, SystemColors.Highlight)
                DefaultCellStyle.SelectionForeColor = If(value = MarqueeEnum.NoMarquee, SystemColors.ControlText, SystemColors.HighlightText)
            End Set
        End Property

        Public Property ExtendRightColumn As Boolean
            Get
                Return mbExtendRight
            End Get
            Set(value As Boolean)
                mbExtendRight = value
                ApplyExtendRight()
            End Set
        End Property

        Public Property RecordSelectors As Boolean
            Get
                Return RowHeadersVisible
            End Get
            Set(value As Boolean)
                RowHeadersVisible = value
            End Set
        End Property

        Public Property AllowUpdate As Boolean
            Get
                Return Not [ReadOnly]
            End Get
            Set(value As Boolean)
                [ReadOnly] = Not value
            End Set
        End Property

        Public Property CaptionHeight As Integer
            Get
                Return ColumnHeadersHeight
            End Get
            Set(value As Integer)
                ColumnHeadersHeight = Math.Max(value, 4)
            End Set
        End Property

        Public Property RowHeight As Integer
            Get
                Return RowTemplate.Height
            End Get
            Set(value As Integer)
                RowTemplate.Height = value
                For Each oRow As DataGridViewRow In MyBase.Rows
                    oRow.Height = value
                Next
            End Set
        End Property

        ''' <summary>Current row; -1 when there is none.</summary>
        Public Property Row As Integer
            Get
                Return CurrentCellAddress.Y
            End Get
            Set(value As Integer)
                MoveToRow(value)
            End Set
        End Property

        ''' <summary>The stand-in's bookmarks are the row indexes.</summary>
        Public Property Bookmark As Integer
            Get
                Return CurrentCellAddress.Y
            End Get
            Set(value As Integer)
                MoveToRow(value)
            End Set
        End Property

        Public Function RowBookmark(nRow As Integer) As Integer
            Return nRow
        End Function

        Public Property FirstRow As Integer
            Get
                Return Math.Max(FirstDisplayedScrollingRowIndex, 0)
            End Get
            Set(value As Integer)
                If MyBase.Rows.Count = 0 Then Exit Property
                value = Math.Min(Math.Max(value, 0), MyBase.Rows.Count - 1)
                If MyBase.Rows(value).Visible Then FirstDisplayedScrollingRowIndex = value
            End Set
        End Property

        Public ReadOnly Property VisibleRows As Integer
            Get
                Return DisplayedRowCount(False)
            End Get
        End Property

        Public ReadOnly Property VScrollBar As ScrollBar
            Get
                Return VerticalScrollBar
            End Get
        End Property

        Friend ReadOnly Property HScrollBar As ScrollBar
            Get
                Return HorizontalScrollBar
            End Get
        End Property

        Friend ReadOnly Property GridColumns As DataGridViewColumnCollection
            Get
                Return MyBase.Columns
            End Get
        End Property

        Public Sub SetDataBinding(oDataSource As Object, sDataMember As String, bHoldFields As Boolean)
            ' Holding the fields keeps the columns already defined and binds them by DataField.
            AutoGenerateColumns = Not (bHoldFields AndAlso MyBase.Columns.Count > 0)
            DataSource = Nothing
            Dim oFields As ComponentModel.ITypedList = TryCast(ListBindingHelper.GetList(oDataSource, sDataMember), ComponentModel.ITypedList)
            If Not AutoGenerateColumns AndAlso oFields IsNot Nothing Then HoldColumns(oFields.GetItemProperties(Nothing))
            DataMember = sDataMember
            DataSource = oDataSource
        End Sub

        ''' <summary>The designer's columns (Caption, DataField of each C1DataColumn under DataCols).</summary>
        Protected Overrides Sub LoadLayout(sPropBag As String)
            If String.IsNullOrEmpty(sPropBag) Then Exit Sub
            Dim oLayout As New Xml.XmlDocument()
            oLayout.LoadXml(sPropBag)
            ' Only each column's Caption and DataField are taken from the layout. Widths, styles,
            ' splits and the other settings that the real grid restores from its PropBag are
            ' dropped, and code has to set them again.
            For Each oCol As Xml.XmlElement In oLayout.SelectNodes("//DataCols/C1DataColumn")
                Columns.Add(New C1DataColumn(oCol.GetAttribute("Caption"), oCol.GetAttribute("DataField"), Nothing))
                mbLayout = True
            Next
        End Sub

        ''' <summary>Columns for binding with held fields: the held ones, then the source's other fields; a column bound to a Boolean field shows a check box, as the grid shows Booleans.</summary>
        Private Sub HoldColumns(oFields As ComponentModel.PropertyDescriptorCollection)
            ' Without a layout, the source's other fields follow the held columns, as the lost layouts listed them.
            For Each oField As ComponentModel.PropertyDescriptor In If(mbLayout, New ComponentModel.PropertyDescriptorCollection(Nothing), oFields)
                If Not MyBase.Columns.Cast(Of DataGridViewColumn).Any(Function(c) String.Equals(c.DataPropertyName, oField.Name, StringComparison.OrdinalIgnoreCase)) Then
                    AddColumn(-1, New C1DataColumn(oField.Name, oField.Name, Nothing))
                End If
            Next
            For Each oCol As DataGridViewColumn In MyBase.Columns.Cast(Of DataGridViewColumn).ToList()
                Dim oField As ComponentModel.PropertyDescriptor = oFields.Find(oCol.DataPropertyName, True)
                If TypeOf oCol Is DataGridViewCheckBoxColumn OrElse oField Is Nothing OrElse oField.PropertyType IsNot GetType(Boolean) Then Continue For
                Dim oData As C1DataColumn = Wrap(oCol)
                Dim nIndex As Integer = oCol.Index
                MyBase.Columns.RemoveAt(nIndex)
                oData.GridColumn = New DataGridViewCheckBoxColumn With {.Name = oCol.Name, .HeaderText = oCol.HeaderText, .DataPropertyName = oCol.DataPropertyName,
                    .Width = oCol.Width, .Visible = oCol.Visible, .ReadOnly = oCol.ReadOnly}
                AddColumn(nIndex, oData)
            Next
        End Sub

        Public Function RowContaining(nY As Integer) As Integer
            For nRow As Integer = Math.Max(FirstDisplayedScrollingRowIndex, 0) To MyBase.Rows.Count - 1
                Dim oRect As Rectangle = GetRowDisplayRectangle(nRow, False)
                If oRect.Height = 0 Then
                    If nRow > FirstDisplayedScrollingRowIndex AndAlso MyBase.Rows(nRow).Visible Then Exit For
                ElseIf nY >= oRect.Top AndAlso nY < oRect.Bottom Then
                    Return nRow
                End If
            Next
            Return -1
        End Function

        ''' <summary>Display position of the column under nX, or -1.</summary>
        Public Function ColContaining(nX As Integer) As Integer
            For Each oCol As DataGridViewColumn In MyBase.Columns
                Dim oRect As Rectangle = GetColumnDisplayRectangle(oCol.Index, False)
                If oRect.Width > 0 AndAlso nX >= oRect.Left AndAlso nX < oRect.Right Then Return oCol.DisplayIndex
            Next
            Return -1
        End Function

        Public Function CellContaining(nX As Integer, nY As Integer, ByRef nRow As Integer, ByRef nCol As Integer) As Boolean
            Dim oHit As HitTestInfo = HitTest(nX, nY)
            nRow = oHit.RowIndex
            nCol = If(oHit.ColumnIndex >= 0, MyBase.Columns(oHit.ColumnIndex).DisplayIndex, -1)
            Return oHit.Type = DataGridViewHitTestType.Cell
        End Function

        Public Sub ScrollGrid(nCols As Integer, nRows As Integer)
            If nRows <> 0 Then FirstRow = FirstRow + nRows
            If nCols <> 0 AndAlso FirstDisplayedScrollingColumnIndex >= 0 Then
                Dim nCol As Integer = Math.Min(Math.Max(FirstDisplayedScrollingColumnIndex + nCols, 0), MyBase.Columns.Count - 1)
                If MyBase.Columns(nCol).Visible Then FirstDisplayedScrollingColumnIndex = nCol
            End If
        End Sub

        ' The stand-in makes no group rows, so none is there to expand or collapse.
        Public Sub ExpandGroupRow(nRow As Integer)
        End Sub

        Public Sub CollapseGroupRow(nRow As Integer)
        End Sub

        Private Sub MoveToRow(nRow As Integer)
            If nRow < 0 OrElse nRow >= MyBase.Rows.Count OrElse Not MyBase.Rows(nRow).Visible Then Exit Sub
            Dim nCol As Integer = CurrentCellAddress.X
            If nCol < 0 OrElse Not MyBase.Columns(nCol).Visible Then
                nCol = -1
                For Each oCol As DataGridViewColumn In MyBase.Columns
                    If oCol.Visible AndAlso (nCol < 0 OrElse oCol.DisplayIndex < MyBase.Columns(nCol).DisplayIndex) Then nCol = oCol.Index
                Next
            End If
            If nCol >= 0 Then CurrentCell = MyBase.Rows(nRow).Cells(nCol)
        End Sub

        Friend Function Wrap(oCol As DataGridViewColumn) As C1DataColumn
            Dim oData As C1DataColumn = Nothing
            If Not mdictColumns.TryGetValue(oCol, oData) Then
                oData = New C1DataColumn(oCol)
                mdictColumns(oCol) = oData
            End If
            Return oData
        End Function

        Friend Sub AddColumn(nIndex As Integer, oData As C1DataColumn)
            mdictColumns(oData.GridColumn) = oData
            If nIndex < 0 Then MyBase.Columns.Add(oData.GridColumn) Else MyBase.Columns.Insert(nIndex, oData.GridColumn)
        End Sub

        ''' <summary>Column by caption, then by data field, then by name.</summary>
        Friend Function FindColumn(sName As String) As DataGridViewColumn
            For Each oCol As DataGridViewColumn In MyBase.Columns
                If String.Equals(oCol.HeaderText, sName, StringComparison.OrdinalIgnoreCase) Then Return oCol
            Next
            For Each oCol As DataGridViewColumn In MyBase.Columns
                If String.Equals(oCol.DataPropertyName, sName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(oCol.Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oCol
            Next
            ' A caption in words names the field of those words run together ("Min Value", MinValue): the column takes
            ' the caption the layout gave it.
            For Each oCol As DataGridViewColumn In MyBase.Columns
                If String.Equals(oCol.DataPropertyName, sName.Replace(" ", ""), StringComparison.OrdinalIgnoreCase) Then
                    oCol.HeaderText = sName
                    Return oCol
                End If
            Next
            ' Before the grid is bound, a column the code names is one of the designer's layout (whose saved layout the
            ' suite lacks): it is made for the data field of that name, and binding with held fields binds it.
            If DataSource Is Nothing AndAlso Not String.IsNullOrEmpty(sName) Then
                Dim oData As New C1DataColumn(sName, sName, Nothing)
                AddColumn(-1, oData)
                Return oData.GridColumn
            End If
            Throw New ArgumentException("No column named '" & sName & "'.", NameOf(sName))
        End Function

        ''' <summary>Shows only the rows whose text starts with each column's FilterText.</summary>
        Friend Sub ApplyFilter()
            If DataSource Is Nothing OrElse BindingContext Is Nothing Then Exit Sub
            Dim oView As DataView = TryCast(TryCast(BindingContext(DataSource, DataMember), CurrencyManager)?.List, DataView)
            If oView Is Nothing Then Exit Sub
            Dim sFilter As String = String.Empty
            For Each oCol As DataGridViewColumn In MyBase.Columns
                Dim sText As String = Wrap(oCol).FilterText
                If Not String.IsNullOrEmpty(sText) AndAlso oCol.DataPropertyName <> "" Then
                    sText = sText.Replace("'", "''").Replace("[", "[[]").Replace("*", "[*]").Replace("%", "[%]")
                    If sFilter <> "" Then sFilter &= " AND "
                    sFilter &= "CONVERT([" & oCol.DataPropertyName.Replace("\", "\\").Replace("]", "\]") & "], 'System.String') LIKE '" & sText & "*'"
                End If
            Next
            oView.RowFilter = sFilter
        End Sub

        Private Sub ApplyExtendRight()
            Dim oLast As DataGridViewColumn = Nothing
            For Each oCol As DataGridViewColumn In MyBase.Columns
                If oCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
                    oCol.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet
                    If Wrap(oCol).Display.SetWidth > 0 Then oCol.Width = Wrap(oCol).Display.SetWidth
                End If
                If oCol.Visible AndAlso (oLast Is Nothing OrElse oCol.DisplayIndex > oLast.DisplayIndex) Then oLast = oCol
            Next
            If mbExtendRight AndAlso oLast IsNot Nothing Then oLast.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End Sub

        Protected Overrides Sub OnDataBindingComplete(e As DataGridViewBindingCompleteEventArgs)
            MyBase.OnDataBindingComplete(e)
            ApplyExtendRight()
            ' The grid has just bound to its list manager: the stand-in's handler follows the grid's on each binding.
            If moManager IsNot Nothing Then RemoveHandler moManager.ListChanged, AddressOf ListRowsChanged
            moManager = If(DataSource Is Nothing OrElse BindingContext Is Nothing, Nothing, TryCast(BindingContext(DataSource, DataMember), CurrencyManager))
            If moManager IsNot Nothing Then AddHandler moManager.ListChanged, AddressOf ListRowsChanged
            moParentGrid?.PlaceChildGrid()
        End Sub

        ' The grid shows the rows of its list: DataGridView on Mono adds a row for each ItemAdded, and Mono's DataView
        ' raises it twice for a row added with AddNew then EndEdit, so the rows are read again when their count parts.
        Private Sub ListRowsChanged(sender As Object, e As ComponentModel.ListChangedEventArgs)
            If e.ListChangedType <> ComponentModel.ListChangedType.Reset AndAlso MyBase.Rows.Count <> moManager.Count Then
                moManager.Refresh()
            Else
                PlaceChildGrid()
                moParentGrid?.PlaceChildGrid()
            End If
        End Sub

        ''' <summary>Shows the child grid under the one selected row while the child holds rows, and hides it otherwise.</summary>
        Friend Sub PlaceChildGrid()
            If moChildGrid Is Nothing OrElse moChildGrid.Parent Is Nothing Then Exit Sub
            Dim oRow As Rectangle = Rectangle.Empty
            If IsHandleCreated AndAlso SelectedRows.Count = 1 AndAlso SelectedRows(0) < MyBase.Rows.Count Then oRow = GetRowDisplayRectangle(SelectedRows(0), False)
            Dim bShow As Boolean = oRow.Height > 0 AndAlso moChildGrid.RowCount > 0
            If bShow Then
                moChildGrid.Location = moChildGrid.Parent.PointToClient(PointToScreen(New Point(oRow.Left, oRow.Bottom)))
                moChildGrid.BringToFront()
            End If
            moChildGrid.Visible = bShow
        End Sub

        Protected Overrides Sub OnScroll(e As ScrollEventArgs)
            MyBase.OnScroll(e)
            PlaceChildGrid()
        End Sub

        ' The column extended to the right is the last visible one, also after columns are shown or hidden.
        Protected Overrides Sub OnColumnStateChanged(e As DataGridViewColumnStateChangedEventArgs)
            MyBase.OnColumnStateChanged(e)
            If e.StateChanged = DataGridViewElementStates.Visible Then ApplyExtendRight()
        End Sub

        ' A grid bound before its window is made keeps the columns it made then (their widths and drawing) when the
        ' window comes and the view binds again, as the grid does: each old column takes back the place of its new twin.
        Protected Overrides Sub OnHandleCreated(e As EventArgs)
            Dim colOld As Dictionary(Of DataGridViewColumn, C1DataColumn) = mdictColumns.Where(Function(p) p.Key.IsDataBound).ToDictionary(Function(p) p.Key, Function(p) p.Value)
            MyBase.OnHandleCreated(e)
            For Each oOld As KeyValuePair(Of DataGridViewColumn, C1DataColumn) In colOld
                If MyBase.Columns.Contains(oOld.Key) Then Continue For
                Dim oNew As DataGridViewColumn = MyBase.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(c) c.DataPropertyName = oOld.Key.DataPropertyName AndAlso Not colOld.ContainsKey(c))
                If oNew Is Nothing Then Continue For
                Dim nIndex As Integer = oNew.Index
                MyBase.Columns.RemoveAt(nIndex)
                AddColumn(nIndex, oOld.Value)
            Next
        End Sub

        Protected Overrides Sub OnColumnRemoved(e As DataGridViewColumnEventArgs)
            MyBase.OnColumnRemoved(e)
            mdictColumns.Remove(e.Column)
        End Sub

        Protected Overrides Sub OnCellFormatting(e As DataGridViewCellFormattingEventArgs)
            MyBase.OnCellFormatting(e)
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            ' Raised once for every cell being formatted, and again on each repaint, not once per
            ' row as in the real grid. A handler sees the same row many times, so it must set the
            ' same style each time and should do little work.
            If FetchRowStyles Then RaiseEvent FetchRowStyle(Me, New FetchRowStyleEventArgs(e.RowIndex, New Style(e.CellStyle)))
            Dim oData As C1DataColumn = Wrap(MyBase.Columns(e.ColumnIndex))
            If oData.Display.FetchStyle Then RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(e.RowIndex, e.ColumnIndex, oData.Display, New Style(e.CellStyle)))
            If SelectedRows.Contains(e.RowIndex) Then
                e.CellStyle.BackColor = SelectedStyle.BackColor
                e.CellStyle.ForeColor = SelectedStyle.ForeColor
                e.CellStyle.SelectionBackColor = SelectedStyle.BackColor
                e.CellStyle.SelectionForeColor = SelectedStyle.ForeColor
            End If
        End Sub

        Protected Overrides Sub OnCellPainting(e As DataGridViewCellPaintingEventArgs)
            MyBase.OnCellPainting(e)
            If e.Handled OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Exit Sub
            Dim oData As C1DataColumn = Wrap(MyBase.Columns(e.ColumnIndex))
            If oData.Display.OwnerDraw Then
                Dim oArgs As New OwnerDrawCellEventArgs(e.RowIndex, e.ColumnIndex, oData.Display, e.CellBounds, e.Graphics, New Style(e.CellStyle), If(e.FormattedValue, "").ToString())
                RaiseEvent OwnerDrawCell(Me, oArgs)
                ' Not handled: the grid paints the cell with the style the handler left.
                e.Handled = oArgs.Handled
            End If
            ' A text cell of a row lower than its font's line: the grid shows the text cut at the row's edge, where
            ' DataGridView on Mono draws none (it draws whole lines only).
            If e.Handled OrElse Not TypeOf MyBase.Columns(e.ColumnIndex) Is DataGridViewTextBoxColumn OrElse e.CellBounds.Height >= e.CellStyle.Font.Height + 6 Then Exit Sub
            e.Paint(e.ClipBounds, e.PaintParts And Not DataGridViewPaintParts.ContentForeground)
            Dim eFlags As TextFormatFlags = TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            If e.CellStyle.Alignment.ToString().EndsWith("Center") Then eFlags = eFlags Or TextFormatFlags.HorizontalCenter
            If e.CellStyle.Alignment.ToString().EndsWith("Right") Then eFlags = eFlags Or TextFormatFlags.Right
            Dim oClip As Region = e.Graphics.Clip
            e.Graphics.SetClip(e.CellBounds, Drawing2D.CombineMode.Intersect)
            TextRenderer.DrawText(e.Graphics, If(e.FormattedValue, "").ToString(), e.CellStyle.Font, Rectangle.Inflate(e.CellBounds, -2, 0),
                                  If(e.State.HasFlag(DataGridViewElementStates.Selected), e.CellStyle.SelectionForeColor, e.CellStyle.ForeColor), eFlags)
            e.Graphics.Clip = oClip
            e.Handled = True
        End Sub

        ' Change: each change of the text being edited, or of a cell edited without a text box (check boxes).
        Protected Overrides Sub OnCurrentCellDirtyStateChanged(e As EventArgs)
            MyBase.OnCurrentCellDirtyStateChanged(e)
            If IsCurrentCellDirty AndAlso EditingControl Is Nothing Then RaiseEvent Change(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnEditingControlShowing(e As DataGridViewEditingControlShowingEventArgs)
            MyBase.OnEditingControlShowing(e)
            RemoveHandler e.Control.TextChanged, AddressOf EditingTextChanged
            AddHandler e.Control.TextChanged, AddressOf EditingTextChanged
        End Sub

        Private Sub EditingTextChanged(sender As Object, e As EventArgs)
            If IsCurrentCellInEditMode Then RaiseEvent Change(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnCellValidating(e As DataGridViewCellValidatingEventArgs)
            MyBase.OnCellValidating(e)
            mbColDirty = False
            mbColCancelled = False
            If e.Cancel OrElse e.ColumnIndex < 0 OrElse Not IsCurrentCellInEditMode Then Exit Sub
            Dim oCell As DataGridViewCell = MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex)
            ' Only an edit that changed the text updates the column.
            If Object.Equals(e.FormattedValue, oCell.FormattedValue) Then Exit Sub
            Dim oArgs As New BeforeColUpdateEventArgs(e.ColumnIndex, Wrap(MyBase.Columns(e.ColumnIndex)).Display, oCell.Value)
            RaiseEvent BeforeColUpdate(Me, oArgs)
            mbColCancelled = oArgs.Cancel
            mbColDirty = Not oArgs.Cancel
            moOldValue = oArgs.OldValue
        End Sub

        ' The edit is written to the data source when it ends: a cancelled update puts the old value back.
        Protected Overrides Sub OnCellEndEdit(e As DataGridViewCellEventArgs)
            MyBase.OnCellEndEdit(e)
            Dim oColumn As C1DisplayColumn = Wrap(MyBase.Columns(e.ColumnIndex)).Display
            If mbColCancelled Then
                mbColCancelled = False
                MyBase.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = moOldValue
            ElseIf mbColDirty Then
                mbColDirty = False
                ' Each edited cell commits the current row below, so AfterUpdate comes once for
                ' every changed cell. The real grid writes the row and raises AfterUpdate when the
                ' current row is left or updated, not after each column.
                RaiseEvent AfterColUpdate(Me, New ColEventArgs(e.ColumnIndex, oColumn))
                ' The row is written to the data source before AfterUpdate, as the grid updates its source.
                If DataSource IsNot Nothing AndAlso BindingContext IsNot Nothing Then BindingContext(DataSource, DataMember).EndCurrentEdit()
                RaiseEvent AfterUpdate(Me, EventArgs.Empty)
            End If
            RaiseEvent AfterColEdit(Me, New ColEventArgs(e.ColumnIndex, oColumn))
        End Sub

        Protected Overrides Sub OnColumnHeaderMouseClick(e As DataGridViewCellMouseEventArgs)
            MyBase.OnColumnHeaderMouseClick(e)
            RaiseEvent HeadClick(Me, New ColEventArgs(e.ColumnIndex, Wrap(MyBase.Columns(e.ColumnIndex)).Display))
        End Sub

        Protected Overrides Sub OnSorted(e As EventArgs)
            MyBase.OnSorted(e)
            RaiseEvent AfterSort(Me, New FilterEventArgs)
        End Sub
    End Class

    Public Class C1DataColumnCollection
        Implements IEnumerable

        Private ReadOnly moGrid As C1TrueDBGrid

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Default Public ReadOnly Property Item(nIndex As Integer) As C1DataColumn
            Get
                Return moGrid.Wrap(moGrid.GridColumns(nIndex))
            End Get
        End Property

        Default Public ReadOnly Property Item(sName As String) As C1DataColumn
            Get
                Return moGrid.Wrap(moGrid.FindColumn(sName))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return moGrid.GridColumns.Count
            End Get
        End Property

        Public Function Add(oColumn As C1DataColumn) As Integer
            moGrid.AddColumn(-1, oColumn)
            Return oColumn.GridColumn.Index
        End Function

        Public Sub Insert(nIndex As Integer, oColumn As C1DataColumn)
            moGrid.AddColumn(nIndex, oColumn)
        End Sub

        Public Sub RemoveAt(nIndex As Integer)
            moGrid.GridColumns.RemoveAt(nIndex)
        End Sub

        Public Sub Clear()
            moGrid.GridColumns.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moGrid.GridColumns.Cast(Of DataGridViewColumn).Select(Function(c) moGrid.Wrap(c)).ToList().GetEnumerator()
        End Function
    End Class

    Public Class C1DataColumn
        Friend GridColumn As DataGridViewColumn
        Private moDisplay As C1DisplayColumn
        Private msFilterText As String = String.Empty
        Private meSortDirection As SortDirEnum

        Public Property Tag As Object

        Public Sub New(sCaption As String, sDataField As String, oType As Type)
            GridColumn = New DataGridViewTextBoxColumn With {.HeaderText = sCaption, .Name = sCaption, .DataPropertyName = sDataField, .ValueType = oType}
        End Sub

        Friend Sub New(oColumn As DataGridViewColumn)
            GridColumn = oColumn
        End Sub

        Private ReadOnly Property Grid As C1TrueDBGrid
            Get
                Return DirectCast(GridColumn.DataGridView, C1TrueDBGrid)
            End Get
        End Property

        Friend ReadOnly Property Display As C1DisplayColumn
            Get
                If moDisplay Is Nothing Then moDisplay = New C1DisplayColumn(Me)
                Return moDisplay
            End Get
        End Property

        Public Property Caption As String
            Get
                Return GridColumn.HeaderText
            End Get
            Set(value As String)
                GridColumn.HeaderText = value
            End Set
        End Property

        Public Property DataField As String
            Get
                Return GridColumn.DataPropertyName
            End Get
            Set(value As String)
                GridColumn.DataPropertyName = value
            End Set
        End Property

        Public Property NumberFormat As String
            Get
                Return GridColumn.DefaultCellStyle.Format
            End Get
            Set(value As String)
                GridColumn.DefaultCellStyle.Format = value
            End Set
        End Property

        ''' <summary>The sort mark shown in the heading (where the column sorts); it does not reorder the rows.</summary>
        Public Property SortDirection As SortDirEnum
            Get
                Return meSortDirection
            End Get
            Set(value As SortDirEnum)
                meSortDirection = value
                If GridColumn.SortMode = DataGridViewColumnSortMode.NotSortable Then Exit Property
                GridColumn.HeaderCell.SortGlyphDirection = If(value = SortDirEnum.Ascending, SortOrder.Ascending, If(value = SortDirEnum.Descending, SortOrder.Descending, SortOrder.None))
            End Set
        End Property

        Public Property FilterText As String
            Get
                Return msFilterText
            End Get
            Set(value As String)
                msFilterText = If(value, String.Empty)
                If Grid IsNot Nothing Then Grid.ApplyFilter()
            End Set
        End Property

        ''' <summary>Value in the current row.</summary>
        Public Property Value As Object
            Get
                Return CellValue(Grid.Row)
            End Get
            Set(value As Object)
                Grid.Rows(Grid.Row).Cells(GridColumn.Index).Value = value
            End Set
        End Property

        ''' <summary>Text in the current row, as being edited when the cell is in edit mode.</summary>
        Public Property Text As String
            Get
                If IsEditing() Then Return CStr(If(Grid.CurrentCell.EditedFormattedValue, ""))
                Return CellText(Grid.Row)
            End Get
            Set(value As String)
                If IsEditing() AndAlso Grid.EditingControl IsNot Nothing Then
                    Grid.EditingControl.Text = value
                Else
                    Dim oCell As DataGridViewCell = Grid.Rows(Grid.Row).Cells(GridColumn.Index)
                    oCell.Value = oCell.ParseFormattedValue(value, oCell.InheritedStyle, Nothing, Nothing)
                End If
            End Set
        End Property

        Private Function IsEditing() As Boolean
            Return Grid.IsCurrentCellInEditMode AndAlso Grid.CurrentCell.ColumnIndex = GridColumn.Index
        End Function

        Public Function CellValue(nRow As Integer) As Object
            Return Grid.Rows(nRow).Cells(GridColumn.Index).Value
        End Function

        Public Function CellText(nRow As Integer) As String
            ' A row the grid does not hold has no text.
            If nRow < 0 OrElse nRow >= Grid.Rows.Count Then Return String.Empty
            Dim oText As Object = Grid.Rows(nRow).Cells(GridColumn.Index).FormattedValue
            Return If(oText Is Nothing, String.Empty, oText.ToString())
        End Function

        Public Overrides Function ToString() As String
            Return Caption
        End Function
    End Class

    Public Class C1DisplayColumn
        Private ReadOnly moData As C1DataColumn

        Friend Sub New(oData As C1DataColumn)
            moData = oData
        End Sub

        Friend ReadOnly Property GridColumn As DataGridViewColumn
            Get
                Return moData.GridColumn
            End Get
        End Property

        Public ReadOnly Property DataColumn As C1DataColumn
            Get
                Return moData
            End Get
        End Property

        Public ReadOnly Property Name As String
            Get
                Return moData.Caption
            End Get
        End Property

        Public Property OwnerDraw As Boolean
        Public Property FetchStyle As Boolean
        ''' <summary>
        ''' Kept but never read, so the current cell can still move into a column that sets this
        ''' False. The real grid skips such a column when the cell pointer moves.
        ''' </summary>
        Public Property AllowFocus As Boolean = True

        Public Property Width As Integer
            Get
                Return GridColumn.Width
            End Get
            Set(value As Integer)
                GridColumn.Width = Math.Max(value, GridColumn.MinimumWidth)
                SetWidth = GridColumn.Width
            End Set
        End Property

        ''' <summary>The width last given, which the column takes back when it no longer extends to the right edge.</summary>
        Friend SetWidth As Integer

        Public Property Visible As Boolean
            Get
                Return GridColumn.Visible
            End Get
            Set(value As Boolean)
                GridColumn.Visible = value
            End Set
        End Property

        Public Property Locked As Boolean
            Get
                Return GridColumn.ReadOnly
            End Get
            Set(value As Boolean)
                GridColumn.ReadOnly = value
            End Set
        End Property

        Public ReadOnly Property Style As Style
            Get
                Return New Style(GridColumn.DefaultCellStyle, GridColumn.DataGridView)
            End Get
        End Property

        Public ReadOnly Property HeadingStyle As Style
            Get
                Return New Style(GridColumn.HeaderCell.Style, GridColumn.DataGridView)
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Public Class Style
        Private ReadOnly moStyle As DataGridViewCellStyle
        Private ReadOnly moOwner As Control

        ''' <summary>oOwner gives the font where the style sets none.</summary>
        Friend Sub New(oStyle As DataGridViewCellStyle, Optional oOwner As Control = Nothing)
            moStyle = oStyle
            moOwner = oOwner
        End Sub

        Public Property Font As Font
            Get
                Return If(moStyle.Font, moOwner?.Font)
            End Get
            Set(value As Font)
                moStyle.Font = value
            End Set
        End Property

        Public ReadOnly Property Borders As New GridBorders

        Public Property BackColor As Color
            Get
                Return moStyle.BackColor
            End Get
            Set(value As Color)
                moStyle.BackColor = value
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return moStyle.ForeColor
            End Get
            Set(value As Color)
                moStyle.ForeColor = value
            End Set
        End Property

        Public Property HorizontalAlignment As AlignHorzEnum
            Get
                Return If(moStyle.Alignment = DataGridViewContentAlignment.MiddleCenter, AlignHorzEnum.Center, AlignHorzEnum.General)
            End Get
            Set(value As AlignHorzEnum)
                moStyle.Alignment = If(value = AlignHorzEnum.Center, DataGridViewContentAlignment.MiddleCenter, DataGridViewContentAlignment.NotSet)
            End Set
        End Property

        Public Sub ResetForeColor()
            moStyle.ForeColor = Color.Empty
        End Sub
    End Class

    Public Class GridBorders
        ''' <summary>
        ''' Kept but never read, so no cell border is drawn from it. Also, C1DisplayColumn.Style and
        ''' Split.Style build a new Style each time, each with its own new GridBorders. A BorderType
        ''' set through one of them is lost at the next read, unlike the real grid's styles.
        ''' </summary>
        Public Property BorderType As BorderTypeEnum
    End Class

    ''' <summary>Lines between rows.</summary>
    Public Class GridLines
        Private ReadOnly moGrid As C1TrueDBGrid
        Private meStyle As LineStyleEnum = LineStyleEnum.Single

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Public Property Color As Color
            Get
                Return moGrid.GridColor
            End Get
            Set(value As Color)
                moGrid.GridColor = value
            End Set
        End Property

        Public Property Style As LineStyleEnum
            Get
                Return meStyle
            End Get
            Set(value As LineStyleEnum)
                meStyle = value
                moGrid.CellBorderStyle = If(value = LineStyleEnum.None, DataGridViewCellBorderStyle.SingleVertical, DataGridViewCellBorderStyle.Single)
            End Set
        End Property
    End Class

    Public Class FrameBorder
        Private ReadOnly moGrid As C1TrueDBGrid

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Public Property BorderStyle As BorderStyle
            Get
                Return moGrid.BorderStyle
            End Get
            Set(value As BorderStyle)
                moGrid.BorderStyle = value
            End Set
        End Property
    End Class

    Public Class PreviewInfo
        Public Property Location As Point
        Public Property Size As Size
        Public Property ZoomFactor As Double = 100
    End Class

    Public Class PrintInfo
        Public Property PageSettings As Printing.PageSettings
    End Class

    Public Class SplitCollection
        Implements IEnumerable

        Private ReadOnly moSplit As Split

        Friend Sub New(oGrid As C1TrueDBGrid)
            moSplit = New Split(oGrid)
        End Sub

        Default Public ReadOnly Property Item(nIndex As Integer) As Split
            Get
                If nIndex <> 0 Then Throw New ArgumentOutOfRangeException(NameOf(nIndex))
                Return moSplit
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return 1
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New Split() {moSplit}.GetEnumerator()
        End Function
    End Class

    Public Class Split
        Private ReadOnly moGrid As C1TrueDBGrid

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
            DisplayColumns = New C1DisplayColumnCollection(oGrid)
            Rows = New ViewRowCollection(oGrid)
        End Sub

        Public Property Name As String = "Split0"
        Public Property SplitSize As Integer = 1
        Public Property FilterActive As Boolean
        Public ReadOnly Property DisplayColumns As C1DisplayColumnCollection
        Public ReadOnly Property Rows As ViewRowCollection

        Public ReadOnly Property HeadingStyle As Style
            Get
                Return moGrid.HeadingStyle
            End Get
        End Property

        Public ReadOnly Property Style As Style
            Get
                Return New Style(moGrid.DefaultCellStyle, moGrid)
            End Get
        End Property

        Public ReadOnly Property HScrollBar As ScrollBar
            Get
                Return moGrid.HScrollBar
            End Get
        End Property
    End Class

    ''' <summary>The columns of a split in display order.</summary>
    Public Class C1DisplayColumnCollection
        Implements IEnumerable

        Private ReadOnly moGrid As C1TrueDBGrid

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Private Function Ordered() As List(Of C1DisplayColumn)
            Return moGrid.GridColumns.Cast(Of DataGridViewColumn).OrderBy(Function(c) c.DisplayIndex).Select(Function(c) moGrid.Wrap(c).Display).ToList()
        End Function

        Default Public ReadOnly Property Item(nIndex As Integer) As C1DisplayColumn
            Get
                Return Ordered()(nIndex)
            End Get
        End Property

        Default Public ReadOnly Property Item(sName As String) As C1DisplayColumn
            Get
                Return moGrid.Wrap(moGrid.FindColumn(sName)).Display
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return moGrid.GridColumns.Count
            End Get
        End Property

        Public Function IndexOf(oColumn As C1DisplayColumn) As Integer
            Return oColumn.GridColumn.DisplayIndex
        End Function

        ''' <summary>Takes the column out of the split's view; Insert puts it back.</summary>
        Public Sub RemoveAt(nIndex As Integer)
            Item(nIndex).Visible = False
        End Sub

        Public Sub Insert(nIndex As Integer, oColumn As C1DisplayColumn)
            oColumn.GridColumn.DisplayIndex = Math.Min(Math.Max(nIndex, 0), Count - 1)
            oColumn.Visible = True
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Ordered().GetEnumerator()
        End Function
    End Class

    Public Class ViewRowCollection
        Private ReadOnly moGrid As C1TrueDBGrid

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return moGrid.Rows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(nIndex As Integer) As ViewRow
            Get
                Return New ViewRow(moGrid.Rows(nIndex))
            End Get
        End Property
    End Class

    Public Class ViewRow
        Private ReadOnly moRow As DataGridViewRow

        Friend Sub New(oRow As DataGridViewRow)
            moRow = oRow
        End Sub

        Public ReadOnly Property RowType As RowTypeEnum
            Get
                Return RowTypeEnum.DataRow
            End Get
        End Property

        Public Property Visible As Boolean
            Get
                Return moRow.Visible
            End Get
            Set(value As Boolean)
                moRow.Visible = value
            End Set
        End Property
    End Class

    ''' <summary>Selected row indexes, in the order they were added.</summary>
    Public Class SelectedRowCollection
        Implements IEnumerable

        Private ReadOnly moGrid As C1TrueDBGrid
        Private ReadOnly moRows As New List(Of Integer)

        Friend Sub New(oGrid As C1TrueDBGrid)
            moGrid = oGrid
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return moRows.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(nIndex As Integer) As Integer
            Get
                Return moRows(nIndex)
            End Get
        End Property

        Public Function IndexOf(nRow As Integer) As Integer
            Return moRows.IndexOf(nRow)
        End Function

        Friend Function Contains(nRow As Integer) As Boolean
            Return moRows.Contains(nRow)
        End Function

        Public Function Add(nRow As Integer) As Integer
            moRows.Add(nRow)
            moGrid.Invalidate()
            moGrid.PlaceChildGrid()
            Return moRows.Count - 1
        End Function

        Public Sub RemoveAt(nIndex As Integer)
            moRows.RemoveAt(nIndex)
            moGrid.Invalidate()
            moGrid.PlaceChildGrid()
        End Sub

        Public Sub Clear()
            moRows.Clear()
            moGrid.Invalidate()
            moGrid.PlaceChildGrid()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return moRows.GetEnumerator()
        End Function
    End Class

    Public Class ColEventArgs
        Inherits EventArgs

        Friend Sub New(nColIndex As Integer, oColumn As C1DisplayColumn)
            ColIndex = nColIndex
            Column = oColumn
        End Sub

        Public ReadOnly Property ColIndex As Integer
        Public ReadOnly Property Column As C1DisplayColumn
    End Class

    Public Class BeforeColUpdateEventArgs
        Inherits ColEventArgs

        Friend Sub New(nColIndex As Integer, oColumn As C1DisplayColumn, oOldValue As Object)
            MyBase.New(nColIndex, oColumn)
            OldValue = oOldValue
        End Sub

        Public ReadOnly Property OldValue As Object
        Public Property Cancel As Boolean
    End Class

    Public Class FetchRowStyleEventArgs
        Inherits EventArgs

        Friend Sub New(nRow As Integer, oStyle As Style)
            Row = nRow
            CellStyle = oStyle
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property CellStyle As Style
    End Class

    Public Class FetchCellStyleEventArgs
        Inherits FetchRowStyleEventArgs

        Friend Sub New(nRow As Integer, nCol As Integer, oColumn As C1DisplayColumn, oStyle As Style)
            MyBase.New(nRow, oStyle)
            Col = nCol
            Column = oColumn
        End Sub

        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Column As C1DisplayColumn
    End Class

    Public Class OwnerDrawCellEventArgs
        Inherits EventArgs

        Friend Sub New(nRow As Integer, nCol As Integer, oColumn As C1DisplayColumn, oRect As Rectangle, oGraphics As Graphics, oStyle As Style, sText As String)
            Row = nRow
            Col = nCol
            Column = oColumn
            CellRect = oRect
            Graphics = oGraphics
            Style = oStyle
            Text = sText
        End Sub

        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property Column As C1DisplayColumn
        Public ReadOnly Property CellRect As Rectangle
        Public ReadOnly Property Graphics As Graphics
        Public ReadOnly Property Style As Style
        Public ReadOnly Property Text As String
        Public Property Handled As Boolean
    End Class

    Public Class FilterEventArgs
        Inherits EventArgs
    End Class

End Namespace
