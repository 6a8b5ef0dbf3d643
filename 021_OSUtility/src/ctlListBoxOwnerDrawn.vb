
''' <summary>
''' Shows a list of owner-drawn rows: text rows split into fixed-width columns, horizontal separator
''' lines, and blank spacer rows. Each Add overload wraps its arguments in a private
''' CListBoxOwnerDrawn item that owns its own font, and stores that item in the lstOwnerDrawn list
''' box. The list box then raises MeasureItem and DrawItem for each row, and the handlers pass the
''' work to the item. They also pass the margins and column widths held by this control, so those
''' settings are read at paint time and are not stored per row. Clear disposes items as it removes
''' them, and ToString flattens all rows to text, one row per line.
''' </summary>
<System.Runtime.InteropServices.Guid("ACBD50AE-8F00-46D4-A218-D800CBB31BB5")> Public Class ctlListBoxOwnerDrawn
    Inherits EldeLin.ctlBase
    Implements EldeLin.IOTListBoxOwnerDrawn

    ''' <summary>
    ''' Left indent in pixels for every row. Text starts this far right of the item bounds, and
    ''' separator lines start here too. The value is read at each DrawItem, so a change shows on the
    ''' next repaint.
    ''' </summary>
    Private mnLeftMargin As Int32
    ''' <summary>
    ''' Right indent in pixels. It shrinks the single auto-width text column and pulls in the right
    ''' end of separator lines.
    ''' </summary>
    Private mnRightmargin As Int32
    ''' <summary>
    ''' Per-column text widths in pixels, grown through the default ColumnWidth property. While it
    ''' is Nothing or empty, text rows draw only their first string across the full row width.
    ''' </summary>
    Private manColumnWidth() As Int32

    ''' <summary>
    ''' One list box row. It holds its kind, its strings, a font and a colour, and knows how to
    ''' measure, draw and flatten itself. It disposes the font it was given, so every caller hands
    ''' it a font instance that nothing else uses.
    ''' </summary>
    Private Class CListBoxOwnerDrawn
        Implements IDisposable

        ''' <summary>
        ''' Row kind. It chooses the branch taken in Draw, MeasureItem and ToString.
        ''' </summary>
        Private mnType As EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn
        ''' <summary>
        ''' Column strings for enuText rows only. For the other kinds it stays Nothing.
        ''' </summary>
        Private masText() As String
        Private moFont As System.Drawing.Font
        ''' <summary>
        ''' Used as the brush colour for text and the pen colour for lines. The font-only
        ''' constructor leaves it at black.
        ''' </summary>
        Private moColor As System.Drawing.Color = Color.Black

        ''' <summary>
        ''' Releases the row's font. Clear calls this only after the row has left the list box, so
        ''' the font is not disposed while the row can still be painted.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            If moFont IsNot Nothing Then Call moFont.Dispose()
            moFont = Nothing
        End Sub

        Public Sub New(ByVal nType As EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn, ByVal oFont As System.Drawing.Font)
            ' For nType Blank, Horizontal_Line, Double_Horizontal_Line or Line. only
            Select Case nType
                ' These three kinds fall through and are accepted. enuText falls to Case Else and
                ' throws, because this constructor sets no strings for Draw to read.
                Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty, EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf, EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine
                Case Else
                    Throw New System.ArgumentException("Constructor not supported for type (" & CInt(nType) & ")!")
            End Select
            moFont = oFont
            mnType = nType
        End Sub

        ''' <summary>
        ''' The kind is not checked here. Every Add overload that uses this constructor passes
        ''' enuText together with a one- or two-element string array.
        ''' </summary>
        Public Sub New(ByVal nType As EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn, ByVal oFont As System.Drawing.Font, ByVal oColor As System.Drawing.Color, ByVal asText() As String)
            mnType = nType
            moFont = oFont
            moColor = oColor
            masText = asText
        End Sub

        Public Sub Draw(ByVal e As System.Windows.Forms.DrawItemEventArgs, ByVal nLeftMargin As Int32, ByVal nRightMargin As Int32, ByVal nControlWidth As Int32, ByVal anColumnWidth() As Int32)
            ' Debug.Assert only runs in debug builds. In practice the DrawItem handler has already
            ' rejected indexes outside the list.
            System.Diagnostics.Debug.Assert(e.Index >= 0)
            Dim sErrorNativeCallStack As String = String.Empty
            ' Only exceptions for which FilterNativeException returns True enter the Catch and get
            ' logged. Any other exception leaves this method and goes to the caller.
            Try
                Dim nIndex As Int32
                Select Case mnType
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText
                        Dim oBrush As System.Drawing.Brush
                        oBrush = New System.Drawing.SolidBrush(moColor)
                        Dim onRect As System.Drawing.RectangleF
                        Dim nColumns As Int32
                        Dim bAutoWidth As Boolean
                        ' Auto width applies when no widths have been set through ColumnWidth.
                        bAutoWidth = anColumnWidth Is Nothing OrElse anColumnWidth.Length = 0
                        If bAutoWidth Then
                            ' In auto width only masText(0) is drawn. A second string added by the
                            ' two-text Add overloads does not appear.
                            nColumns = 1
                        Else
                            ' With widths set, the number of columns drawn is the number of
                            ' widths, but never more than the number of strings the row holds.
                            nColumns = Math.Min(anColumnWidth.Length, masText.Length)
                        End If
                        ' Columns start at the item's left edge plus the left margin and at the
                        ' item's top. Each column then steps right by the width of the one before.
                        onRect.Location = New System.Drawing.PointF(e.Bounds.X + nLeftMargin, e.Bounds.Top)
                        For nIndex = 0 To nColumns - 1
                            If bAutoWidth Then
                                ' Example: bounds X 0, width 200, margins 5 and 5. The string is
                                ' laid out in a 190-pixel box starting at x 5.
                                onRect.Size = New System.Drawing.SizeF(e.Bounds.Width - nLeftMargin - nRightMargin, e.Bounds.Height)
                            Else
                                ' Example: widths {80, 60}, left margin 5, two strings. The first
                                ' string goes at x 5, 80 wide, and the second at x 85, 60 wide.
                                ' The right margin is not used in this mode.
                                onRect.Size = New System.Drawing.SizeF(anColumnWidth(nIndex), e.Bounds.Height)
                            End If
                            e.Graphics.DrawString(masText(nIndex), moFont, oBrush, onRect)
                            onRect.Location = New System.Drawing.PointF(onRect.Location.X + onRect.Size.Width, onRect.Location.Y)
                        Next
                        oBrush.Dispose()
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine
                        Dim oPen As System.Drawing.Pen
                        oPen = New Pen(moColor)
                        ' The line runs along the item's top edge. It ends at the list box width
                        ' minus the right margin, not at the item bounds, so it follows the
                        ' control's current width.
                        e.Graphics.DrawLine(oPen, nLeftMargin + e.Bounds.Left, e.Bounds.Top, nControlWidth - nRightMargin, e.Bounds.Top)
                        oPen.Dispose()
                    ' Empty kinds draw nothing, and the background is not painted by this method
                    ' either, so these rows only add vertical space.
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, True)
            End Try
        End Sub

        ''' <summary>
        ''' The list box raises MeasureItem only in variable-height owner-draw mode. The heights
        ''' come from the row's own font, so rows with larger fonts get taller.
        ''' </summary>
        Public Sub MeasureItem(ByVal e As System.Windows.Forms.MeasureItemEventArgs)
            Dim sErrorNativeCallStack As String = String.Empty
            Try
                Select Case mnType
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText
                        ' "Testq" has a descender, so the measured height covers letters that drop
                        ' below the baseline. ItemHeight is an Integer, so the Single height is
                        ' rounded when assigned, for example 15.3 to 15.
                        e.ItemHeight = e.Graphics.MeasureString("Testq", moFont).Height
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine
                        ' Separator rows are a quarter of a text row. For example, 15.3 / 4 =
                        ' 3.825, which rounds to 4.
                        e.ItemHeight = e.Graphics.MeasureString("Testq", moFont).Height / 4
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf
                        ' enuEmptyHalf gets the full text-row height, while enuEmpty below gets
                        ' half.
                        e.ItemHeight = e.Graphics.MeasureString("Testq", moFont).Height
                    Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty
                        ' For example, 15.3 / 2 = 7.65, which rounds to 8.
                        e.ItemHeight = e.Graphics.MeasureString("Testq", moFont).Height / 2
                End Select
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, True)
            End Try
        End Sub

        ''' <summary>
        ''' Flattens one row. Text columns are joined with the delimiter, with none after the last.
        ''' For example, {"A", "B"} with ", " gives "A, B". Lines become a row of underscores, and
        ''' empty kinds become empty strings.
        ''' </summary>
        Public Overloads Function ToString(ByVal sDelimiter As String) As String
            Dim sText As String = ""
            Dim nIndex As Int32
            Select Case mnType
                Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText
                    For nIndex = 0 To masText.Length - 1
                        sText = sText & masText(nIndex)
                        If nIndex < masText.Length - 1 Then sText = sText & sDelimiter
                    Next
                    ToString = sText
                Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuLine
                    ToString = "_______________"
                Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmptyHalf
                    ToString = ""
                Case EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuEmpty
                    ToString = ""
                Case Else
                    ' Reached only for kinds not listed above, which the font-only constructor
                    ' would already have rejected.
                    ToString = "Unknown type(" & CInt(mnType) & ")"
            End Select
        End Function
    End Class

    Public Sub Clear() Implements EldeLin.IOTListBoxOwnerDrawn.Clear
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' BeginUpdate stops repainting while many rows are removed. It is paired with the
            ' EndUpdate after the loop.
            Me.lstOwnerDrawn.BeginUpdate()
            Do While Me.lstOwnerDrawn.Items.Count > 0
                ' The item is read before RemoveAt, so the reference survives the removal and can
                ' then be disposed.
                Dim oListBox As CListBoxOwnerDrawn = Me.lstOwnerDrawn.Items(0)
                Me.lstOwnerDrawn.Items.RemoveAt(0)
                ' Disposing after removal frees each row's font without the list box painting a
                ' row whose font is gone.
                oListBox.Dispose()
            Loop
            Me.lstOwnerDrawn.EndUpdate()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Callers adding many rows can wrap their Add calls in BeginUpdate and EndUpdate, so the list
    ''' box repaints once instead of per row.
    ''' </summary>
    Public Sub BeginUpdate() Implements EldeLin.IOTListBoxOwnerDrawn.BeginUpdate
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            Me.lstOwnerDrawn.BeginUpdate()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub EndUpdate() Implements EldeLin.IOTListBoxOwnerDrawn.EndUpdate
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            Me.lstOwnerDrawn.EndUpdate()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal nType As EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' Each row gets its own clone of the control font because the row disposes its font.
            ' Passing Me.Font itself would dispose the control's font when the row is cleared.
            ' Passing enuText here ends in the constructor's ArgumentException.
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(nType, CType(Me.Font.Clone, System.Drawing.Font)))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal sText As String) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' ForeColor is copied as it is now. Changing the control's colour later does not
            ' recolour rows that already exist.
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText, CType(Me.Font.Clone, System.Drawing.Font), Me.ForeColor, New String() {sText}))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal sText1 As String, ByVal sText2 As String) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText, CType(Me.Font.Clone, System.Drawing.Font), Me.ForeColor, New String() {sText1, sText2}))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal oColor As Color) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' A new Font built from the control font with another style. The row owns it just like
            ' a clone.
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText, New System.Drawing.Font(Me.Font, nFontStyle), oColor, New String() {sText1, sText2}))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal nFontStyle As System.Drawing.FontStyle, ByVal fFontSize As Single, ByVal oColor As Color) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' Only the family is taken from the control font. Size and style come from the
            ' arguments.
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText, New System.Drawing.Font(Me.Font.FontFamily, fFontSize, nFontStyle), oColor, New String() {sText1, sText2}))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Sub Add(ByVal sText1 As String, ByVal sText2 As String, ByVal oFont As Font, ByVal oColor As Color) Implements EldeLin.IOTListBoxOwnerDrawn.Add
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' The caller's font is cloned, so the caller keeps ownership of oFont and may dispose
            ' it while the row keeps its own copy.
            Me.lstOwnerDrawn.Items.Add(New CListBoxOwnerDrawn(EldeLin.IOTListBoxOwnerDrawn.enuOwnerDrawn.enuText, CType(oFont.Clone, System.Drawing.Font), oColor, New String() {sText1, sText2}))
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Sub

    Public Property LeftMargin() As Integer
        Get
            Dim sErrorNativeCallStack As String = String.Empty
            Try
                Return mnLeftMargin
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnLeftMargin = value
        End Set
    End Property

    Public Property RightMargin() As Integer
        Get
            Dim sErrorNativeCallStack As String = String.Empty
            Try
                Return mnRightmargin
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnRightmargin = value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so the control can be indexed directly by column number. Reading a column
    ''' that has not been set reaches the Catch only when the filter accepts the exception.
    ''' </summary>
    Default Public Property ColumnWidth(ByVal nColumn As Int32) As Integer
        Get
            Dim sErrorNativeCallStack As String = String.Empty
            Try
                Return manColumnWidth(nColumn)
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            ' ReDim Preserve sizes the array to nColumn + 1. For example, setting column 2 first
            ' gives three widths, with columns 0 and 1 at 0. Setting a lower index afterwards
            ' shrinks the array and drops the higher widths.
            ReDim Preserve manColumnWidth(nColumn)
            manColumnWidth(nColumn) = value
        End Set
    End Property

    Protected Overrides Sub TranslateForm()

    End Sub

    Public Overrides Function ToString() As String
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' Uses ", " as the default column separator.
            ToString = ToString(", ")
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Function

    Public Overloads Function ToString(ByVal sDelimiter As String) As String
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            Dim oItem As CListBoxOwnerDrawn
            Dim sText As String = ""
            For Each oItem In Me.lstOwnerDrawn.Items
                ' Every row, including the last, is followed by vbNewLine. For example, a
                ' two-string row and a line give "A, B", a newline, the underscores and another
                ' newline.
                sText = sText & oItem.ToString(sDelimiter) & vbNewLine
            Next
            ToString = sText
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, False)
        End Try
    End Function

    Private Sub lstOwnerDrawn_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles lstOwnerDrawn.DrawItem
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' The list box can raise DrawItem with Index -1, for example when it has no items.
            ' Such calls are ignored here before any item is cast.
            If e.Index < 0 OrElse e.Index >= Me.lstOwnerDrawn.Items.Count Then
                Exit Sub
            End If
            ' The list box width is passed as well so that separator lines can stretch to the
            ' control's right edge, less the right margin.
            Call CType(Me.lstOwnerDrawn.Items(e.Index), CListBoxOwnerDrawn).Draw(e, mnLeftMargin, mnRightmargin, Me.lstOwnerDrawn.Width, manColumnWidth)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, True)
        End Try
    End Sub

    Private Sub lstOwnerDrawn_MeasureItem(ByVal sender As Object, ByVal e As System.Windows.Forms.MeasureItemEventArgs) Handles lstOwnerDrawn.MeasureItem
        Dim sErrorNativeCallStack As String = String.Empty
        Try
            ' Same guard as DrawItem, so only existing rows are measured.
            If e.Index < 0 OrElse e.Index >= Me.lstOwnerDrawn.Items.Count Then
                Exit Sub
            End If
            ' The row sets e.ItemHeight from its kind and font. If nothing is set, the list box
            ' keeps its default height.
            Call CType(Me.lstOwnerDrawn.Items(e.Index), CListBoxOwnerDrawn).MeasureItem(e)
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sErrorNativeCallStack)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sErrorNativeCallStack, True)
        End Try
    End Sub
End Class
