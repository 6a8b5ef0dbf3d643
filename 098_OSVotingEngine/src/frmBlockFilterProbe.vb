' Shows, for one record index of a voting-signals object, how each entry filter voted and whether
' the filter consensus lets a long or short signal through, along with the incoming and resulting
' signal icons. The constructor runs three setup steps in a fixed order. SetupGrid fills the
' filter table and counts filters, longs and shorts through ByRef arguments. SetupFilterInfo turns
' those counts into labels and the two pass flags. SetupSignals picks the icons. Two paint
' handlers then draw the grid's Signal column and the consensus panel from the table codes and the
' pass flags.
Option Strict Off
Option Explicit On 

Friend Class frmBlockFilterProbe
        Inherits EldeLin.frmBase

        ''' <summary>
        ''' Set only by SetupFilterInfo and read by pnlFilterConsensus_Paint; while False, that half
        ''' of the consensus bar stays unpainted.
        ''' </summary>
        Private mbLongPassed As Boolean
        Private mbShortPassed As Boolean

        'To hold filters and thier values.
        Private mdtFilters As DataTable

        ''' <summary>
        ''' ox, ol and os start at zero because SetupGrid only adds to them; they carry the filter,
        ''' long and short counts into SetupFilterInfo.
        ''' </summary>
        Friend Sub New(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, _
                ByVal nRec As Integer, ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single)

            Dim ox As Integer = 0
            Dim ol As Integer = 0
            Dim os As Integer = 0

            InitializeComponent()

            ' Must run before SetupFilterInfo, which depends on the counts this call fills in.
            Call SetupGrid(oSignals, oPeriod, nRec, ox, ol, os)
            Call SetupFilterInfo(nFilterMethod, fFilterPct, ox, ol, os)
            Call SetupSignals(oSignals, oPeriod, nRec)

        End Sub

        ''' <summary>
        ''' For each filter at the period's periodicity and compression, TrackFilter returns its
        ''' name and per-record long/short flag arrays. The flags at nRec become a code in the
        ''' Signal column: 2 for both, 1 for long, -1 for short, 0 for neither. A filter firing both
        ''' ways is counted in both nLongs and nShorts.
        ''' </summary>
        Private Sub SetupGrid(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, _
            ByVal nRec As Integer, ByRef nFilters As Integer, ByRef nLongs As Integer, ByRef nShorts As Integer)

            Dim sName As String, sOper As String
            Dim bLong() As Boolean, bShort() As Boolean
            Dim nFilter As Integer

            Dim orow As DataRow


            'set up data table
            mdtFilters = New DataTable

            'add columns 
            mdtFilters.Columns.Add(EldeLin.modLocalize.TL("Filter"))
            ' Columns added by name alone hold strings, so the codes are stored as "2", "1", "-1"
            ' or "0"; the owner-draw handler compares against those texts.
            mdtFilters.Columns.Add(EldeLin.modLocalize.TL("Signal"))


            'set the column to own draw
            tdbFilters.SetDataBinding(mdtFilters, "", True)

            ' Column 1 is owner drawn so its code is painted as coloured half bars by
            ' tdbFilters_OwnerDrawCell rather than shown as a number.
            tdbFilters.Splits(0).DisplayColumns(1).OwnerDraw = True

            With oSignals

                For nFilter = 0 To .NumFilters(oPeriod.Periodicity, oPeriod.Compression) - 1
                    .TrackFilter(oPeriod.Periodicity, oPeriod.Compression, nFilter, sName, sOper, bLong, bShort)
                    orow = mdtFilters.NewRow
                    orow.Item(0) = sName
                    ' nRec must be a valid index into both arrays, or GetValue throws.
                    If (CBool(bLong.GetValue(nRec)) = True) And (CBool(bShort.GetValue(nRec)) = True) Then
                        orow.Item(1) = 2
                        nShorts = nShorts + 1
                        nLongs = nLongs + 1
                    ElseIf CBool(bLong.GetValue(nRec)) = True Then
                        orow.Item(1) = 1
                        nLongs = nLongs + 1
                    ElseIf CBool(bShort.GetValue(nRec)) = True Then
                        orow.Item(1) = -1
                        nShorts = nShorts + 1
                    Else
                        orow.Item(1) = 0
                    End If
                    nFilters = nFilters + 1
                    mdtFilters.Rows.Add(orow)
                Next nFilter
            End With
        End Sub


        ''' <summary>
        ''' For the percent method, each side's share is rounded to two decimals. For example, 3
        ''' long filters out of 8 give 37.5, which fails a 0.4 threshold shown as 40. With zero
        ''' filters, the 0/0 division yields NaN, so the percent method passes neither side, while
        ''' the all method passes both because 0 equals 0.
        ''' </summary>
        Private Sub SetupFilterInfo(ByVal nFilterMethod As CBlockFilter.enuFilterMethod, ByVal fFilterPct As Single, _
           ByVal nFilters As Integer, ByVal nLongs As Integer, ByVal nShorts As Integer)

            '*** Display counts by category for long/short filters
            lblNumFilters.Text = "# of Filters: " & nFilters
            lblNumLongs.Text = "# of Long Filters: " & nLongs
            lblNumShorts.Text = "# of Short Filters: " & nShorts
            Dim fLongPct As Double = Math.Round((nLongs / nFilters) * 100, 2)
            Dim fShortPct As Double = Math.Round((nShorts / nFilters) * 100, 2)
            '******

            '***** Display Filter method info
            fFilterPct = CSng(Math.Round((fFilterPct * 100), 2))
            ' If the method matches none of these cases, the consensus label keeps its designer
            ' text and both flags stay False.
            Select Case nFilterMethod
                Case CBlockFilter.enuFilterMethod.enuAll
                    lblFilterConsensus.Text = "All of the filters must fire long/short."
                    If nLongs = nFilters Then
                        mbLongPassed = True
                    End If
                    If nShorts = nFilters Then
                        mbShortPassed = True
                    End If
                Case CBlockFilter.enuFilterMethod.enuAny
                    lblFilterConsensus.Text = "Any of the filters must fire long/short."
                    If nLongs > 0 Then
                        mbLongPassed = True
                    End If
                    If nShorts > 0 Then
                        mbShortPassed = True
                    End If
                Case CBlockFilter.enuFilterMethod.enuPercent
                    lblFilterConsensus.Text = fFilterPct & "% of the filters must fire long(" & fLongPct & "%)/short(" & fShortPct & "%)"
                    If fLongPct >= fFilterPct Then
                        mbLongPassed = True
                    End If
                    If fShortPct >= fFilterPct Then
                        mbShortPassed = True
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Loads the long, short and X icons from manifest resources of the resource assembly. The
        ''' result icon is chosen from the signal of oSignals at nRec; a signal of none leaves the
        ''' picture empty.
        ''' </summary>
        Private Sub SetupSignals(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal oPeriod As OSUtility.CPeriod, _
            ByVal nRec As Integer)
            
            Dim oTrack As CVotingSignals.TypeTrack
            Dim oTrackChild As CVotingSignals.TypeTrack

            Dim oRes As New OSVotingEngineResource.VotingEngineResource

            Dim imgL As System.Drawing.Image
            imgL = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico"))
            Dim imgS As System.Drawing.Image
            imgS = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico"))
            Dim imgX As System.Drawing.Image
            imgX = Image.FromStream(oRes.GetType.Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico"))

            oTrack = New CVotingSignals.TypeTrack(oSignals, oPeriod, Nothing, Nothing)

            Select Case oTrack.Signal(nRec)
                Case OSUtility.modSignals.enuSigSign.enuLong
                    picResultSig.Image = imgL
                Case OSUtility.modSignals.enuSigSign.enuShort
                    picResultSig.Image = imgS
            End Select
            'Now get the incomming signals.
            If oSignals.NumChildSignals > 0 Then
                oTrackChild = New CVotingSignals.TypeTrack(oSignals.ChildSignals(0), oPeriod, Nothing, Nothing)
                Select Case oTrackChild.Signal(nRec)
                    Case OSUtility.modSignals.enuSigSign.enuLong
                        picIncommingSig.Image = imgL
                    Case OSUtility.modSignals.enuSigSign.enuShort
                        picIncommingSig.Image = imgS
                End Select
                If oTrackChild.Signal(nRec) <> OSUtility.modSignals.enuSigSign.enuNone Then
                    If oTrack.Signal(nRec) = OSUtility.modSignals.enuSigSign.enuNone Then
                        picResultSig.Image = imgX
                    End If
                End If
        
            End If
        End Sub

#Region " Standard MelriNex Help Code "

        ''' <summary>
        ''' Localizes the fixed captions; the count and consensus labels are built in English in
        ''' SetupFilterInfo.
        ''' </summary>
        Protected Overrides Sub TranslateForm()
            Me.Text = EldeLin.modLocalize.TL("Filters Vote Probe")
            cmdOK.Text = EldeLin.modLocalize.TL("&OK")
            fraFilterConsensus.Text = EldeLin.modLocalize.TL("Entry filter consensus")
            lblIncommingSig.Text = EldeLin.modLocalize.TL("Incomming Signal:")
            lblResultSig.Text = EldeLin.modLocalize.TL("Resulting Signal:")
        End Sub

#End Region

        Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
            Dim strErrorInfo As String = String.Empty 'placeholder for future native errors...

            ' The When filter calls FilterNativeException before the stack unwinds. Only
            ' exceptions it accepts are caught and logged; any others propagate.
            Try
                Me.Close()
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrorInfo, True)
            End Try
        End Sub

        Private Sub tdbFilters_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbFilters.OwnerDrawCell
            Dim strErrorInfo As String = String.Empty 'placeholder for future native errors...

            Try
                Dim oback As New SolidBrush(e.Style.BackColor)
                Dim oLong As New SolidBrush(Color.Green)
                Dim oShort As New SolidBrush(Color.Red)

                ' Marking the event handled stops the grid from drawing the code as text, so the
                ' following If is always entered.
                e.Handled = True

                If e.Handled Then

                    ' The background is filled first so every cell starts clear. A code of 1 or 2
                    ' paints the top half green, and -1 or 2 paints the bottom half red. For
                    ' example, a 20-pixel cell gets green over rows 0 to 10 and red over rows 10
                    ' to 20, while 0 leaves only the background.
                    e.Graphics.FillRectangle(oback, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)


                    If (e.Text = "1") Or (e.Text = "2") Then
                        '*** Paint long half of the bar.
                        e.Graphics.FillRectangle(oLong, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, CInt(e.CellRect.Height / 2))
                    End If
                    If (e.Text = "-1") Or (e.Text = "2") Then
                        '*** Paint short half of the bar.
                        e.Graphics.FillRectangle(oShort, e.CellRect.Left, CInt(e.CellRect.Top + (e.CellRect.Height / 2)), _
                           e.CellRect.Width, CInt(e.CellRect.Height / 2))
                    End If
                End If
                oback.Dispose()
                oLong.Dispose()
                oShort.Dispose()
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrorInfo, True)
            End Try
        End Sub


        ''' <summary>
        ''' Paints through a Graphics from CreateGraphics rather than e.Graphics. The top half turns
        ''' green when the long side passed and the bottom half red when the short side passed,
        ''' using the flags set once in SetupFilterInfo.
        ''' </summary>
        Private Sub pnlFilterConsensus_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlFilterConsensus.Paint
            Dim strErrorInfo As String = String.Empty 'placeholder for future native errors...

            Try
                Dim oLong As New SolidBrush(Color.Green)
                Dim oShort As New SolidBrush(Color.Red)
                Dim oGraphics As Graphics

                oGraphics = pnlFilterConsensus.CreateGraphics
                If mbLongPassed = True Then
                    '*** Paint long half of the bar.
                    oGraphics.FillRectangle(oLong, 0, 0, pnlFilterConsensus.Width, CInt(pnlFilterConsensus.Height / 2))
                End If

                If mbShortPassed = True Then
                    '*** Paint short half of the bar.
                    oGraphics.FillRectangle(oShort, 0, CInt(pnlFilterConsensus.Height / 2), pnlFilterConsensus.Width, pnlFilterConsensus.Height)
                End If
                oGraphics.Dispose()

                oLong.Dispose()
                oShort.Dispose()
            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Runtime.InteropServices.Marshal.GetExceptionPointers, strErrorInfo)
                EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strErrorInfo, True)
            End Try
        End Sub
 End Class
