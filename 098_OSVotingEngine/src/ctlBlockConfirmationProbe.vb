''' <summary>
''' Shows one block-confirmation vote as a grid. Row 0 is the voted result, row 1 is the first
''' child's signal, and each later row is one contributing source. Column 0 holds the name, and
''' column k holds record nFirstRec + k - 1, so the last column is always the voted record nRec.
''' Cells hold 1 for long, -1 for short and 2 for an X, and the owner-draw handler turns these into
''' icons.
''' </summary>
Friend Class ctlBlockConfirmationProbe
    Inherits EldeLin.ctlBase
    '*****************************************************************************************************
    '*****************************************************************************************************
    '* Name         ctlBlockConfirmationProbe
    '* Parent Class ctlBase
    '* Date:          7/30/2004
    '* Purpose        Forms control specific to usage
    '*****************************************************************************************************
    '*****************************************************************************************************
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    '*****************************************************************************************************
    '*****************************************************************************************************
    '* **************************************** VARIABLES  ***********************************************
    '*
    '*****************************************************************************************************
    '*****************************************************************************************************
#Region " Variable Declarations "

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Datatables
    Private moSystemsData As DataTable

    'Image for Long signals
    Private moLongImage As System.Drawing.Image
    'Image for Short signals
    Private moShortImage As System.Drawing.Image
    'Image for X's
    Private moXImage As System.Drawing.Image

#End Region

    '*****************************************************************************************************
    '*****************************************************************************************************
    '* **************************************** METHODS  *************************************************
    '*
    '*****************************************************************************************************
    '*****************************************************************************************************
#Region " Private Methods "

    '*****************************************************************************************************
    '*****************************************************************************************************
    '* Name:            TranslateForm
    '* Inherits:        Yes
    '* Returns:         None
    '* Parameters:      None 
    '* Date:            03/01/2008
    '* Purpose:         Where the dyanmic labels and captions are translated in the form based upon 
    '*                  language selection
    '*****************************************************************************************************
    '*****************************************************************************************************
    Protected Overrides Sub TranslateForm()
        ' Only the group box captions are translated here. The labels inside them are rewritten
        ' with counts in SetupForm.
        fraTolerance.Text = EldeLin.modLocalize.TL("Confirmation Tolerance")
        fraConfirmation.Text = EldeLin.modLocalize.TL("Minimum number of Signals")
    End Sub

    '************************************************************************************************
    '************************************************************************************************
    '*Name:            SetupVoteProbe
    '*Inherits:        No
    '*Returns:         none
    '*Parameters:      oDP As CNSDPBase, oSignals As CVotingSignalsBase, dBTEndDate As Date, nRec As Integer
    '*                 , oPeriod As CPeriod, nToleranceBefore As Integer, nToleranceAfter As Integer
    '*                 , nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, fConfirmPct As Single
    '*Date:            7/30/2004 1:45:00 PM
    '*Purpose:         to setup the block confirmation probte form
    '************************************************************************************************
    Friend Sub SetupVoteProbe(ByVal oDP As EldeLin.CNSDPBase, _
            ByVal oSignals As EldeLin.CVotingSignalsBase, _
            ByVal dBTEndDate As Date, _
            ByVal nRec As Integer, _
            ByVal oPeriod As OSUtility.CPeriod, _
            ByVal nToleranceBefore As Integer, _
            ByVal nToleranceAfter As Integer, _
            ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, _
            ByVal fConfirmPct As Single)

        Dim lLoop As Integer

        Dim nVotedSigRec As Integer
        Dim nVotedSignal As OSUtility.modSignals.enuSigSign
        Dim nTrackSig As OSUtility.modSignals.enuSigSign
        Dim oMainTrack As CVotingSignals.TypeTrack
        Dim oNewRow As DataRow

        Dim nCurGridCol As Integer
        Dim nFirstRec As Integer
        Dim nLongs As Integer
        Dim nShorts As Integer
        Dim nSources As Integer
        Dim bSigOnNRec As Boolean
        Dim NullArray() As Integer

        ' A fresh table is built on every call, so SetupGridColumns can add the "System" column
        ' again without a duplicate name from an earlier probe.
        moSystemsData = New DataTable()

        '*********************************************************************
        ' Find voted signal information.
        '*********************************************************************
        nVotedSigRec = nRec
        ' This track is built from the voted system itself and only to read its signal at nRec. It
        ' is then replaced by the first child's track.
        oMainTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, NullArray, NullArray)
        nVotedSignal = oMainTrack.nSigs(nRec)
        With oSignals
            If .NumChildSignals() <> 0 Then

                oMainTrack = New CVotingSignals.TypeTrack(.ChildSignals(0), oPeriod, NullArray, NullArray)

                For lLoop = 0 To (oMainTrack.nNumSignals - 1)

                    ' The input may fire up to nToleranceAfter records before the voted record.
                    ' The latest nonzero signal in [nRec - nToleranceAfter, nRec] moves
                    ' nVotedSigRec back to that record. Example: nRec = 100, nToleranceAfter = 2
                    ' and an input signal at 99 give nVotedSigRec = 99.
                    If (oMainTrack.anRec(lLoop) <= nRec) And (oMainTrack.anRec(lLoop) >= (nRec - nToleranceAfter)) Then

                        'trap for 0 signals
                        nTrackSig = OSUtility.modSignals.SigSign(oMainTrack.anSig(lLoop))
                        If ((nTrackSig) <> 0) Then

                            nVotedSigRec = oMainTrack.anRec(lLoop) 'the voted signal rec
                            nTrackSig = OSUtility.modSignals.SigSign(oMainTrack.anSig(lLoop))
                        End If

                    ElseIf (oMainTrack.anRec(lLoop) > nRec) Then
                        ' If the anRec is greater than the voted recs, 
                        ' then we want to stop processing the array.
                        ' I.E. we don't care about the signals firing after the voted signal
                        Exit For
                    End If
                Next lLoop

                ' Add the results, singal and inputs to the grid
                nFirstRec = (nVotedSigRec - nToleranceBefore)
                ' When the before-tolerance window would start before record 0, nothing is built.
                ' The grid and labels keep whatever they showed before.
                If nFirstRec >= 0 Then

                    'Setup the columns for the grid
                    SetupGridColumns(oDP, (nRec - nVotedSigRec) + nToleranceBefore + 1, oDP.Periodicity, nFirstRec)

                    'Setup the drawing for the grid
                    SetupGridDrawing()

                    'Now create a new row and add the result of the voted system
                    oNewRow = moSystemsData.NewRow()
                    ' The cell codes here must match the Select Case in tdbSystems_OwnerDrawCell:
                    ' 1 is long, -1 is short and 2 is an X.
                    oNewRow(0) = "Result"
                    If nVotedSignal = OSUtility.modSignals.enuSigSign.enuLong Then
                        oNewRow(tdbConfirm.Columns.Count - 1) = 1
                    ElseIf nVotedSignal = OSUtility.modSignals.enuSigSign.enuShort Then
                        oNewRow(tdbConfirm.Columns.Count - 1) = -1
                    End If

                    'If the voted signal was not there, display the default signal from initial
                    'search and check box it yellow.
                    If (nTrackSig <> 0 And nVotedSignal = OSUtility.modSignals.enuSigSign.enuNone) Then
                        oNewRow(tdbConfirm.Columns.Count - 1) = 2
                    End If
                    moSystemsData.Rows.Add(oNewRow)

                    'Add the firing signals from the inputs to the grid
                    oNewRow = moSystemsData.NewRow()
                    oNewRow(0) = "Signal"
                    If nTrackSig = OSUtility.modSignals.enuSigSign.enuLong Then
                        ' Column Count - (nRec - nVotedSigRec) - 1 is the column of nVotedSigRec.
                        ' Example: nRec = 100, nVotedSigRec = 98, nToleranceBefore = 3 gives 7
                        ' columns, and index 4 is record 98.
                        oNewRow(tdbConfirm.Columns.Count - (nRec - nVotedSigRec) - 1) = 1
                    End If
                    If nTrackSig = OSUtility.modSignals.enuSigSign.enuShort Then
                        oNewRow(tdbConfirm.Columns.Count - (nRec - nVotedSigRec) - 1) = -1
                    End If
                    moSystemsData.Rows.Add(oNewRow)

                    'Load the contributing systems
                    Call LoadSystems(oDP, oSignals, dBTEndDate, nRec, nVotedSigRec, nToleranceBefore _
                                , oPeriod, nLongs, nShorts, nSources, bSigOnNRec)
                    ' Child 0 starts the loop at index 1 because its signal is already shown in
                    ' the "Signal" row. Children with tracks are listed one row per track. The
                    ' others get one row for their own voted signal.
                    For nCurGridCol = 1 To (oSignals.NumChildSignals - 1)
                        If oSignals.ChildSignals(nCurGridCol).HasTracks = True Then

                            Call LoadSystems(oDP, oSignals.ChildSignals(nCurGridCol), dBTEndDate, nRec, nVotedSigRec, nToleranceBefore _
                                , oPeriod, nLongs, nShorts, nSources, bSigOnNRec)
                        Else

                            Call LoadVotedSignal(oDP, oSignals.ChildSignals(nCurGridCol), nRec, nVotedSigRec, nToleranceBefore _
                                , oPeriod, nLongs, nShorts, nSources, bSigOnNRec)
                        End If
                    Next nCurGridCol

                    'If the voted signal was not there, display the default signal from initial
                    'search and check box it yellow.
                    If Not nVotedSigRec = nRec And Not bSigOnNRec Then
                        ' Rows 0 and 1 are the result and signal rows, so only source rows get an
                        ' X in the nRec column. This happens only when the voted record moved back
                        ' and no source fired exactly on nRec.
                        For nCurGridCol = 2 To moSystemsData.Rows.Count - 1
                            moSystemsData.Rows(nCurGridCol).Item(tdbConfirm.Columns.Count - 1) = 2
                        Next
                    End If

                    'Now the setup the form
                    SetupForm(nToleranceBefore, nToleranceAfter, nConfirmMethod, fConfirmPct, nVotedSignal, nLongs, nShorts, nSources)

                End If

            End If
        End With
    End Sub

    '************************************************************************************************
    '************************************************************************************************
    '*Name:            LoadSystems
    '*Inherits:        No
    '*Returns:         none
    '*Parameters:      oDP As CNSDPBase, oSignal As CVotingSignalsBase, dBTEndDate As Date, nRec As Integer
    '*                 , nVotedSigRec As Integer, nToleranceBefore As Integer, oPeriod As CPeriod
    '*                 , nLongs As Integer, nShorts As Integer, nSources As Integer
    '*                 , bSigOnNRec As Boolean
    '*Date:            7/30/2004 1:45:00 PM
    '*Purpose:         Fill in the blank rows with the original confirm block signals
    '************************************************************************************************
    Private Sub LoadSystems(ByVal oDP As EldeLin.CNSDPBase _
            , ByVal oSignals As EldeLin.CVotingSignalsBase _
            , ByVal dBTEndDate As Date _
            , ByVal nRec As Integer _
            , ByVal nVotedSigRec As Integer _
            , ByVal nToleranceBefore As Integer _
            , ByVal oPeriod As OSUtility.CPeriod _
            , ByRef nLongs As Integer _
            , ByRef nShorts As Integer _
            , ByRef nSources As Integer _
            , ByRef bSigOnNRec As Boolean)


        Dim lLoop As Integer
        Dim oMainTrack As CVotingSignals.TypeTrack

        Dim oNewRow As DataRow
        Dim nTrackSigRec As Integer
        Dim nTrackSig As OSUtility.modSignals.enuSigSign
        Dim nGridRec As Integer
        Dim lSigLoop As Integer

        For lLoop = 0 To oSignals.NumTracks(oPeriod.Periodicity, oPeriod.Compression) - 1

            ' Each track becomes torreto row. nLongs, nShorts and nSources are ByRef totals that
            ' keep adding up across every call for this probe.
            oMainTrack = New CVotingSignals.TypeTrack(oSignals, lLoop, dBTEndDate, oPeriod)

            'create a new row
            oNewRow = moSystemsData.NewRow()

            'setup the system name row header
            oNewRow(0) = oMainTrack.sSystem

            'get the last signal
            nGridRec = 0
            nTrackSig = OSUtility.modSignals.enuSigSign.enuNone
            For lSigLoop = 0 To (oMainTrack.nNumSignals - 1)

                nTrackSigRec = CInt(oMainTrack.anRec.GetValue(lSigLoop))

                'last signal before the signal tolerance
                If (nTrackSigRec >= (nVotedSigRec - nToleranceBefore)) And (nTrackSigRec <= nRec) Then
                    ' This maps a record to its grid column: nTrackSigRec - (nVotedSigRec -
                    ' nToleranceBefore) + 1. Example: nRec = 100, nVotedSigRec = 98,
                    ' nToleranceBefore = 3 and a signal at 96 give column 2, which is record 96.
                    nGridRec = (nRec - nVotedSigRec) + nToleranceBefore + 1 - (nRec - nTrackSigRec)
                    nTrackSig = OSUtility.modSignals.SigSign(CType(oMainTrack.anSig.GetValue(lSigLoop), Integer))
                End If
                ' This test covers every signal on the track, not just those in the window. Any
                ' source firing exactly on nRec stops SetupVoteProbe from marking X's.
                If nTrackSigRec = nRec Then
                    bSigOnNRec = True
                End If
            Next lSigLoop

            'setup the left hand cell of the signal row
            If nTrackSig = OSUtility.modSignals.enuSigSign.enuShort Then
                oNewRow(nGridRec) = -1
                nShorts = nShorts + 1
            End If
            If nTrackSig = OSUtility.modSignals.enuSigSign.enuLong Then
                oNewRow(nGridRec) = 1
                nLongs = nLongs + 1
            End If
            ' A source counts even when it has no signal in the window. So enuAll needs every row
            ' to fire, and percentages use every row as the divisor.
            nSources = nSources + 1
            'add the row to the grid
            moSystemsData.Rows.Add(oNewRow)
        Next lLoop
    End Sub

    '************************************************************************************************
    '************************************************************************************************
    '*Name:            LoadVotedSignal
    '*Inherits:        No
    '*Returns:         none
    '*Parameters:      oDP As CNSDPBase, oSignal As CVotingSignalsBase, nRec As Integer, nVotedSigRec As Integer
    '*                 , nToleranceBefore As Integer, oPeriod As CPeriod, nLongs As Integer, nShorts As Integer
    '*                 , nSources As Integer, bSigOnNRec As Boolean
    '*Date:            7/30/2004 1:45:00 PM
    '*Purpose:         Non-tracks are the second level voted signals.  This function is to load
    '*                 these signals on the grid.
    '************************************************************************************************
    Private Sub LoadVotedSignal(ByVal oDP As EldeLin.CNSDPBase _
            , ByVal oSignals As EldeLin.CVotingSignalsBase _
            , ByVal nRec As Integer _
            , ByVal nVotedSigRec As Integer _
            , ByVal nToleranceBefore As Integer _
            , ByVal oPeriod As OSUtility.CPeriod _
            , ByRef nLongs As Integer _
            , ByRef nShorts As Integer _
            , ByRef nSources As Integer _
            , ByRef bSigOnNRec As Boolean)

        Dim nTrackSigLoop As Integer
        Dim oNewRow As DataRow
        Dim nTrackSig As OSUtility.modSignals.enuSigSign
        Dim nGridRec As Integer
        Dim NullArray() As Integer
        Dim MyTrack As CVotingSignals.TypeTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, NullArray, NullArray)


        'create a new row
        oNewRow = moSystemsData.NewRow()

        'setup the system name row header
        oNewRow(0) = MyTrack.sSystem

        'Run through the recs of the signals

        For nTrackSigLoop = 0 To (MyTrack.nNumSignals - 1)

            ' As in LoadSystems, a signal exactly on nRec sets bSigOnNRec, and the last in-window
            ' signal wins the row.
            If (MyTrack.anRec(nTrackSigLoop) = nRec) Then
                bSigOnNRec = True
            End If

            'last signal before the signal tolerance
            If (MyTrack.anRec(nTrackSigLoop) >= (nVotedSigRec - nToleranceBefore)) And (MyTrack.anRec(nTrackSigLoop) <= nRec) Then
                nGridRec = nRec - nVotedSigRec + nToleranceBefore + 1 - (nRec - MyTrack.anRec(nTrackSigLoop))
                nTrackSig = OSUtility.modSignals.SigSign(MyTrack.anSig(nTrackSigLoop))
            End If

        Next nTrackSigLoop

        'setup the left hand cell of the signal row
        If nTrackSig = OSUtility.modSignals.enuSigSign.enuShort Then
            oNewRow(nGridRec) = -1
            nShorts = nShorts + 1
        End If
        If nTrackSig = OSUtility.modSignals.enuSigSign.enuLong Then
            oNewRow(nGridRec) = 1
            nLongs = nLongs + 1
        End If
        nSources = nSources + 1
        'add the row to the grid
        moSystemsData.Rows.Add(oNewRow)

    End Sub


    ''' <summary>
    ''' This adds nColumns Int32 columns after the "System" column, headed by the date of records
    ''' nFirstRec to nFirstRec + nColumns - 1. It must run on a table that has no columns yet.
    ''' Header texts must be unique, because a DataTable rejects duplicate column names.
    ''' </summary>
    Public Sub SetupGridColumns(ByVal oDP As EldeLin.CNSDPBase, ByVal nColumns As Integer _
                                                           , ByVal nPeriodicity As EldeLin.enuPeriodicity _
                                                           , ByVal nFirstRec As Integer)
        Dim nColLoop As Integer
        Dim dt As Date

        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("System"), System.Type.GetType("System.String"))

        For nColLoop = 0 To (nColumns - 1)

            dt = oDP.Date((nFirstRec + nColLoop))
            ' Intrinsic periodicity shows the short time, since several records can share one day.
            ' Other periodicities show the short date.
            If nPeriodicity = EldeLin.enuPeriodicity.enuPeriodMinutes Then
                moSystemsData.Columns.Add _
                    (EldeLin.modLocalize.TL(dt.ToString("t")), System.Type.GetType("System.Int32"))
            Else
                moSystemsData.Columns.Add _
                    (EldeLin.modLocalize.TL(dt.ToString("d")), System.Type.GetType("System.Int32"))
            End If
        Next nColLoop

        ' The display columns exist only after binding, so the widths and owner-draw flags must be
        ' set after DataSource.
        tdbConfirm.DataSource = moSystemsData
        tdbConfirm.Splits(0).DisplayColumns(0).Width = 75
        tdbConfirm.Splits(0).DisplayColumns(0).HeadingStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center

        For nColLoop = 1 To nColumns
            tdbConfirm.Splits(0).DisplayColumns(nColLoop).Width = 75
            ' Only the record columns are owner-drawn. Column 0 keeps the grid's normal text
            ' drawing.
            tdbConfirm.Splits(0).DisplayColumns(nColLoop).OwnerDraw = True
            tdbConfirm.Splits(0).DisplayColumns(nColLoop).HeadingStyle.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Center
        Next nColLoop

    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SetupGridDrawing()

        ' The icons come from manifest resources of the assembly that holds VotingEngineResource.
        ' They must be loaded before SetupForm and before any cell is painted, since both read
        ' these fields.
        Dim oBaseCls As New OSVotingEngineResource.VotingEngineResource
        Dim stream As System.IO.Stream

        'Setup the voted icon image
        stream = oBaseCls.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = System.Drawing.Image.FromStream(stream)

        stream = oBaseCls.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = System.Drawing.Image.FromStream(stream)

        stream = oBaseCls.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        moXImage = System.Drawing.Image.FromStream(stream)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SetupForm(ByVal nToleranceBefore As Integer, _
                            ByVal nToleranceAfter As Integer, _
                            ByVal nConfirmMethod As CBlockConfirmation.enuConfirmationMethod, _
                            ByVal fConfirmPct As Single, _
                            ByVal nVotedSignal As OSUtility.modSignals.enuSigSign, _
                            ByVal nLongs As Integer, _
                            ByVal nShorts As Integer, _
                            ByVal nSources As Integer)

        Dim bFailed As Boolean
        Dim fOccurence As Single

        lblToleranceBefore.Text = EldeLin.modLocalize.TL("Before Signal: " & nToleranceBefore)
        lblToleranceAfter.Text = EldeLin.modLocalize.TL("After Signal: " & nToleranceAfter)
        lblLongs.Text = EldeLin.modLocalize.TL("# of Longs: " & nLongs)
        lblShorts.Text = EldeLin.modLocalize.TL("# of Shorts: " & nShorts)

        ' Setup the label
        If nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAll Then
            lblMinSignals.Text = "All of the sources must fire long (or short)."
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuLong Then
                bFailed = (nLongs <> nSources)
            End If
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuShort Then
                bFailed = (nShorts <> nSources)
            End If
        ElseIf nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuAny Then
            lblMinSignals.Text = "Any of the sources must fire long (or short)."
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuLong Then
                bFailed = (nLongs = 0)
            End If
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuShort Then
                bFailed = (nShorts = 0)
            End If
        ElseIf nConfirmMethod = CBlockConfirmation.enuConfirmationMethod.enuPercentage Then
            ' Example: fConfirmPct = 0.75 shows "75%". Three longs out of four sources then give
            ' 75%, which passes because the test is strictly less-than.
            lblMinSignals.Text = System.Math.Round(fConfirmPct * 100, 2) & "% of the sources must fire long (or short)."
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuLong Then
                ' With no sources, the share counts as 100%, so the percentage rule cannot fail on
                ' an empty set.
                If nSources = 0 Then
                    fOccurence = 1
                Else
                    fOccurence = CSng(nLongs / nSources)
                End If
                lblMinSignals.Text &= System.Math.Round(fOccurence * 100, 2) & "% of the sources are long."
            End If
            If nVotedSignal = OSUtility.modSignals.enuSigSign.enuShort Then
                If nSources = 0 Then
                    fOccurence = 1
                Else
                    fOccurence = CSng(nShorts / nSources)
                End If
                lblMinSignals.Text &= System.Math.Round(fOccurence * 100, 2) & "% of the sources are short."
            End If

            ' Without a long or short vote, fOccurence stays 0. This fails any positive
            ' fConfirmPct, but the icon is still skipped below.
            bFailed = (fOccurence < fConfirmPct)
        End If

        ' With no voted signal, picMinSignals is not changed and keeps any earlier image.
        If nVotedSignal <> OSUtility.modSignals.enuSigSign.enuNone Then

            ' Setup the X's
            If bFailed Then
                picMinSignals.Image = moXImage
            ElseIf nVotedSignal = OSUtility.modSignals.enuSigSign.enuLong Then
                picMinSignals.Image = moLongImage
            ElseIf nVotedSignal = OSUtility.modSignals.enuSigSign.enuShort Then
                picMinSignals.Image = moShortImage
            End If

        End If

    End Sub

    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbConfirm.OwnerDrawCell
        Dim strNativeStackTrace As String = String.Empty

        Try
            Dim blue As New SolidBrush(e.Style.BackColor)
            Dim black As New SolidBrush(e.Style.ForeColor)
            Dim oImage As Image = Nothing

            ' setting the e.Handled to true will cause the grid not to draw the cell
            ' and the implementation of the CellDrawn event will not be called. If you would like
            ' to use both then set e.Handled to false.
            e.Handled = True

            ' get Text. This will be the text already formated by the applied picture
            ' mask so <A>xx would return only the capital A.
            Select Case e.Text
                Case "1"
                    oImage = moLongImage
                Case "-1"
                    oImage = moShortImage
                Case "2"
                    oImage = moXImage
                Case Else
                    ' draw the background
                    e.Graphics.FillRectangle(blue, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                    ' draw the text using the cell style of the column
                    e.Graphics.DrawString(e.Text, e.Column.Style.Font, black, e.CellRect.Left + 4, e.CellRect.Top)
            End Select

            If Not oImage Is Nothing Then
                ' draw the background
                e.Graphics.FillRectangle(blue, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                ' The icon is centred in the cell. Example: a 75 x 16 cell with a 16 x 16 icon
                ' draws at Left + 29.5, which CInt rounds, and at Top + 0.
                e.Graphics.DrawImage(oImage, CInt(e.CellRect.Left + (e.CellRect.Width / 2) - (oImage.Width / 2)), CInt(e.CellRect.Top + (e.CellRect.Height / 2) - (oImage.Height / 2)))
            End If

            ' Dispose of before leaving so we do not leak
            ' resources or memory!
            blue.Dispose()
            black.Dispose()

        Catch ex As System.Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), strNativeStackTrace)
            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeStackTrace, True)
        End Try
    End Sub 'tdbSystems_OwnerDrawCell

#End Region

End Class
