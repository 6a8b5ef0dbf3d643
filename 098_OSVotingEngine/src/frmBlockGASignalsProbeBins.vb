' Shows a grid describing what each bin of a gene means. The constructor picks one of three
' layouts, fills a DataTable with it and binds the table to tdbBins: signals 0 to 2 for a system
' gene, False and True for a boolean gene, or the ranges between consecutive boundaries in afBins.
' Only the system layout loads the Long and Short icons into fields, and the owner-draw handler
' paints them over those cells of the Signal column.
#Region " Namespaces "

Imports EldeLin

#End Region

Public Class frmBlockGASignalsProbeBins
    Inherits EldeLin.frmBase

#Region " Member Variables "

    ''' <summary>
    ''' Every column is String typed, so the bin numbers and boundaries assigned below are stored as
    ''' text.
    ''' </summary>
    Private mdtBins As DataTable
    Private moLongImage As Image
    Private moShortImage As Image

#End Region

    ''' <summary>
    ''' A system gene lists its three signals, a boolean gene False and True, and an indicator
    ''' gene the ranges between its bin boundaries.
    ''' </summary>
    Public Sub New(ByVal bSystemBased As Boolean, ByVal bBoolOperator As Boolean, ByVal afBins() As Single)
        InitializeComponent()

        mdtBins = New DataTable
        ' bSystemBased wins over bBoolOperator, and afBins is read only when both are False.
        If bSystemBased Then
            SetupSystem()
        ElseIf bBoolOperator Then
            SetupBoolean()
        Else
            SetupIndicator(afBins)
        End If
    End Sub

#Region " Private Functions "

    Private Sub SetupSystem()
        mdtBins.Columns.Add(modLocalize.TL("Bin"), Type.GetType("System.String"))
        mdtBins.Columns.Add(modLocalize.TL("Signal"), Type.GetType("System.String"))
        Dim dr As DataRow = mdtBins.NewRow
        dr(0) = 0
        ' These texts are not translated: tdbBins_OwnerDrawCell matches the exact texts Long and
        ' Short to draw icons, so changing them here stops the icons appearing.
        dr(1) = "No Signal"
        mdtBins.Rows.Add(dr)

        dr = mdtBins.NewRow
        dr(0) = 1
        dr(1) = "Long"
        mdtBins.Rows.Add(dr)

        dr = mdtBins.NewRow
        dr(0) = 2
        dr(1) = "Short"
        mdtBins.Rows.Add(dr)

        tdbBins.DataSource = mdtBins
        ' Runs after DataSource is set, so display column 1 is the Signal column that gets
        ' switched to owner draw.
        Call SetupSystemGridDrawing(tdbBins)

    End Sub

    Private Sub SetupBoolean()
        mdtBins.Columns.Add(modLocalize.TL("Bin"), Type.GetType("System.String"))
        mdtBins.Columns.Add(modLocalize.TL("Value"), Type.GetType("System.String"))
        Dim dr As DataRow = mdtBins.NewRow
        dr(0) = 0
        dr(1) = "False"
        mdtBins.Rows.Add(dr)

        dr = mdtBins.NewRow
        dr(0) = 1
        dr(1) = "True"
        mdtBins.Rows.Add(dr)

        tdbBins.DataSource = mdtBins
    End Sub

    Private Sub SetupIndicator(ByVal afBins() As Single)
        mdtBins.Columns.Add(modLocalize.TL("Bin"), Type.GetType("System.String"))
        mdtBins.Columns.Add(modLocalize.TL("Range Start"), Type.GetType("System.String"))
        mdtBins.Columns.Add(modLocalize.TL("Range End"), Type.GetType("System.String"))

        ' n boundaries give n + 1 rows, the first with no start and the last with no end; e.g.
        ' {10, 20, 30} yields blank to 10, 10 to 20, 20 to 30 and 30 to blank as bins 0 to 3.
        ' Nothing leaves only the headers.
        If Not afBins Is Nothing Then

            Dim dr As DataRow = mdtBins.NewRow
            dr(0) = 0
            dr(1) = ""
            dr(2) = afBins(0)
            ' Carries each boundary forward to become the start of the next row.
            Dim sngLastBin As Single = afBins(0)
            mdtBins.Rows.Add(dr)

            Dim iCount As Integer
            For iCount = 1 To afBins.GetUpperBound(0)
                dr = mdtBins.NewRow
                dr(0) = iCount
                dr(1) = sngLastBin
                dr(2) = afBins(iCount)
                sngLastBin = afBins(iCount)
                mdtBins.Rows.Add(dr)
            Next

            dr = mdtBins.NewRow
            ' After the loop iCount is one past the upper bound, so it numbers the open-ended last
            ' bin; with one boundary the loop body never runs and this row is bin 1.
            dr(0) = iCount
            dr(1) = sngLastBin
            dr(2) = ""
            mdtBins.Rows.Add(dr)

        End If


        tdbBins.SetDataBinding(mdtBins, "", True)
        tdbBins.DataSource = mdtBins
    End Sub

    Private Sub SetupSystemGridDrawing(ByRef tdbGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        ' Created only for its type, whose assembly holds the embedded icons.
        Dim ri As Object = New OSVotingEngineResource.VotingEngineResource
        tdbGrid.Splits(0).DisplayColumns(1).OwnerDraw = True

        Dim objStream As IO.Stream = ri.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(objStream)

        objStream = ri.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")

        moShortImage = Image.FromStream(objStream)

    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub TranslateForm()
        Me.Text = modLocalize.TL("Gene's Bins")
        cmdOK.Text = modLocalize.TL("&OK")
    End Sub

#End Region

#Region " Private Subs "

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Const sPROCEDURE_NAME As String = "cmdOK_Click"
        Dim sNativeErrorInfo As String = String.Empty

        Try
            Me.Close()
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, True)
        End Try
    End Sub

    Private Sub tdbBins_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbBins.OwnerDrawCell
        Const sPROCEDURE_NAME As String = "tdbBins_OwnerDrawCell"
        Dim sNativeErrorInfo As String = String.Empty

        Try
            ' Only Long and Short cells are marked Handled; other cells are drawn by the grid as
            ' usual. The cell is filled with its style's back color, then the icon is drawn 2
            ' pixels in from the top-left corner, in place of the text.
            If e.Col = 1 And (e.Text = "Long" Or e.Text = "Short") Then
                e.Handled = True
                Dim oSolidBrush As New SolidBrush(e.Style.BackColor)
                e.Graphics.FillRectangle(oSolidBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

                If e.Text = "Long" Then
                    e.Graphics.DrawImage(moLongImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                Else
                    e.Graphics.DrawImage(moShortImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If
                oSolidBrush.Dispose()
            End If
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, True)
        End Try
    End Sub
#End Region

End Class
