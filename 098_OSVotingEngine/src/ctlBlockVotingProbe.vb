' Shows how block voting reached its result for one record: a grid with one row per source listing
' the signal found inside a lookback window, counts of sources, longs and shorts, and text plus an
' icon for the voting method and the conflict resolution. SetupVoteProbe is the entry point and
' runs every step in order. SetupGridDrawing loads four icons into fields that SetupVotingMethod,
' SetupConflictRes and the owner-draw handler all read, so it has to run before them. The grid
' stores a signal as the text "1" or "-1", and the owner-draw handler paints the long or short
' icon in its place.
Imports EldeLin
Imports EldeLin.modLocalize
Imports OSUtility.modSignals
Imports EldeLin.modOTError

Friend Class ctlBlockVotingProbe
    Inherits EldeLin.ctlBase

    ''' <summary>
    ''' Set only by SetupGridDrawing and Nothing before it runs, so any code that assigns or draws
    ''' these images depends on that call having happened first.
    ''' </summary>
    Private moCheckImage As Image
    Private moXImage As Image
    Private moLongImage As Image
    Private moShortImage As Image

    ''' <summary>
    ''' Input carried from the voting engine: LoadGrid reads atData entries 0 to nSources - 1, so
    ''' atData needs at least nSources elements; nVoteMethodSig and nConflictResSig are the
    ''' resulting directions that decide which icons are shown.
    ''' </summary>
    Friend Structure tVotingProbe
        Dim nSources As Integer
        Dim nLongs As Int16
        Dim nShorts As Integer
        Dim nVoteMethodSig As enuSigSign
        Dim nConflictResSig As enuSigSign
        Dim atData() As CBlockVoting.TypeVoteData
    End Structure

    ''' <summary>
    ''' Localizes the three frame captions; the labels are localized where their text is built.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        fraSignals.Text = TL("Signals")
        fraVotingMethod.Text = TL("Voting Method")
        fraConflictResolution.Text = TL("Conflict Resolution")
    End Sub

    ''' <summary>
    ''' The order matters: the columns must exist before SetupGridDrawing marks column 3 as
    ''' owner-drawn, and the icons must be loaded before SetupVotingMethod and SetupConflictRes
    ''' assign them.
    ''' </summary>
    Friend Sub SetupVoteProbe(ByVal tVotingProbe As tVotingProbe, ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer, _
                               ByVal nTolerance As Integer, ByVal nVoteMethod As CBlockVoting.enuVoteMethod, _
                               ByVal fVotePct As Single, ByVal nConflictRes As CBlockVoting.enuConflictResolution, ByVal fConflictPct As Single)

        Dim dt As New DataTable

        SetupGridColumns(dt, Me.tdbVotedSignals)
        SetupGridDrawing(Me.tdbVotedSignals)
        LoadGrid(tVotingProbe, oDP, dt, nRec, nTolerance)
        SetupVotingMethod(tVotingProbe, nVoteMethod, fVotePct)
        SetupConflictRes(tVotingProbe, nConflictRes, fConflictPct)
        lblLookbackPeriod.Text = TL("Lookback Period: " & nTolerance)
    End Sub

    ''' <summary>
    ''' LoadGrid and the width settings address these columns by position (0 Block, 1 System, 2
    ''' Advisor, 3 Signal, 4 Date), so adding or reordering columns shifts every index. Signal is a
    ''' string column so the owner-draw handler can compare the cell text with "1" and "-1".
    ''' </summary>
    Public Sub SetupGridColumns(ByRef oSystemsData As System.Data.DataTable, ByRef tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        'add columns to the data table

        oSystemsData.Columns.Add(TL("Block"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(TL("System"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(TL("Advisor"), Type.GetType("System.Int32"))
        oSystemsData.Columns.Add(TL("Signal"), Type.GetType("System.String"))
        oSystemsData.Columns.Add(TL("Date"), Type.GetType("System.DateTime"))

        'assign the data table as the source to the true dbgrid control
        tdbSystems.DataSource = oSystemsData


        'format column specs
        tdbSystems.Splits(0).DisplayColumns(0).Width = 87
        tdbSystems.Splits(0).DisplayColumns(1).Width = 87
        tdbSystems.Splits(0).DisplayColumns(2).Width = 54
        tdbSystems.Splits(0).DisplayColumns(3).Width = 51
        tdbSystems.Splits(0).DisplayColumns(4).Width = 45
    End Sub

    Public Sub SetupGridDrawing(ByRef tdbSystems As C1.Win.C1TrueDBGrid.C1TrueDBGrid)
        ' This instance is used only to reach its assembly, which holds the embedded icon streams.
        Dim oResource As Object = New OSVotingEngineResource.VotingEngineResource()
        Dim fs As IO.Stream

        ' Only the Signal column is owner-drawn; the other columns keep the grid's default
        ' painting.
        tdbSystems.Splits(0).DisplayColumns(3).OwnerDraw = True
        fs = oResource.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Check.ico")
        moCheckImage = Image.FromStream(fs)

        fs = oResource.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        moXImage = Image.FromStream(fs)

        fs = oResource.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(fs)

        fs = oResource.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(fs)
    End Sub

    ''' <summary>
    ''' Adds one row per source and walks that source's signals. Each signal whose record lies in
    ''' the window nRec - nTolerance to nRec overwrites the same row cells, so the row ends up
    ''' showing the last signal in the window. For example, with nRec = 100 and nTolerance = 5,
    ''' signals at records 97 and 99 both qualify and the row keeps the values for 99.
    ''' </summary>
    Private Sub LoadGrid(ByVal tVotingProbe As tVotingProbe, ByVal oDP As EldeLin.CNSDPBase, ByRef oSystemsData As System.Data.DataTable, ByVal nRec As Integer, ByVal nTolerance As Integer)
        Dim oNewRow As DataRow
        Dim i As Integer
        Dim j As Integer

        For i = 0 To tVotingProbe.nSources - 1
            oNewRow = oSystemsData.NewRow()
            oNewRow(0) = tVotingProbe.atData(i).sBlock
            ' The source name is written only when there are no long scores; when scores exist,
            ' the Advisor column is filled instead and System stays empty.
            If tVotingProbe.atData(i).anLongScore Is Nothing Then
                oNewRow(1) = tVotingProbe.atData(i).sSource
            End If

            For j = 0 To tVotingProbe.atData(i).nNumSig - 1
                If tVotingProbe.atData(i).anRec(j) >= nRec - nTolerance And tVotingProbe.atData(i).anRec(j) <= nRec Then
                    If tVotingProbe.atData(i).anLongScore IsNot Nothing Then
                        oNewRow(2) = tVotingProbe.atData(i).anLongScore(j)
                    End If
                    ' A signal that is neither long nor short leaves column 3 as an earlier
                    ' matching signal set it, or empty.
                    If SigSign(tVotingProbe.atData(i).anSig(j)) = enuSigSign.enuLong Then
                        oNewRow(3) = "1"
                    End If
                    If SigSign(tVotingProbe.atData(i).anSig(j)) = enuSigSign.enuShort Then
                        oNewRow(3) = "-1"
                    End If
                    oNewRow(4) = oDP.Date(tVotingProbe.atData(i).anRec(j))
                ElseIf tVotingProbe.atData(i).anRec(j) > nRec Then
                    Exit For
                End If
            Next j
            oSystemsData.Rows.Add(oNewRow)
        Next i

        ' In VB, + binds tighter than &, so the total shown is nLongs + nShorts added as numbers,
        ' not the source count.
        lblNumSignals.Text = TL("# of Signals: " & tVotingProbe.nLongs + tVotingProbe.nShorts)
        lblNumLongs.Text = TL("# of Long Signals: " & tVotingProbe.nLongs)
        lblNumShorts.Text = TL("# of Short Signals: " & tVotingProbe.nShorts)
        LblNumSources.Text = TL("# of Sources: " & tVotingProbe.nSources)
    End Sub

    Private Sub SetupVotingMethod(ByVal tVotingProbe As tVotingProbe, ByVal nVoteMethod As CBlockVoting.enuVoteMethod, ByVal fVotePct As Single)
        Dim fPercent As Single
        Dim sLongOrShort As String = ""

        If nVoteMethod = CBlockVoting.enuVoteMethod.enuAll Then
            lblVotingMethod.Text = EldeLin.modLocalize.TL("All inputs below Signal Line must fire " & "Long (or Short)")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuPercent Then
            ' Chooses the side with the larger share of sources. For example, with 10 sources, 3
            ' longs and 6 shorts, the share is first 30% Long and then becomes 60% Short. The
            ' comparison is strict, so equal shares stay Long. With no longs and no shorts,
            ' sLongOrShort stays empty and the bracketed part is left out.
            If tVotingProbe.nLongs > 0 Then sLongOrShort = "Long" : fPercent = tVotingProbe.nLongs / tVotingProbe.nSources
            If fPercent < CSng(tVotingProbe.nShorts / tVotingProbe.nSources) Then sLongOrShort = "Short" : fPercent = tVotingProbe.nShorts / tVotingProbe.nSources
            lblVotingMethod.Text = EldeLin.modLocalize.TL("At Least " & Math.Round(fVotePct * 100, 2) & "% ")
            If sLongOrShort <> "" Then _
                lblVotingMethod.Text = lblVotingMethod.Text & modLocalize.TL("(" & Math.Round(fPercent * 100, 2) & "% " & sLongOrShort & ") ")
            lblVotingMethod.Text = lblVotingMethod.Text & modLocalize.TL("of all inputs below the Signal Line must" & " fire Long (or Short)")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuBestRank Then
            lblVotingMethod.Text = modLocalize.TL("Best signal according to Rank")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuBestScore Then
            lblVotingMethod.Text = modLocalize.TL("Best signal according to Score")
        ElseIf nVoteMethod = CBlockVoting.enuVoteMethod.enuAny Then
            lblVotingMethod.Text = modLocalize.TL("Majority of Longs (or Shorts)")
        End If


        ' The X icon appears only when no direction came out but at least one signal existed;
        ' otherwise the picture is left as it was.
        If tVotingProbe.nVoteMethodSig = (OSUtility.modSignals.enuSigSign.enuLong) Then

            picVotingMethod.Image = moLongImage
        ElseIf tVotingProbe.nVoteMethodSig = (OSUtility.modSignals.enuSigSign.enuShort) Then

            picVotingMethod.Image = moShortImage
        ElseIf tVotingProbe.nVoteMethodSig = (OSUtility.modSignals.enuSigSign.enuNone) And _
            (tVotingProbe.nLongs <> 0 Or tVotingProbe.nShorts <> 0) Then
            picVotingMethod.Image = moXImage
        End If
    End Sub

    Private Sub SetupConflictRes(ByVal tVotingProbe As tVotingProbe, ByVal nConflictRes As CBlockVoting.enuConflictResolution, ByVal fConflictPct As Single)
        Dim fPercent As Single
        Dim sLongOrShort As String = ""

        If nConflictRes = CBlockVoting.enuConflictResolution.enuIgnore Then
            lblConflictResolution.Text = EldeLin.modLocalize.TL("Generate signals anyway (ignore the conflict)")
        ElseIf nConflictRes = CBlockVoting.enuConflictResolution.enuNoSignal Then
            lblConflictResolution.Text = EldeLin.modLocalize.TL("Do not generate a signal")
        ElseIf nConflictRes = CBlockVoting.enuConflictResolution.enuPercent Then
            ' The share here counts only long and short signals, not sources. For example, with 3
            ' longs, 1 short and a Long result, 3 / 4 shows as 75% Long.
            If tVotingProbe.nConflictResSig = (OSUtility.modSignals.enuSigSign.enuLong) Then _
                fPercent = tVotingProbe.nLongs / (tVotingProbe.nLongs + tVotingProbe.nShorts) : sLongOrShort = "Long"
            If tVotingProbe.nConflictResSig = (OSUtility.modSignals.enuSigSign.enuShort) Then _
                fPercent = tVotingProbe.nShorts / (tVotingProbe.nLongs + tVotingProbe.nShorts) : sLongOrShort = "Short"
            lblConflictResolution.Text = EldeLin.modLocalize.TL("At least " & Math.Round(fConflictPct * 100, 2) & "% ")
            If sLongOrShort <> "" Then _
                lblConflictResolution.Text = lblConflictResolution.Text & modLocalize.TL("(" & Math.Round(fPercent * 100, 2) & _
                    "% " & sLongOrShort & ") ")
            lblConflictResolution.Text = lblConflictResolution.Text & modLocalize.TL("of all signals below the Signal Line must" & _
                " fire Long (or Short) in the direction of the signal")
        End If

        ' The X icon marks a conflict resolution that produced no direction even though the voting
        ' method produced one.
        If tVotingProbe.nConflictResSig = (OSUtility.modSignals.enuSigSign.enuLong) Then
            picConflictResolution.Image = moLongImage
        ElseIf tVotingProbe.nConflictResSig = (OSUtility.modSignals.enuSigSign.enuShort) Then
            picConflictResolution.Image = moShortImage
        ElseIf tVotingProbe.nConflictResSig = (OSUtility.modSignals.enuSigSign.enuNone) And _
            (tVotingProbe.nVoteMethodSig <> OSUtility.modSignals.enuSigSign.enuNone) Then
            picConflictResolution.Image = moXImage
        End If
    End Sub

    ''' <summary>
    ''' Handles only cells whose text is exactly "1" or "-1". It fills the cell with its background
    ''' colour and draws the matching icon 2 pixels in from the top-left corner. Cells with any
    ''' other text leave Handled unset, so the grid draws them normally.
    ''' </summary>
    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbVotedSignals.OwnerDrawCell
        Dim s As String = String.Empty
        Try
            Dim oBackColorBrush As SolidBrush
            Dim oForeColorBrush As SolidBrush
            Dim oImage As Image = Nothing


            oBackColorBrush = New SolidBrush(e.Style.BackColor)
            oForeColorBrush = New SolidBrush(e.Style.ForeColor)
            If e.Text = "1" Then
                oImage = moLongImage
                e.Handled = True
            ElseIf e.Text = "-1" Then
                oImage = moShortImage
                e.Handled = True
            End If

            If e.Handled Then
                e.Graphics.FillRectangle(oBackColorBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                If Not oImage Is Nothing Then
                    e.Graphics.DrawImage(oImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If
            End If


            ' Disposed on every normal pass, because a new pair of brushes is created each time a
            ' cell is drawn.
            oBackColorBrush.Dispose()
            oForeColorBrush.Dispose()


        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), s)
            ' An exception accepted by FilterNativeException is logged together with the native
            ' details it placed in s, and the handler returns instead of throwing.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & s, True)
        End Try
    End Sub

End Class
