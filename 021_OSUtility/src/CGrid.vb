' Keeps a C1TrueDBGrid's row selection in its own list of row indexes, which mouse presses, drags
' and key releases rewrite; UpdateRowSelections then copies that list onto the grid's SelectedRows
' and raises SelectionChanged when the two differ. Clicks follow list-box rules: Shift spans a
' range from an anchor row and Ctrl toggles a row. Arrow and page keys move a cursor row, and
' dragging past the top or bottom edge starts a timer that scrolls one row per tick and stretches
' the range. The anchor (mnShiftRow), the cursor (mnLastRow) and the list are shared by all
' handlers, and every change to the list is made under the list's SyncRoot lock. Shared helpers,
' which need no instance, style grids, save and load column and split widths through a CIni,
' validate cell edits by type, set a Boolean field on the table rows behind the selected grid
' rows, and mirror a DataView sort onto the grid.
Option Compare Text
Option Strict On
Option Explicit On

Imports C1.Win.C1TrueDBGrid
Imports System.Data
Imports System.Runtime.InteropServices
Imports EldeLin

Public Class CGrid
    Public Event SelectionChanged()
    Public Event KeyReleaseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    ''' <summary>
    ''' Drag-scroll rate; each timer tick resets the interval to 1000 divided by this value, in
    ''' milliseconds, so 20 gives 50 ms between one-row scrolls.
    ''' </summary>
    Private mnRowsPerSecond As Integer
    ''' <summary>
    ''' Grid whose mouse and key events are hooked in the constructor and whose SelectedRows
    ''' collection is overwritten from mcolSelection.
    ''' </summary>
    Dim moGrid As C1TrueDBGrid
    ''' <summary>
    ''' Simple drops Shift and Ctrl so every click or key selects one row; Extended also extends the
    ''' range while dragging over rows; NoModify keeps the modifier keys but gives no drag
    ''' selection.
    ''' </summary>
    Dim mnMultiSelect As enuMultiSelect
    ''' <summary>
    ''' Value put back into the grid's AllowSort on MouseUp, because MouseDown switches sorting off
    ''' while a button is held.
    ''' </summary>
    Dim mbAllowSort As Boolean
    ''' <summary>
    ''' Authoritative list of selected row indexes, stored as boxed Integers in insertion order; its
    ''' SyncRoot is also the lock used for the saved-values and no-select lists.
    ''' </summary>
    Dim mcolSelection As ArrayList
    ''' <summary>
    ''' Field values captured by SaveSelectionsByField and matched again by
    ''' RestoreSelectionsByField.
    ''' </summary>
    Dim mcolSavedValues As ArrayList
    ''' <summary>
    ''' Anchor row that Shift ranges start from; a plain or Ctrl click moves it to the clicked row.
    ''' </summary>
    Dim mnShiftRow As Integer
    ''' <summary>
    ''' Cursor row at the moving end of the selection; keyboard moves and paging are measured from
    ''' it.
    ''' </summary>
    Dim mnLastRow As Integer
    ''' <summary>
    ''' Drag-scroll timer; MouseMove starts it with a 10 ms first tick, and it turns itself off once
    ''' the left button is up or the grid has no vertical scrollbar.
    ''' </summary>
    Dim WithEvents moTimer As Timers.Timer
    ''' <summary>
    ''' False outside a handled press: it turns True at the end of MouseDown and False again in
    ''' MouseUp, so only a drag that began with a handled press can start the timer.
    ''' </summary>
    Dim mbScrollEnabled As Boolean
    ''' <summary>
    ''' Set by MouseMove while the pointer is below the last row near the bottom edge; read by each
    ''' timer tick.
    ''' </summary>
    Dim mbScrollDown As Boolean
    Dim mbScrollUp As Boolean
    ''' <summary>
    ''' When True, PageUp and PageDown move one row, like the arrow keys.
    ''' </summary>
    Dim mbPageOneRow As Boolean
    ''' <summary>
    ''' MouseDown compares the column that CellContaining reports against this list and ignores
    ''' presses in those columns.
    ''' </summary>
    Dim mcolNoSelectCols As ArrayList ' Collection of column index that should not be selected
    ''' <summary>
    ''' The last mouse press handled; an owner that forwards the grid's MouseDown hands the same one again.
    ''' </summary>
    Dim moLastMouseDown As System.Windows.Forms.MouseEventArgs

    ''' <summary>
    ''' Mouse presses, moves and releases and key releases on oGrid drive the selection from here;
    ''' a press that the owner also forwards counts once. Drag scrolling runs at 20 rows per second.
    ''' </summary>
    Public Sub New(ByVal oGrid As C1TrueDBGrid, ByVal nMultiSelect As enuMultiSelect, ByVal bAllowSort As Boolean)
        moGrid = oGrid
        mnMultiSelect = nMultiSelect
        mbAllowSort = bAllowSort
        mcolSelection = New ArrayList
        mcolSavedValues = New ArrayList
        mcolNoSelectCols = New ArrayList
        mnRowsPerSecond = 20
        ' Created with no interval and left disabled; MouseMove sets it up when a drag reaches an
        ' edge.
        moTimer = New Timers.Timer
        ' MouseDown and MouseUp are public so an owner can also call them from its own grid
        ' handlers.
        AddHandler moGrid.MouseDown, AddressOf MouseDown
        AddHandler moGrid.MouseMove, AddressOf MouseMove
        AddHandler moGrid.MouseUp, AddressOf MouseUp
        AddHandler moGrid.KeyUp, AddressOf KeyUp
    End Sub

    ''' <summary>
    ''' Applies a fixed look: no marquee or record selectors, no row resizing, last column stretched
    ''' and sorting on; sorting is turned on here whatever value a CGrid instance is later given.
    ''' </summary>
    Public Shared Sub InitGrid(oGrid As C1TrueDBGrid)
        Const ProcName As String = "InitGrid"
        Dim sNativeError As String = String.Empty

        Try
            oGrid.ExtendRightColumn = True
            oGrid.MarqueeStyle = MarqueeEnum.NoMarquee
            oGrid.RecordSelectors = False
            oGrid.AllowRowSizing = RowSizingEnum.None
            oGrid.AllowSort = True
            oGrid.BorderStyle = BorderStyle.Fixed3D
            oGrid.FlatStyle = FlatModeEnum.Standard

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            ' The When filter runs before the stack unwinds, so the native exception pointers are
            ' still readable; the filter fills sNativeError, which is appended to the logged stack
            ' trace, and whether the exception is caught at all depends on what the filter
            ' returns.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Reads each display column width of the first split, keyed by the grid's Name plus "_Width"
    ''' and the column's name, and falls back to nDefaultWidth; the keys match those written by the
    ''' two-argument SaveGrid, e.g. grid "grdJobs" and column "Name" read "grdJobs_Width"/"Name".
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal nDefaultWidth As Integer)
        Const ProcName As String = "LoadGrid"
        Dim sNativeError As String = String.Empty

        Try
            Dim oCol As C1DisplayColumn
            Dim nCol As Integer

            For nCol = 0 To oGrid.Splits(0).DisplayColumns.Count - 1
                oCol = oGrid.Splits(0).DisplayColumns(nCol)
                oCol.Width = oIni.LoadData(oGrid.Name & "_Width", oCol.Name, nDefaultWidth)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same lookup as above, but the default comes from anDefaultWidth by display position, so the
    ''' array needs at least one entry per display column of the first split or indexing fails
    ''' inside the Try.
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal anDefaultWidth() As Integer)
        Const ProcName As String = "LoadGrid"
        Dim sNativeError As String = String.Empty

        Try
            Dim oCol As C1DisplayColumn
            Dim nCol As Integer

            For nCol = 0 To oGrid.Splits(0).DisplayColumns.Count - 1
                oCol = oGrid.Splits(0).DisplayColumns(nCol)
                oCol.Width = oIni.LoadData(oGrid.Name & "_Width", oCol.Name, anDefaultWidth(nCol))
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Loads every split's size ("_Split_Width", keyed by split name) and then its column widths
    ''' ("_Col_Width", keyed by column name); the keys match SaveGridEx.
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal anDefaultSplitWidth() As Integer, ByVal anDefaultColWidth() As Integer)
        Const ProcName As String = "LoadGrid"
        Dim sNativeError As String = String.Empty

        Try
            Dim oSplit As Split
            Dim oCol As C1DisplayColumn
            Dim nSplit As Integer
            Dim nCol As Integer

            For nSplit = 0 To oGrid.Splits.Count - 1
                oSplit = oGrid.Splits(nSplit)
                ' anDefaultSplitWidth is indexed by split position and so needs an entry for each
                ' split.
                oSplit.SplitSize = oIni.LoadData(oGrid.Name & "_Split_Width", oSplit.Name, anDefaultSplitWidth(nSplit))
                For nCol = 0 To oGrid.Splits(nSplit).DisplayColumns.Count - 1
                    oCol = oGrid.Splits(nSplit).DisplayColumns(nCol)
                    ' anDefaultColWidth is indexed by the column's position within its own split,
                    ' so one array supplies the defaults for every split.
                    oCol.Width = oIni.LoadData(oGrid.Name & "_Col_Width", oCol.Name, anDefaultColWidth(nCol))
                Next
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes each first-split column width under the grid's Name plus "_Width", the keys that the
    ''' first two LoadGrid overloads read.
    ''' </summary>
    Public Shared Sub SaveGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid)
        Const ProcName As String = "SaveGrid"
        Dim sNativeError As String = String.Empty
        Dim oCol As C1DisplayColumn

        Try
            For Each oCol In oGrid.Splits(0).DisplayColumns
                oIni.SaveData(oGrid.Name & "_Width", oCol.Name, oCol.Width)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same as above, but sGridName replaces the grid's Name as the key prefix.
    ''' </summary>
    Public Shared Sub SaveGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal sGridName As String)
        Const ProcName As String = "SaveGrid"
        Dim sNativeError As String = String.Empty
        Dim oCol As C1DisplayColumn

        Try
            For Each oCol In oGrid.Splits(0).DisplayColumns
                oIni.SaveData(sGridName & "_Width", oCol.Name, oCol.Width)
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes every split size and every column width of every split, the keys that the
    ''' four-argument LoadGrid reads.
    ''' </summary>
    Public Shared Sub SaveGridEx(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid)
        Const ProcName As String = "SaveGridEx"
        Dim sNativeError As String = String.Empty
        Dim oSplit As Split
        Dim oCol As C1DisplayColumn

        Try
            For Each oSplit In oGrid.Splits
                oIni.SaveData(oGrid.Name & "_Split_Width", oSplit.Name, oSplit.SplitSize)
                For Each oCol In oSplit.DisplayColumns
                    oIni.SaveData(oGrid.Name & "_Col_Width", oCol.Name, oCol.Width)
                Next
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Checks a cell edit against the column's data type: numeric types need IsNumeric text other
    ''' than "Infinity", and Boolean needs "True" or "False" in any case; any other type passes
    ''' unchecked. On failure it cancels the update and shows a message. For example, "12.5" passes
    ''' for Decimal, while "abc" for Integer and "1" for Boolean are rejected. If an exception is
    ''' caught, the result is left at its default of False.
    ''' </summary>
    Public Shared Function ValidateGridData(e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs, nDataType As Type, sData As String) As Boolean
        Const ProcName As String = "ValidateGridData"
        Dim sNativeError As String = String.Empty

        Try
            If nDataType Is GetType(Byte) Or nDataType Is GetType(Short) Or nDataType Is GetType(Integer) Or nDataType Is GetType(Long) Or nDataType Is GetType(Single) Or nDataType Is GetType(Double) Or nDataType Is GetType(Decimal) Then
                ' "Infinity" is rejected explicitly, with a text compare, even when IsNumeric
                ' accepts it.
                If Not IsNumeric(sData) OrElse StrComp(sData, "Infinity", CompareMethod.Text) = 0 Then
                    e.Cancel = True
                    MsgBox(TL("'%1' is not a valid numeric value for '%2'.", sData, e.Column.Name), MsgBoxStyle.OkOnly, TL("Invalid Data"))
                    ValidateGridData = False
                    Exit Function
                End If
            ElseIf nDataType Is GetType(Boolean) Then
                If Not IsBool(sData) Then
                    e.Cancel = True
                    MsgBox(TL("'%1' is not a valid value for '%2'.", sData, e.Column.Name), MsgBoxStyle.OkOnly, TL("Invalid Data"))
                    ValidateGridData = False
                    Exit Function
                End If
            End If

            ValidateGridData = True

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Function

    ''' <summary>
    ''' Text compare against Boolean.TrueString and FalseString, so "TRUE" or "false" pass, while
    ''' "1", "yes" or surrounding spaces do not.
    ''' </summary>
    Private Shared Function IsBool(ByVal sData As String) As Boolean
        IsBool = (StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0) Or (StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0)
    End Function

    ''' <summary>
    ''' Sets sField to bValue on each DataTable row behind a selected grid row. Grid row numbers are
    ''' display positions and need not match table order, so each row is found again by its primary
    ''' key value. With no selected rows the key array is empty and nothing is changed.
    ''' </summary>
    Public Shared Sub SetFields(ByVal oGrid As C1TrueDBGrid, ByVal sPrimaryKeyField As String, ByVal dtData As DataTable, ByVal sField As String, ByVal bValue As Boolean)
        Const ProcName As String = "SetFields"
        Dim sNativeError As String = String.Empty

        Try
            Dim dvData As DataView
            Dim asKeys() As String
            Dim nDataRow As Integer
            Dim nSelection As Integer
            Dim nGridRow As Integer

            dvData = New DataView(dtData)

            ' Build an array of the key(s) of the selected rows in the grid data source
            ' The array uses the same order as the selected rows collection of the grid
            ReDim asKeys(oGrid.SelectedRows.Count - 1)
            For nSelection = 0 To oGrid.SelectedRows.Count - 1
                ' SelectedRows holds grid row indexes, which are turned into key text through the
                ' key column's CellValue.
                nGridRow = CInt(oGrid.SelectedRows(nSelection))
                asKeys(nSelection) = CStr(oGrid.Columns(sPrimaryKeyField).CellValue(nGridRow))
            Next

            ' Sort the data source by the key field so that it can be searched with Find.
            dvData.Sort = sPrimaryKeyField

            ' Use a find on the data source with the key(s).  This will provide the actual index in the data source.
            ' Update the row found.
            For nDataRow = 0 To asKeys.GetLength(0) - 1
                With dvData
                    Dim drv As DataRowView

                    ' nGridRow is reused here for the position in the sorted view, not a grid row;
                    ' Find returns -1 when no row has the key, and that key is skipped.
                    nGridRow = .Find(asKeys(nDataRow))
                    If (nGridRow >= 0 And nGridRow < .Count) Then
                        drv = .Item(nGridRow)
                        ' Each matched row is edited and committed on its own, so earlier rows
                        ' keep their change if a later row fails.
                        drv.BeginEdit()
                        drv.Item(sField) = bValue
                        drv.EndEdit()
                    End If
                End With
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Composite-key form of SetFields: each selected row gets an array of key values in the order
    ''' of asPrimaryKeyField, and the view is sorted on the same fields in the same order so that
    ''' Find can match the arrays.
    ''' </summary>
    Public Shared Sub SetFields(ByVal oGrid As C1TrueDBGrid, ByVal asPrimaryKeyField() As String, ByVal dtData As DataTable, ByVal sField As String, ByVal bValue As Boolean)
        Const ProcName As String = "SetFields"
        Dim sNativeError As String = String.Empty

        Try
            Dim dvData As DataView
            Dim asKeys()() As String
            Dim nDataRow As Integer
            Dim nSelection As Integer
            Dim nKey As Integer
            Dim nGridRow As Integer
            Dim sSortCriteria As String

            dvData = New DataView(dtData)

            sSortCriteria = ""

            ' Build an array of the key(s) of the selected rows in the grid data source
            ' The array uses the same order as the selected rows collection of the grid
            ReDim asKeys(oGrid.SelectedRows.Count - 1)
            For nSelection = 0 To oGrid.SelectedRows.Count - 1
                nGridRow = CInt(oGrid.SelectedRows(nSelection))

                ' Each jagged entry is sized to the number of key fields before it is filled.
                ReDim asKeys(nSelection)(asPrimaryKeyField.Length - 1)

                For nKey = 0 To asPrimaryKeyField.Length - 1
                    asKeys(nSelection)(nKey) = CStr(oGrid.Columns(asPrimaryKeyField(nKey)).CellValue(nGridRow))
                Next
            Next

            ' Sort the data source by the key fields so that it can be searched with Find.
            For nKey = 0 To asPrimaryKeyField.Length - 1
                sSortCriteria = sSortCriteria & asPrimaryKeyField(nKey) & ", "
            Next
            ' Drops the trailing ", " and lowercases the list, e.g. {"OrderId","Line"} gives
            ' "orderid, line"; at least one key field is needed, because with none the Substring
            ' length is -2 and an exception is raised.
            sSortCriteria = sSortCriteria.Substring(0, sSortCriteria.Length - 2).ToLower

            dvData.Sort = sSortCriteria

            ' Use a find on the data source with the key(s).  This will provide the actual index in the data source.
            ' Update the row found.
            For nDataRow = 0 To asKeys.GetLength(0) - 1
                With dvData
                    Dim drv As DataRowView

                    ' The String() key array is passed as Object() through array covariance, so
                    ' the multi-value Find overload compares the values field by field in sort
                    ' order.
                    nGridRow = .Find(asKeys(nDataRow))
                    If (nGridRow >= 0 And nGridRow < .Count) Then
                        drv = .Item(nGridRow)
                        drv.BeginEdit()
                        drv.Item(sField) = bValue
                        drv.EndEdit()
                    End If
                End With
            Next

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Makes a first-split column read-only and greys it with system colours; EnableColumn undoes
    ''' this.
    ''' </summary>
    Public Shared Sub DisableColumn(ByVal oGrid As C1TrueDBGrid, ByVal sColumn As String)
        Const ProcName As String = "DisableColumn"
        Dim sNativeError As String = String.Empty

        Try
            oGrid.Splits(0).DisplayColumns(sColumn).Locked = True
            oGrid.Splits(0).DisplayColumns(sColumn).Style.BackColor = SystemColors.Control
            oGrid.Splits(0).DisplayColumns(sColumn).Style.ForeColor = SystemColors.GrayText
            oGrid.Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = SystemColors.GrayText

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Restores a white background and the grid's fore colour; bEditable sets Locked separately, so
    ''' a column can look enabled yet stay read-only.
    ''' </summary>
    Public Shared Sub EnableColumn(ByVal oGrid As C1TrueDBGrid, ByVal sColumn As String, ByVal bEditable As Boolean)
        Const ProcName As String = "EnableColumn"
        Dim sNativeError As String = String.Empty

        Try
            oGrid.Splits(0).DisplayColumns(sColumn).Locked = Not bEditable
            oGrid.Splits(0).DisplayColumns(sColumn).Style.BackColor = Color.White
            oGrid.Splits(0).DisplayColumns(sColumn).Style.ForeColor = oGrid.ForeColor
            oGrid.Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = oGrid.ForeColor

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Expands or collapses every group row of the first split, meaning every row whose type is not
    ''' DataRow.
    ''' </summary>
    Public Shared Sub ExpandCollapseAll(ByVal oGrid As C1TrueDBGrid, ByVal bExpand As Boolean)
        Const ProcName As String = "ExpandCollapseAll"
        Dim sNativeError As String = String.Empty

        Try
            Dim nLoop As Integer

            With oGrid
                nLoop = 0
                ' Rows.Count is read again on each pass because expanding or collapsing a group
                ' changes the number of rows; a fixed For bound would miss or overrun rows.
                Do While nLoop < .Splits(0).Rows.Count
                    If .Splits(0).Rows(nLoop).RowType <> C1.Win.C1TrueDBGrid.RowTypeEnum.DataRow Then
                        If bExpand Then
                            .ExpandGroupRow(nLoop)
                        Else
                            .CollapseGroupRow(nLoop)
                        End If
                    End If
                    nLoop += 1
                Loop
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Shows a single-column DataView sort as the grid column's sort direction; an empty sort
    ''' string leaves the grid unchanged.
    ''' </summary>
    Public Shared Sub SetSort(ByVal dvDataView As DataView, ByVal oGrid As C1TrueDBGrid)
        Const ProcName As String = "SetSort"
        Dim sNativeError As String = String.Empty

        Try
            If (dvDataView.Sort.Length = 0) Then
                Exit Sub
            End If

            Dim eSort As C1.Win.C1TrueDBGrid.SortDirEnum
            Dim sCol As String

            If dvDataView.Sort.Trim.ToUpper.EndsWith(" DESC") Then
                eSort = C1.Win.C1TrueDBGrid.SortDirEnum.Descending
                ' Only the trailing " DESC" is cut, so a column name holding "desc" stays whole.
                ' Example: "[Name] DESC" becomes "Name" after the brackets are stripped.
                sCol = Left(dvDataView.Sort.Trim, dvDataView.Sort.Trim.Length - 5)
            Else
                eSort = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending
                ' Ascending sorts only lose an " Asc" suffix in any case, e.g. "Name ASC" becomes
                ' "Name", and a sort with no suffix stays as it is.
                sCol = Replace(dvDataView.Sort, " Asc", "", 1, -1, CompareMethod.Text)
            End If

            sCol = Replace(sCol, "[", "", 1, -1, CompareMethod.Text)
            sCol = Replace(sCol, "]", "", 1, -1, CompareMethod.Text)

            ' After the brackets are removed, sCol has to be the name of a display column in the
            ' first split.
            oGrid.Splits(0).DisplayColumns(sCol).DataColumn.SortDirection = eSort

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Adds a column index to the no-select list once, using the selection lock; presses in that
    ''' column are then ignored by MouseDown.
    ''' </summary>
    Public Sub AddColToNoSelectList(ByVal nCol As Integer)
        Const ProcName As String = "AddColToNoSelectList"
        Dim sNativeError As String = String.Empty

        Try
            With mcolSelection
                SyncLock .SyncRoot
                    If Not mcolNoSelectCols.Contains(nCol) Then
                        mcolNoSelectCols.Add(nCol)
                    End If
                End SyncLock
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Removes a column index from the no-select list if it is there, using the same lock as
    ''' AddColToNoSelectList.
    ''' </summary>
    Public Sub RemoveColToNoSelectList(ByVal nCol As Integer)
        Const ProcName As String = "RemoveColToNoSelectList"
        Dim sNativeError As String = String.Empty

        Try
            With mcolSelection
                SyncLock .SyncRoot
                    If mcolNoSelectCols.Contains(nCol) Then
                        mcolNoSelectCols.Remove(nCol)
                    End If
                End SyncLock
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the selection with the one row and also moves the grid's current row and bookmark
    ''' to it; an index outside 0..Rows.Count-1 just clears the selection. mnShiftRow is left as it
    ''' was.
    ''' </summary>
    Public Sub SelectRow(ByVal nRow As Integer)
        Const ProcName As String = "SelectRow"
        Dim sNativeError As String = String.Empty

        Try
            With mcolSelection
                SyncLock .SyncRoot
                    mcolSelection.Clear()
                    If (moGrid.Splits(0).Rows.Count > nRow) And (nRow >= 0) Then
                        mcolSelection.Add(nRow)
                        mnLastRow = nRow
                        moGrid.Row = nRow
                        moGrid.Bookmark = nRow
                    End If
                End SyncLock
            End With

            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub
    ''' <summary>
    ''' Like SelectRow, but the grid's current row and bookmark are not moved.
    ''' </summary>
    Public Sub SelectRowEx(ByVal nRow As Integer)
        Const ProcName As String = "SelectRowEx"
        Dim sNativeError As String = String.Empty

        Try
            With mcolSelection
                SyncLock .SyncRoot
                    mcolSelection.Clear()
                    If (moGrid.Splits(0).Rows.Count > nRow) And (nRow >= 0) Then
                        mcolSelection.Add(nRow)
                        mnLastRow = nRow
                    End If
                End SyncLock
            End With

            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub
    ''' <summary>
    ''' Runs during a drag past an edge: each tick scrolls one row and stretches the selection to
    ''' the row that came into view, with bForcePaint set so the grid is invalidated.
    ''' </summary>
    Private Sub moTimer_Elapsed(sender As Object, e As System.Timers.ElapsedEventArgs) Handles moTimer.Elapsed
        Const ProcName As String = "moTimer_Elapsed"
        Dim sNativeError As String = String.Empty

        Try
            ' Reads the live button state from Control.MouseButtons rather than event data, so the
            ' timer stops at the first tick after the left button is released; a right-button-only
            ' drag also stops here.
            If ((Control.MouseButtons And MouseButtons.Left) <> MouseButtons.Left) Then
                moTimer.Enabled = False
                Exit Sub
            ElseIf Not moGrid.VScrollBar.Visible Then
                moTimer.Enabled = False
                Exit Sub
            End If

            ' The first tick comes 10 ms after MouseMove starts the timer, and later ticks use
            ' this interval, e.g. CInt(1000 / 20) = 50 ms.
            moTimer.Interval = CInt(1000 / mnRowsPerSecond)
            If mbScrollDown Then
                moGrid.ScrollGrid(0, 1)
                ' Targets the last visible row, e.g. FirstRow 10 and VisibleRows 15 give row 24,
                ' so the range runs from the anchor to the bottom edge of the view.
                SetMultiRowSelection(True, moGrid.FirstRow + moGrid.VisibleRows - 1, True)
            ElseIf mbScrollUp Then
                moGrid.ScrollGrid(0, -1)
                SetMultiRowSelection(True, moGrid.FirstRow, True)
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rewrites the selection for a press on a data cell: plain clicks select one row, Ctrl toggles
    ''' a row and Shift spans from the anchor. Presses with no data source, outside a cell, in a
    ''' no-select column, or with the right button on a selected row leave the selection unchanged.
    ''' </summary>
    Public Sub MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Const ProcName As String = "MouseDown"
        Dim sNativeError As String = String.Empty

        Try
            Dim bShift As Boolean
            Dim bControl As Boolean
            Dim nRow As Integer
            Dim nCol As Integer
            Dim nPeekRow As Integer

            ' Modifier keys are read when the handler runs, not from the event arguments.
            bShift = (Control.ModifierKeys And Keys.Shift) = Keys.Shift
            bControl = (Control.ModifierKeys And Keys.Control) = Keys.Control

            ' Compared by reference, so the same MouseEventArgs delivered again by an owner that
            ' forwards the grid's MouseDown is handled only once.
            If e Is moLastMouseDown Then Exit Sub
            moLastMouseDown = e
            If moGrid.DataSource Is Nothing Then Exit Sub
            ' No action should occur if a right click happens on a row that is already selected.
            If moGrid.CellContaining(e.X, e.Y, nRow, nCol) = False Then Exit Sub
            If RightClickOnSelectedRow(e) Then Exit Sub
            ' nCol comes from CellContaining, so the no-select list holds the same column indexes
            ' that CellContaining reports.
            If mcolNoSelectCols.Contains(nCol) Then Exit Sub

            mbScrollEnabled = False
            ' Sorting stays off until MouseUp restores mbAllowSort.
            moGrid.AllowSort = False
            If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then
                bShift = False
                bControl = False
            End If
            With mcolSelection
                SyncLock .SyncRoot
                    If bShift Then
                        If Not bControl Then mcolSelection.Clear()
                        ' Inclusive range in either direction: anchor 3 and click 7 add 3..7,
                        ' click 1 adds 3,2,1; when the click is on the anchor the step is -1 and
                        ' the loop still runs once.
                        For nPeekRow = mnShiftRow To nRow Step CInt(IIf(nRow > mnShiftRow, 1, -1))
                            mcolSelection.Add(nPeekRow)
                        Next nPeekRow
                        ' Shift+Ctrl adds the range to the existing rows and moves the anchor,
                        ' while Shift alone cleared the list first and keeps the anchor for later
                        ' Shift clicks.
                        If bControl Then
                            mnShiftRow = nRow
                        End If
                    Else
                        If bControl Then
                            If mcolSelection.Contains(nRow) Then
                                mcolSelection.Remove(nRow)
                            Else
                                mcolSelection.Add(nRow)
                            End If
                            mnShiftRow = nRow
                        Else
                            mcolSelection.Clear()
                            mcolSelection.Add(nRow)
                            mnShiftRow = nRow
                        End If
                    End If
                End SyncLock
            End With
            mbScrollEnabled = True

            ' Later arrow, page and drag moves continue from the clicked row.
            mnLastRow = nRow
            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' While the left or right button is held, moving over a row extends the range in Extended
    ''' mode, and moving past the rows near an edge sets a scroll direction and starts the
    ''' drag-scroll timer.
    ''' </summary>
    Private Sub MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Const ProcName As String = "MouseMove"
        Dim sNativeError As String = String.Empty

        Try
            Dim nRow As Integer

            If moGrid.DataSource Is Nothing Then Exit Sub
            If RightClickOnSelectedRow(e) Then Exit Sub

            ' Check for automatic background highlighting and / or automatic drag scrolling
            If ((e.Button And MouseButtons.Left) = MouseButtons.Left) Or _
               ((e.Button And MouseButtons.Right) = MouseButtons.Right) Then
                ' RowContaining is negative when the pointer is not over a row, which is the only
                ' case that is checked for edge scrolling.
                nRow = moGrid.RowContaining(e.Y)
                If (nRow < 0) Then
                    If moGrid.FilterBar Then
                        ' With a filter bar the top zone covers two row heights plus 5 px to
                        ' include the header and filter bar, e.g. RowHeight 20 gives e.Y < 45.
                        mbScrollUp = (e.Y < ((moGrid.RowHeight * 2) + 5))
                    Else
                        mbScrollUp = (e.Y < 5)
                    End If

                    mbScrollDown = (e.Y > (moGrid.Size.Height - 5))

                    ' The timer is started only once per drag; AutoReset keeps it firing until
                    ' Elapsed turns it off.
                    If (mbScrollEnabled And (mbScrollDown Or mbScrollUp) AndAlso Not moTimer.Enabled) Then
                        moTimer.AutoReset = True
                        moTimer.Interval = 10
                        moTimer.Enabled = True
                    End If
                Else
                    ' Back over a row, both flags are cleared, so timer ticks stop scrolling even
                    ' though the timer stays enabled until the button is released.
                    mbScrollUp = False
                    mbScrollDown = False
                    If mnMultiSelect = enuMultiSelect.enuMultiSelectExtended Then
                        ' The whole list is rebuilt as the range from the anchor to this row, e.g.
                        ' anchor 4 and pointer on row 9 give 4..9, which drops rows that Ctrl had
                        ' added outside it.
                        SetMultiRowSelection(True, nRow)
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Ends a press: no new drag scroll can start, a running timer stops at its next tick once the
    ''' left button is up, and the grid's sorting setting is restored.
    ''' </summary>
    Public Sub MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        Const ProcName As String = "MouseUp"
        Dim sNativeError As String = String.Empty

        Try
            If moGrid.DataSource Is Nothing Then Exit Sub
            If RightClickOnSelectedRow(e) Then Exit Sub

            mbScrollEnabled = False
            UpdateRowSelections(False)
            moGrid.AllowSort = mbAllowSort

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on key release: Up and Down move one row, Home and End jump to the ends, and PageUp and
    ''' PageDown move a page or one row depending on PageOneRow, with Shift extending from the
    ''' anchor.
    ''' </summary>
    Private Sub KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        ' We'll have various things happen when the user presses arrow keys, page up, page down, through etc.
        ' Shift will be required to select multiple rows
        Const ProcName As String = "KeyUp"
        Dim sNativeError As String = String.Empty

        Try
            Dim bShift As Boolean

            bShift = (Control.ModifierKeys And Keys.Shift) = Keys.Shift

            ' With no rows or no visible rows the handler exits before KeyReleaseUp is raised.
            If moGrid.Splits(0).Rows.Count = 0 Then Exit Sub
            If moGrid.VisibleRows = 0 Then Exit Sub

            If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then
                bShift = False
            End If

            If e.KeyCode = Keys.Down Then
                MoveDownSingleRow(bShift)
            ElseIf e.KeyCode = Keys.Up Then
                MoveUpSingleRow(bShift)
            ElseIf e.KeyCode = Keys.End Then
                SetMultiRowSelection(bShift, moGrid.Splits(0).Rows.Count - 1)
            ElseIf e.KeyCode = Keys.Home Then
                SetMultiRowSelection(bShift, 0)
            ElseIf e.KeyCode = Keys.[Next] Then
                If mbPageOneRow Then
                    MoveDownSingleRow(bShift)
                Else
                    MoveDownFullPage(bShift)
                End If
            ElseIf e.KeyCode = Keys.Prior Then
                If mbPageOneRow Then
                    MoveUpSingleRow(bShift)
                Else
                    MoveUpFullPage(bShift)
                End If
            End If

            ' Raised after the selection update for any key, handled or not.
            RaiseEvent KeyReleaseUp(sender, e)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' True only for a right-button event over a row already in the selection; the mouse handlers
    ''' use it to keep the selection as it is. If an exception is caught, the result is False.
    ''' </summary>
    Private Function RightClickOnSelectedRow(ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean
        Const ProcName As String = "RightClickOnSelectedRow"
        Dim sNativeError As String = String.Empty
        Dim nGridClickedRow As Integer
        Dim bReturn As Boolean

        Try
            ' No action should occur if a right click happens on a row that is already selected.
            If (e.Button And MouseButtons.Right) = MouseButtons.Right Then
                nGridClickedRow = moGrid.RowContaining(e.Y)
                With mcolSelection
                    SyncLock .SyncRoot
                        bReturn = mcolSelection.Contains(nGridClickedRow)
                    End SyncLock
                End With
            End If

            RightClickOnSelectedRow = bReturn

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, True)
        End Try

    End Function

    ''' <summary>
    ''' Without Shift, the single selection and the anchor move to the next row. With Shift, one row
    ''' is toggled: below or at the anchor the next row is added (anchor 5, cursor 5 adds 6), and
    ''' above the anchor the cursor row is removed (anchor 5, cursor 3 removes 3, leaving 4..5). On
    ''' the last row nothing changes except the scroll and sync.
    ''' </summary>
    Private Sub MoveDownSingleRow(ByVal bShift As Boolean)
        Dim nTempIncrement As Integer

        If (mnLastRow + 1) < moGrid.Splits(0).Rows.Count Then
            nTempIncrement = CInt(IIf(mnLastRow < mnShiftRow, 0, 1))
            With mcolSelection
                SyncLock .SyncRoot
                    If bShift Then
                        If mcolSelection.Contains(mnLastRow + nTempIncrement) Then
                            mcolSelection.Remove(mnLastRow + nTempIncrement)
                        Else
                            mcolSelection.Add(mnLastRow + nTempIncrement)
                        End If
                    Else
                        mcolSelection.Clear()
                        mcolSelection.Add(mnLastRow + 1)
                        mnShiftRow = mnLastRow + 1
                    End If
                End SyncLock
            End With
            mnLastRow = mnLastRow + 1
        End If

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Mirror of MoveDownSingleRow: at or above the anchor the row above is toggled in (anchor 5,
    ''' cursor 5 adds 4), and below the anchor the cursor row is removed (anchor 5, cursor 8 removes
    ''' 8, leaving 5..7); row 0 stays where it is.
    ''' </summary>
    Private Sub MoveUpSingleRow(ByVal bShift As Boolean)
        Dim nTempIncrement As Integer

        If mnLastRow > 0 Then
            nTempIncrement = CInt(IIf(mnLastRow <= mnShiftRow, 1, 0))
            With mcolSelection
                SyncLock .SyncRoot
                    If bShift Then
                        If mcolSelection.Contains(mnLastRow - nTempIncrement) Then
                            mcolSelection.Remove(mnLastRow - nTempIncrement)
                        Else
                            mcolSelection.Add(mnLastRow - nTempIncrement)
                        End If
                    Else
                        mcolSelection.Clear()
                        mcolSelection.Add(mnLastRow - 1)
                        mnShiftRow = mnLastRow - 1
                    End If
                End SyncLock
            End With
            mnLastRow = mnLastRow - 1
        End If

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)

    End Sub

    ''' <summary>
    ''' Targets the last visible row, or one page further when the cursor is already there, clamped
    ''' to the last row; e.g. FirstRow 0, VisibleRows 10 and 35 rows give 9 from row 2, then 19 from
    ''' row 9.
    ''' </summary>
    Private Sub MoveDownFullPage(ByVal bShift As Boolean)
        Dim nEnd As Integer

        nEnd = moGrid.FirstRow + moGrid.VisibleRows - 1
        If nEnd >= moGrid.Splits(0).Rows.Count Then
            nEnd = moGrid.Splits(0).Rows.Count - 1
        End If
        If nEnd = mnLastRow Then
            nEnd = nEnd + moGrid.VisibleRows
            If nEnd >= moGrid.Splits(0).Rows.Count Then
                nEnd = moGrid.Splits(0).Rows.Count - 1
            End If
        End If

        SetMultiRowSelection(bShift, nEnd)

    End Sub

    ''' <summary>
    ''' Targets the first visible row, or one page higher when the cursor is already there; e.g.
    ''' FirstRow 20 and VisibleRows 10 give 10 from row 20, and a negative result is clamped to 0 by
    ''' SetMultiRowSelection.
    ''' </summary>
    Private Sub MoveUpFullPage(ByVal bShift As Boolean)
        Dim nEnd As Integer

        nEnd = moGrid.FirstRow
        If nEnd = mnLastRow Then
            nEnd = nEnd - moGrid.VisibleRows
        End If

        SetMultiRowSelection(bShift, nEnd)

    End Sub

    ''' <summary>
    ''' Rebuilds the list as the range from the anchor to nEnd, or just nEnd without Shift, then
    ''' makes nEnd the cursor, scrolls it into view and syncs the grid. Only negative values are
    ''' clamped, and mnShiftRow is not changed on either path.
    ''' </summary>
    Private Sub SetMultiRowSelection(ByVal bShift As Boolean, ByVal nEnd As Integer, Optional ByVal bForcePaint As Boolean = False)
        Dim nRow As Integer

        If nEnd < 0 Then
            nEnd = 0
        End If

        With mcolSelection
            SyncLock .SyncRoot
                mcolSelection.Clear()

                If bShift Then
                    For nRow = mnShiftRow To nEnd Step CInt(IIf(nEnd > mnShiftRow, 1, -1))
                        mcolSelection.Add(nRow)
                    Next
                Else
                    mcolSelection.Add(nEnd)
                End If
            End SyncLock
        End With

        mnLastRow = nEnd

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(bForcePaint)

    End Sub

    ''' <summary>
    ''' Records the sField value of each selected row, reading the rows by position in dvDataView,
    ''' so RestoreSelectionsByField can find the same rows after their positions change. For
    ''' example, selected rows 2 and 5 with IDs 17 and 42 save [17, 42]. Both locks are taken in the
    ''' same order as in RestoreSelectionsByField.
    ''' </summary>
    Public Sub SaveSelectionsByField(ByVal dvDataView As System.Data.DataView, ByVal sField As String)
        Const ProcName As String = "SaveSelectionsByField"
        Dim sNativeError As String = String.Empty
        Dim nIndex As Integer

        Try
            Dim nRow As Integer

            With mcolSelection
                SyncLock .SyncRoot
                    With mcolSavedValues
                        SyncLock .SyncRoot
                            mcolSavedValues.Clear()
                            For nIndex = 0 To mcolSelection.Count - 1
                                nRow = CInt(mcolSelection.Item(nIndex))
                                mcolSavedValues.Add(dvDataView.Item(nRow).Item(sField))
                            Next nIndex
                        End SyncLock
                    End With
                End SyncLock
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Selects every view row whose sField value equals a saved value, wherever it now sits, and
    ''' then syncs the grid; with nothing saved the current selection is kept. Matching uses
    ''' Object.Equals, so a boxed Integer 17 does not match a Long 17. The saved values stay, so
    ''' this can be called again, and the anchor and cursor are not moved.
    ''' </summary>
    Public Sub RestoreSelectionsByField(ByVal dvDataView As DataView, ByVal sField As String)
        Const ProcName As String = "RestoreSelectionsByField"
        Dim sNativeError As String = String.Empty

        Try
            If mcolSavedValues.Count <= 0 Then Exit Sub

            Dim nIndex As Integer

            With mcolSelection
                SyncLock .SyncRoot
                    mcolSelection.Clear()
                    With mcolSavedValues
                        SyncLock .SyncRoot
                            ' Search for rows that contain the saved values.  Select matches.
                            For nIndex = 0 To dvDataView.Count - 1
                                If mcolSavedValues.IndexOf(dvDataView(nIndex).Item(sField)) >= 0 Then
                                    mcolSelection.Add(nIndex)
                                End If
                            Next nIndex
                        End SyncLock
                    End With
                End SyncLock
            End With

            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the anchor and cursor to row 0 and empties the list without calling
    ''' UpdateRowSelections, so the grid keeps showing its old selection until the next sync.
    ''' </summary>
    Public Sub ClearRowSelections()
        Const ProcName As String = "ClearRowSelections"
        Dim sNativeError As String = String.Empty

        Try
            mnShiftRow = 0
            mnLastRow = 0

            With mcolSelection
                SyncLock .SyncRoot
                    mcolSelection.Clear()
                End SyncLock
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Keeps the row off the bottom line: at or past the second-to-last visible row it is scrolled
    ''' to that position (VisibleRows 10, row 9 gives FirstRow 1, showing 1..10); at or above the
    ''' first visible row it becomes the first row.
    ''' </summary>
    Public Sub MoveSelectedRowIntoView(ByVal nSelectedRow As Integer)
        Const ProcName As String = "MoveSelectedRowIntoView"
        Dim sNativeError As String = String.Empty

        Try
            With mcolSelection
                SyncLock .SyncRoot
                    If nSelectedRow >= moGrid.FirstRow + moGrid.VisibleRows - 2 Then
                        moGrid.FirstRow = nSelectedRow - moGrid.VisibleRows + 2
                    ElseIf nSelectedRow <= moGrid.FirstRow Then
                        moGrid.FirstRow = nSelectedRow
                    End If
                End SyncLock
            End With

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    ''' <summary>
    ''' Makes the grid's SelectedRows hold exactly the rows in the list, removing extra rows first
    ''' and adding missing ones second; a row listed twice is added once. SelectionChanged is raised
    ''' only when something changed, and then only after the lock is released.
    ''' </summary>
    Public Sub UpdateRowSelections(ByVal bForcePaint As Boolean)
        Const ProcName As String = "UpdateRowSelections"
        Dim sNativeError As String = String.Empty
        Dim nIndex As Integer
        Dim nRow As Integer
        Dim bChanged As Boolean

        Try
            Dim nGridRow As Integer

            With mcolSelection
                SyncLock .SyncRoot
                    ' Walking backwards means RemoveAt only shifts entries that have already been
                    ' checked.
                    For nIndex = moGrid.SelectedRows.Count - 1 To 0 Step -1
                        ' If the selected rows collection contains items not in the grid
                        ' selection collection remove them.
                        nRow = CInt(moGrid.SelectedRows(nIndex))
                        If Not mcolSelection.Contains(nRow) Then
                            nGridRow = moGrid.SelectedRows.IndexOf(nRow)
                            moGrid.SelectedRows.RemoveAt(nGridRow)
                            bChanged = True
                        End If
                    Next nIndex

                    ' If the grid selection collection contains items that are not in the selected
                    ' rows collection, add them.
                    For nIndex = 0 To mcolSelection.Count - 1
                        nRow = CInt(mcolSelection.Item(nIndex))
                        If moGrid.SelectedRows.IndexOf(nRow) < 0 Then
                            moGrid.SelectedRows.Add(nRow)
                            bChanged = True
                        End If
                    Next nIndex
                End SyncLock
            End With

            ' If the collection changed, refresh the grid to force it to repaint.  Otherwise changes in the
            ' selected rows collection will not show up until a change occurs to row or column properties.
            If bChanged Then
                If bForcePaint Then
                    moGrid.Invalidate()
                End If
                RaiseEvent SelectionChanged()
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
        End Try

    End Sub

    Public Property PageOneRow() As Boolean
        Get
            Const ProcName As String = "PageOneRow"
            Dim bReturn As Boolean
            Dim sNativeError As String = String.Empty

            Try
                bReturn = mbPageOneRow

            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeError)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeError, False)
            End Try

            PageOneRow = bReturn
        End Get
        Set(ByVal value As Boolean)
            mbPageOneRow = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed Guid for the enum's COM identity.
    ''' </summary>
    <Guid("04286C52-AA8D-4BBF-88F4-5501E5BD1D5D")> _
    Public Enum enuMultiSelect
        ''' <summary>
        ''' Neither Simple nor Extended: Shift and Ctrl clicks and keys still work, but dragging
        ''' over rows does not extend the selection.
        ''' </summary>
        enuMultiSelectNoModify
        ''' <summary>
        ''' Shift and Ctrl are ignored, so each click or key selects one row.
        ''' </summary>
        enuMultiSelectSimple
        ''' <summary>
        ''' Like NoModify, and dragging over rows also extends the range from the anchor.
        ''' </summary>
        enuMultiSelectExtended
    End Enum
End Class
