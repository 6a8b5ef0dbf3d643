' Shows, for one bar index nRec, how a voting setup's entry, exit and re-entry rules played out,
' using labels, icons and grids. The constructor loads four icons first, then fills the entry,
' exit and re-entry sections in that order. SetupEntries returns the final entry signal sign and
' SetupExits returns whether the current trade exits at nRec; SetupReEntry uses both. The exit
' grid is bound to a copy of the stops table with an added Signal column. That column is drawn as
' icons by the owner-draw handler.
#Region "Imports"

Imports EldeLin
Imports OSUtility
Imports OSUtility.CProfitData
Imports OSVotingEngineResource

Imports C1.Win.C1TrueDBGrid

Imports System.IO
Imports System.Drawing.Image


#End Region

Partial Friend Class frmBlockStopsProbe
    ''' <summary>
    ''' Shared by the setup methods and the owner-draw handler; they are only filled by
    ''' SetupGridDrawing, so that must run before anything assigns or draws them.
    ''' </summary>
    Private moLongImage, moShortImage, moXImage, moStopImage As System.Drawing.Image
    ''' <summary>
    ''' Copy of the caller's stops table plus a "Signal" column; it stays referenced because
    ''' tdbStops is bound to it.
    ''' </summary>
    Private mdtStops As DataTable

#Region "Setup"
    ''' <summary>
    ''' The call order matters: SetupEntries sets nEntrySig and SetupExits sets bExit through ByRef
    ''' arguments, and SetupReEntry reads both.
    ''' </summary>
    Friend Sub New(ByVal oDP As EldeLin.CNSDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal nRec As Integer, ByVal tEntryExecution As OSVotingEngine.CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, ByVal tExitExecution As OSVotingEngine.CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, ByVal tReEntryExecution As OSVotingEngine.CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetupGridDrawing()
        ' These keep their default values when no signal or order strategy matches nRec, so
        ' re-entry then shows no icons.
        Dim bExit As Boolean
        Dim nEntrySig As modSignals.enuSigSign
        'entry
        SetupEntries(oSignals, oPeriod, nRec, tEntryExecution, dtEntryParameters, nEntrySig)
        'exit
        SetupExits(oSignals, oPeriod, nRec, tExitExecution, dtStops, bExit)
        'reentry
        SetupReEntry(oDP, oSignals, oPeriod, tReEntryExecution, dtReEntryParameters, nRec, nEntrySig, bExit)

    End Sub
    Private Sub SetupGridDrawing()

        ' The instance is only used to reach its assembly, where the four icons are embedded.
        Dim oLibrary As Object
        oLibrary = New OSVotingEngineResource.VotingEngineResource

        Dim iStream As Stream

        ' Resource names carry the namespace prefix; GetManifestResourceStream returns Nothing for
        ' an unknown name, and Image.FromStream then throws.
        iStream = oLibrary.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(iStream)

        iStream = oLibrary.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(iStream)

        iStream = oLibrary.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        moXImage = Image.FromStream(iStream)

        iStream = oLibrary.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Stop.ico")
        moStopImage = Image.FromStream(iStream)
    End Sub
    ''' <summary>
    ''' Fills the entry section, and returns through nEntrySig the sign the combined signals gave at
    ''' nRec.
    ''' </summary>
    Private Sub SetupEntries(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal nRec As Integer, ByVal tEntryExecution As OSVotingEngine.CBlockStops.TypeEntryExecution, ByVal dtEntryParameters As DataTable, ByRef nEntrySig As modSignals.enuSigSign)
        Dim tTrack As CVotingSignals.TypeTrack
        Dim vnDates(), vnStops() As Integer
        Dim i As Integer
        Dim vtStrats() As EldeLin.COrderStrategy

        'display the entry type and parameters
        lblEnterTrades.Text = TL("Enter ")
        ' The label is built from translated pieces, e.g. "Enter " + "long" + " trades."; an
        ' unmatched value leaves "Enter  trades.".
        If tEntryExecution.mnEnterTrades = OSVotingEngine.CBlockStops.enumEnterTrades.enuBoth Then
            lblEnterTrades.Text = lblEnterTrades.Text & TL("both long and short")
        ElseIf tEntryExecution.mnEnterTrades = OSVotingEngine.CBlockStops.enumEnterTrades.enuLongs Then
            lblEnterTrades.Text = lblEnterTrades.Text & TL("long")
        ElseIf tEntryExecution.mnEnterTrades = OSVotingEngine.CBlockStops.enumEnterTrades.enuShorts Then
            lblEnterTrades.Text = lblEnterTrades.Text & TL("short")
        End If
        lblEnterTrades.Text = lblEnterTrades.Text & TL(" trades.")

        'display the signal where this symbol entered the market
        Dim tSig1st As modSignals.enuSigSign
        ' Child signal 0 is read as the raw entry signal. The scan expects anRec in ascending
        ' order and stops once past nRec; if several signals fall on nRec, the last one wins.
        If oSignals.NumChildSignals <> 0 Then
            tTrack = New CVotingSignals.TypeTrack(oSignals.ChildSignals(0), oPeriod, vnDates, vnStops)
            For i = 0 To tTrack.nNumSignals - 1
                If tTrack.anRec(i) = nRec Then
                    tSig1st = modSignals.SigSign(tTrack.anSig(i))
                ElseIf tTrack.anRec(i) > nRec Then
                    Exit For
                End If
            Next
            ' No raw signal leaves the current-signal picture empty.
            If tSig1st = modSignals.enuSigSign.enuNone Then

            ElseIf tSig1st = modSignals.enuSigSign.enuLong Then
                picCurrentSig.Image = moLongImage
            ElseIf tSig1st = modSignals.enuSigSign.enuShort Then
                picCurrentSig.Image = moShortImage
            End If
        End If

        'check the result
        tTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, vnDates, vnStops)
        ' Same scan on the combined signals gives the entry result actually produced at nRec.
        For i = 0 To tTrack.nNumSignals - 1
            If tTrack.anRec(i) = nRec Then
                nEntrySig = modSignals.SigSign(tTrack.anSig(i))
            ElseIf tTrack.anRec(i) > nRec Then
                Exit For
            End If
        Next

        ' An X means the raw child had a signal at nRec but the combined result had none, i.e. the
        ' signal was filtered. tSig1st stays at its default when there are no child signals.
        If tSig1st <> modSignals.enuSigSign.enuNone And nEntrySig = modSignals.enuSigSign.enuNone Then
            picEntryResult.Image = moXImage
        ElseIf nEntrySig = modSignals.enuSigSign.enuLong Then
            picEntryResult.Image = moLongImage
        ElseIf nEntrySig = modSignals.enuSigSign.enuShort Then
            picEntryResult.Image = moShortImage
        End If

        'automatic set of reason
        lblResultReason.Text = ""
        ' Looks for an order whose signal entry is before nRec and that is still open at nRec.
        ' Open means it exits on or after nRec, or it has no signal exit and enters on or after
        ' nRec. Example: signal entry 10, exit 15, nRec 12 gives 10 < 12 and 15 >= 12, so the
        ' message is set.
        If nEntrySig = modSignals.enuSigSign.enuNone And tSig1st <> modSignals.enuSigSign.enuNone Then
            Dim iOrders As Integer
            iOrders = oSignals.GetOrders(oPeriod.Periodicity, oPeriod.Compression, vtStrats)
            For i = 0 To iOrders - 1
                If vtStrats(i).nSigEntryRec < nRec And (vtStrats(i).nExitRec >= nRec Or (vtStrats(i).nSigExitRec = 0 And vtStrats(i).nEntryRec >= nRec)) Then
                    lblResultReason.Text = TL("The signal was filtered out because a preavious signal is still in progress.")
                End If
            Next
        End If


        ' Market on close/open take no parameters, so the frame is disabled and the grid stays
        ' unbound; the range variants use the parameter table.
        If tEntryExecution.mnExecution = OSVotingEngine.CBlockStops.enumEntryExecution.enuMarketOnClose Then
            lblEntryExecution.Text = TL("Market on Close (current bar)")
            fraEntryParameters.Enabled = False
        ElseIf tEntryExecution.mnExecution = OSVotingEngine.CBlockStops.enumEntryExecution.enuMarketOnOpen Then
            lblEntryExecution.Text = TL("Market on Open (next bar)")
            fraEntryParameters.Enabled = False
        ElseIf tEntryExecution.mnExecution = OSVotingEngine.CBlockStops.enumEntryExecution.enuMarketRange Then
            lblEntryExecution.Text = TL("Market Above/Below Range over N-Bars")
            fraEntryParameters.Enabled = True
        ElseIf tEntryExecution.mnExecution = OSVotingEngine.CBlockStops.enumEntryExecution.enuLimitRange Then
            lblEntryExecution.Text = TL("Limit Above/Below Range over N-Bars")
            fraEntryParameters.Enabled = True
        End If

        'bind the entry parameters data table
        If fraEntryParameters.Enabled = True Then
            tdbEntryParameters.SetDataBinding(dtEntryParameters, "", True)
        End If

    End Sub
    ''' <summary>
    ''' Fills the exit section and returns through bExit whether the trade open at nRec exits
    ''' exactly on nRec.
    ''' </summary>
    Private Sub SetupExits(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal nRec As Integer, ByVal tExitExecution As OSVotingEngine.CBlockStops.TypeExitExecution, ByVal dtStops As DataTable, ByRef bExit As Boolean)
        Dim tExitSig As CVotingSignals.TypeTrack
        Dim vnDates(), vnStops() As Integer
        Dim i, n As Integer
        Dim drNew As DataRow
        Dim vtStrats() As EldeLin.COrderStrategy
        Dim tExitOfCurTrade As modSignals.enuSigSign

        'display the exit type and parameters
        Select Case tExitExecution.mnExecution
            Case OSVotingEngine.CBlockStops.enumExitExecution.enuMarketOnClose
                lblExitExecution.Text = TL("Market on Close (current bar)")
            Case OSVotingEngine.CBlockStops.enumExitExecution.enuMarketOnCloseThruStop
                lblExitExecution.Text = TL("Market on Close (current bar) Through Stop")
            Case OSVotingEngine.CBlockStops.enumExitExecution.enuMarketOnOpen
                lblExitExecution.Text = TL("Market on Open (next bar)")
            Case OSVotingEngine.CBlockStops.enumExitExecution.enuStopMarket
                lblExitExecution.Text = TL("Stop Market")
        End Select


        ' Copying leaves the caller's table untouched. The added column becomes index 5, and the
        ' fixed indexes 0 to 4 below and DisplayColumns(5) rely on dtStops having exactly five
        ' columns.
        mdtStops = dtStops.Copy
        mdtStops.Columns.Add("Signal")
        ' Finds the order strategy spanning nRec; orders are taken as sorted by entry record, so
        ' the loop stops at the first one starting after nRec. Example: entry 8, exit 12, nRec 12
        ' marks the trade's side and sets bExit True.
        n = oSignals.GetOrders(oPeriod.Periodicity, oPeriod.Compression, vtStrats)
        For i = 0 To n - 1
            If vtStrats(i).nEntryRec <= nRec And vtStrats(i).nExitRec >= nRec Then
                If vtStrats(i).bLong = True Then
                    tExitOfCurTrade = modSignals.enuSigSign.enuLong
                Else
                    tExitOfCurTrade = modSignals.enuSigSign.enuShort
                End If
                bExit = (vtStrats(i).nExitRec = nRec)
                Exit For
            ElseIf vtStrats(i).nEntryRec > nRec Then
                Exit For
            End If
        Next

        'display the exit matrix
        For i = 1 To oSignals.NumChildSignals - 1
            tExitSig = New CVotingSignals.TypeTrack(oSignals.ChildSignals(i), oPeriod, vnDates, vnStops)
            drNew = mdtStops.NewRow
            ' Column 1 is set True so the "True" filter applied after binding keeps these rows
            ' visible; rows copied from dtStops show only if their column 1 matches too.
            drNew(0) = tExitSig.sSystem
            drNew(1) = True
            drNew(2) = False
            drNew(3) = 0
            drNew(4) = False
            For n = 0 To tExitSig.nNumSignals - 1
                If tExitSig.anRec(n) = nRec Then
                    If modSignals.SigSign(tExitSig.anSig(n)) = modSignals.enuSigSign.enuLong Then
                        ' The handler tdbStops_OwnerDrawCell turns "1" and "-1" into long/short
                        ' icons. Rows with no signal at nRec keep an empty Signal cell, drawn as
                        ' plain text.
                        drNew("Signal") = "1"
                    ElseIf modSignals.SigSign(tExitSig.anSig(n)) = modSignals.enuSigSign.enuShort Then
                        drNew("Signal") = "-1"
                    End If
                End If
            Next
            mdtStops.Rows.Add(drNew)
        Next
        'result's current
        If tExitOfCurTrade = modSignals.enuSigSign.enuLong Then
            picExitCurrentTrade.Image = moLongImage
        ElseIf tExitOfCurTrade = modSignals.enuSigSign.enuShort Then
            picExitCurrentTrade.Image = moShortImage
        End If

        'exit signal
        If bExit = True Then
            picExitResult.Image = moStopImage
        End If

        ' The owner-draw flag and filter are set after binding, because the grid columns exist
        ' only once it is bound.
        tdbStops.SetDataBinding(mdtStops, "", True)
        tdbStops.Columns("Signal").DataField = "Signal"
        tdbStops.Splits(0).DisplayColumns(5).OwnerDraw = True
        tdbStops.Splits(0).FilterActive = True
        tdbStops.Columns(1).FilterText = "True"

    End Sub
    ''' <summary>
    ''' Fills the re-entry section: it counts re-entries since the original trade, computes net
    ''' profit over that span, and checks each limit.
    ''' </summary>
    Private Sub SetupReEntry(ByVal oDP As EldeLin.COTDPBase, ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, ByVal tReEntryExecution As OSVotingEngine.CBlockStops.TypeReEntryExecution, ByVal dtReEntryParameters As DataTable, ByVal nRec As Integer, ByVal nEntrySig As modSignals.enuSigSign, ByVal bExit As Boolean)
        Dim tTrack As CVotingSignals.TypeTrack
        Dim iCurSig, nFirstRec, nNoOfReEntries As Integer
        Dim i, iEntryRec As Integer
        Dim tProfStats As modProfit.TypeProfitStats
        Dim iBarsBack, iNoOfReEntries, iMaxLoss As Integer
        Dim oLineImage As System.Drawing.Image
        Dim objProfitData As CProfitData

        'display the reentry type and parameters
        Select Case tReEntryExecution.mnExecution
            Case OSVotingEngine.CBlockStops.enumReEntryExecution.enuNone
                lblReEntryExecution.Text = TL("Do Not re-enter trades")
                fraReEntryParameters.Enabled = False
            Case OSVotingEngine.CBlockStops.enumReEntryExecution.enuReEnter
                lblReEntryExecution.Text = TL("Re-Enter trades if stopped out")
                fraReEntryParameters.Enabled = True
            Case OSVotingEngine.CBlockStops.enumReEntryExecution.enuReverse
                lblReEntryExecution.Text = TL("Reverse trades if stopped out")
                fraReEntryParameters.Enabled = True
        End Select

        If fraReEntryParameters.Enabled = True Then
            tdbReEntryParameters.SetDataBinding(dtReEntryParameters, "", True)
        End If

        'find out what the reentry stats were when the signal generated
        tTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)
        ' Defaults to nRec, so with no earlier original signal the bars-ago value is 0 and the
        ' profit span is one bar.
        nFirstRec = nRec
        nNoOfReEntries = 0
        ' Finds the first signal at or after nRec. If none exists, iEntryRec stays 0, the backward
        ' walk does nothing, and nNoOfReEntries stays 0.
        For i = 0 To tTrack.nNumSignals - 1
            If tTrack.anRec(i) >= nRec Then
                iEntryRec = i
                Exit For
            End If
        Next
        ' Walks back from just before that signal, counting re-entry-flagged signals. A
        ' market-on-open signal marks the original trade; any other listed order type ends the
        ' search without moving nFirstRec. Example: recs 5 (open), 9 and 11 (re-entry), nRec 14
        ' gives 2 re-entries and nFirstRec 5.
        For i = iEntryRec - 1 To 0 Step -1
            If (tTrack.anSig(i) And modSignals.SIG_ORDER_REENTRY) = 0 Then
                If (tTrack.anSig(i) And modSignals.SIG_ORDER_MARKETONOPEN) <> 0 Then
                    nFirstRec = tTrack.anRec(i)
                    iCurSig = modSignals.SigSign(tTrack.anSig(i))
                    Exit For
                ElseIf (tTrack.anSig(i) And (modSignals.SIG_ORDER_MARKETONCLOSE Or modSignals.SIG_ORDER_STOPMARKET Or modSignals.SIG_ORDER_STOPLIMIT Or modSignals.SIG_ORDER_LIMITRANGE)) <> 0 Then
                    Exit For
                End If
            Else
                nNoOfReEntries = nNoOfReEntries + 1
            End If
        Next

        'get profit stats
        Dim oSymbol As EldeLin.INSSymbol
        ' The symbol object is only needed to fetch profit data and is disposed right after.
        oSymbol = oDP.GetSymbolObject
        objProfitData = CProfitData.GetProfitData(oSymbol, oDP)
        oSymbol.Dispose()
        ' Profit is measured from nFirstRec through nRec inclusive; with nFirstRec 5 and nRec 14
        ' that is 14 - 5 + 1 = 10 bars.
        tProfStats.Calculate(tTrack.anSig, tTrack.anRec, tTrack.nNumSignals, oDP.ArrClose, oDP.ArrTBO, oDP.TradePeriodPC.NumBarsPerYear, objProfitData, nFirstRec, nRec - nFirstRec + 1)


        'Extract the data
        For i = 0 To tReEntryExecution.mnNumParam - 1
            ' Parameters are positional: 0 is the re-entry limit, 1 the loss limit, 2 the
            ' bars-back limit; unsupplied ones stay 0.
            If i = 0 Then
                iNoOfReEntries = CInt(tReEntryExecution.afOptParam(i))
            ElseIf i = 1 Then
                ' Negated so it compares directly with net profit: a 5 becomes -5.
                iMaxLoss = CInt(tReEntryExecution.afOptParam(i)) * (-1)
            ElseIf i = 2 Then
                iBarsBack = CInt(tReEntryExecution.afOptParam(i))
            End If
        Next i


        'show the reason

        'first criteria
        lblReEntryOrigSig.Text = TL("Original trade bars ago (" & iBarsBack & "): " & nRec - nFirstRec)

        'second criteria
        lblReEntryNumber.Text = TL("Number of Re-Entries (" & iNoOfReEntries & "): " & nNoOfReEntries)

        'third criteria
        lblReEntryLoss.Text = TL("% Net Profit (" & iMaxLoss & "%): " & Math.Round(tProfStats.fTotalNet, 2)) & "%"

        'show the image
        If bExit = True And nEntrySig <> modSignals.enuSigSign.enuNone Then
            ' Icons appear only when the trade exits at nRec and an entry signal exists. The
            ' limits are checked in order; the first failure shows an X and leaves later pictures
            ' empty, while a pass shows the entry side's icon.
            If nEntrySig = modSignals.enuSigSign.enuLong Then
                oLineImage = moLongImage
            Else
                oLineImage = moShortImage
            End If

            ' Example: limit 10 with 9 bars since the original trade passes; with 11 bars it
            ' fails.
            If iBarsBack < nRec - nFirstRec Then
                picReEntryOrigSig.Image = moXImage
            Else
                picReEntryOrigSig.Image = oLineImage

                If iNoOfReEntries < nNoOfReEntries Then
                    picReEntryNumber.Image = moXImage
                Else
                    picReEntryNumber.Image = oLineImage

                    ' Example: a limit of -5 against net profit -7.3 fails, because -5 > -7.3.
                    If iMaxLoss > tProfStats.fTotalNet Then
                        picReEntryLoss.Image = moXImage
                    Else
                        picReEntryLoss.Image = oLineImage
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets the static captions through TL; the dynamic labels are translated where they are
    ''' filled.
    ''' </summary>
    Protected Overrides Sub TranslateForm()

        'TRANSLATE BEGIN
        cmdOK.Text = TL("&OK")
        fraEntries.Text = TL("Entries")
        fraExits.Text = TL("Exits")
        fraReentry.Text = TL("Re-Entry")
        fraEnterTrades.Text = TL("Type of Trades to enter")
        fraEntryExecution.Text = TL("Execution")
        fraEntryParameters.Text = TL("Parameters")
        fraExitExecution.Text = TL("Execution")
        fraReEntryExecution.Text = TL("Execution")
        fraReEntryParameters.Text = TL("Parameters")
        'TRANSLATE END
    End Sub
#End Region

    ''' <summary>
    ''' Closing goes through the base form; exceptions passing FilterNativeException are logged with
    ''' the native details it puts in sProcName.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim sProcName As String = String.Empty
        Try
            'MAIN PROC BEGIN BY PASSING CONTROL TO FORM BASE
            MyBase.Close()
            'MAIN PROC END

            'END SUB BEGIN
            Exit Sub
            'END SUB END
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, True)

        End Try
    End Sub
    ''' <summary>
    ''' Text codes map to icons: "1" long, "-1" short, "2" X, "3" stop. Any other text is painted as
    ''' plain text 4 pixels in, and Handled stops the grid's own drawing.
    ''' </summary>
    Private Sub tdbStops_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbStops.OwnerDrawCell
        Dim sProcName As String = String.Empty
        Try
            Const psPROC_NAME As String = "tdbStops_OwnerDrawCell() "
            Dim oBackBrush As SolidBrush
            Dim oForeBrush As SolidBrush
            Dim oImage As Drawing.Image = Nothing

            ' Determine the colors and font.
            oBackBrush = New SolidBrush(e.Style.BackColor)
            oForeBrush = New SolidBrush(e.Style.ForeColor)
            e.Handled = True

            If e.Text = "1" Then
                oImage = moLongImage
            ElseIf e.Text = "-1" Then
                oImage = moShortImage
            ElseIf e.Text = "2" Then
                oImage = moXImage
            ElseIf e.Text = "3" Then
                oImage = moStopImage
            Else
                ' Draw the background and foreground of the e.
                e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                e.Graphics.DrawString(e.Text, e.Column.Style.Font, oForeBrush, e.CellRect.Left + 4, e.CellRect.Top)
            End If

            If oImage IsNot Nothing Then
                e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                ' Centers the icon, e.g. a cell at left 100 and 40 wide with a 16-pixel icon gives
                ' x = 100 + 20 - 8 = 112.
                e.Graphics.DrawImage(oImage, CInt(e.CellRect.Left + e.CellRect.Width / 2 - oImage.Width / 2), CInt(e.CellRect.Top + e.CellRect.Height / 2 - oImage.Height / 2))
            End If

            ' New brushes are made for every cell drawn, so each one is disposed before returning.
            oBackBrush.Dispose()
            oForeBrush.Dispose()
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, True)

        End Try
    End Sub

End Class
