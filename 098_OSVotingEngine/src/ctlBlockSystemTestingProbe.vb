' A user control that lists, in a grid, the voting signals from each track that fall in a window
' of records ending at nRec, and draws long or short icons in the signal column. SetupVoteProbe
' builds a fresh table and then calls the three setup steps in a fixed order. SetupGridColumns
' binds the columns, and SetupGridDrawing then marks column 1 for owner drawing and loads the two
' icons. LoadGrid then adds the rows. The OwnerDrawCell handler matches the "1" or "-1" text that
' LoadGrid writes and paints the icons loaded earlier.
Option Strict On
Option Explicit On

#Region " Imports "

Imports EldeLin.modLocalize
Imports EldeLin
Imports EldeLin.modAnalysis
Imports OSUtility

#End Region

Friend Class ctlBlockSystemTestingProbe
    Inherits EldeLin.ctlBase

#Region " Declarations "

    ''' <summary>
    ''' This table backs the grid and is recreated on each SetupVoteProbe call, so rows from an
    ''' earlier probe never carry over.
    ''' </summary>
    Private moSystemsData As DataTable
    ''' <summary>
    ''' These icons are loaded by SetupGridDrawing and drawn by OwnerDrawCell in place of the signal
    ''' text.
    ''' </summary>
    Private moLongImage As Image
    Private moShortImage As Image
#End Region

#Region " TranslateForm "

    Protected Overrides Sub TranslateForm()
    End Sub

#End Region

#Region " Methods "

    Public Sub SetupVoteProbe(ByVal oSignals As CVotingSignalsBase, _
                            ByVal dBTEndDate As Date, _
                            ByVal oDP As CNSDPBase, _
                            ByVal nRec As Integer, _
                            ByVal nLookBack As Integer)
        Dim oPeriod As OSUtility.CPeriod

        moSystemsData = New DataTable

        oPeriod = New OSUtility.CPeriod(oDP.Periodicity, oDP.Compression)

        ' The columns must be bound first, because SetupGridDrawing sets OwnerDraw on display
        ' column 1.
        SetupGridColumns(nLookBack)
        SetupGridDrawing()
        LoadGrid(oDP, oSignals, dBTEndDate, nRec, oPeriod, nLookBack)

    End Sub

    Private Sub SetupGridColumns(ByVal nLookBack As Integer)
        moSystemsData.Columns.Add(TL("System"), Type.GetType("System.String"))
        moSystemsData.Columns.Add(TL("Signal"), Type.GetType("System.String"))
        ' The Date column exists only when the window is wider than the single record nRec.
        If nLookBack <> 0 Then
            moSystemsData.Columns.Add(TL("Date"), Type.GetType("System.DateTime"))
        End If

        Me.tdbSystems.DataSource = moSystemsData
        ' The widths are set by position, so display column 2 is touched only when the Date column
        ' was added.
        Me.tdbSystems.Splits(0).DisplayColumns(0).Width = 215
        Me.tdbSystems.Splits(0).DisplayColumns(1).Width = 30
        If nLookBack <> 0 Then
            Me.tdbSystems.Splits(0).DisplayColumns(2).Width = 100
        End If

    End Sub

    Private Sub SetupGridDrawing()
        Dim oRM As Object = New OSVotingEngineResource.VotingEngineResource
        Me.tdbSystems.Splits(0).DisplayColumns(1).OwnerDraw = True

        Dim str As IO.Stream = oRM.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(str)

        str = oRM.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(str)
    End Sub

    Private Sub LoadGrid(ByVal oDP As CNSDPBase, _
                           ByVal oSignals As CVotingSignalsBase, _
                           ByVal dBTEndDate As Date, _
                           ByVal nRec As Integer, _
                           ByVal oPeriod As CPeriod, _
                           ByVal nLookBack As Integer)

        Dim nTrack As Integer
        Dim nIndex As Integer
        Dim nRow As DataRow
        Dim nSignal As Integer
        Dim oTrack As CVotingSignals.TypeTrack

        ' A TypeTrack is built for each track at this periodicity and compression, as of the
        ' back-test end date.
        For nTrack = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1
            oTrack = New CVotingSignals.TypeTrack(oSignals, nTrack, dBTEndDate, oPeriod)

            For nSignal = 0 To oTrack.nNumSignals - 1
                ' Is it for a rec after (nRec - nLookBack) and before/on nRec?
                If oTrack.anRec(nSignal) >= nRec - nLookBack And oTrack.anRec(nSignal) <= nRec Then
                    ' Signals whose sign is zero are skipped, so every added row is either long or
                    ' short.
                    If CInt(SigSign(oTrack.anSig(nSignal))) <> 0 Then
                        nRow = moSystemsData.NewRow
                        nRow(0) = oTrack.sSystem
                        ' The cell text starts empty. Only the exact strings "1" and "-1" are
                        ' recognised by OwnerDrawCell.
                        nRow(1) = ""
                        If SigSign(oTrack.anSig(nSignal)) = enuSigSign.enuLong Then
                            nRow(1) = "1"
                        End If
                        If SigSign(oTrack.anSig(nSignal)) = enuSigSign.enuShort Then
                            nRow(1) = "-1"
                        End If
                        If nLookBack <> 0 Then
                            nRow(2) = oDP.Date(oTrack.anRec(nSignal))
                        End If
                        moSystemsData.Rows.Add(nRow)
                    End If

                ElseIf oTrack.anRec(nSignal) > nRec Then
                    Exit For
                End If
            Next
        Next

    End Sub

    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbSystems.OwnerDrawCell

        Dim sSection As String = String.Empty

        Try
            Dim oBackBrush As SolidBrush = New SolidBrush(e.Style.BackColor)
            Dim oForeBrush As SolidBrush = New SolidBrush(e.Style.ForeColor)
            Dim oImage As Image = Nothing

            ' Only cells holding "1" or "-1" are marked handled. Any other cell is drawn by the
            ' grid itself.
            Select Case e.Text
                Case "1"
                    oImage = moLongImage
                    e.Handled = True
                Case "-1"
                    oImage = moShortImage
                    e.Handled = True
            End Select

            If e.Handled Then
                ' The background is filled first so the icon covers the cell text. The icon is
                ' drawn 2 pixels in from the top-left corner.
                e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                If Not oImage Is Nothing Then
                    e.Graphics.DrawImage(oImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If
            End If

            oBackBrush.Dispose()
            oForeBrush.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sSection)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sSection, True)
        End Try
    End Sub

#End Region

End Class
