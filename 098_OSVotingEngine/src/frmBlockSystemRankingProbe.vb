Imports System.ComponentModel
Imports System.Runtime.InteropServices
''' <summary>
''' Read-only probe that lists one row per track for bar nRec. Icons show each track's signal
''' direction and whether its values meet the thresholds passed in.
''' </summary>
Friend Class frmBlockSystemRankingProbe
    Inherits EldeLin.frmBase

    Private moSystemsData As DataTable
    Private moCheckImage As Image
    Private moXImage As Image
    Private moLongImage As Image
    Private moShortImage As Image
    ''' <summary>
    ''' Thresholds are kept as the text passed in. An empty one turns off that column's check, and
    ''' its cells draw normally.
    ''' </summary>
    Private msMaxNumSystems As String
    Private msReqHitRate As String
    Private msReqAnnualRate As String
    Private msMinNumSignals As String

#Region "Contructor"
    '**********************************************************************
    '
    ' Name: New
    ' Inputs: oSignals - The voting signals object
    ' dBTEndDate - The endate of the signal
    ' oDP - The data parameter object
    ' nRec - The record number of the signal
    ' sReqHitRate - Minimum required Hit Rate
    ' sReqAnnualRate - Minimum required Annual Rate
    ' sMinNumSignals - Minimum required number of signals
    ' sMaxNumSystems - Maximum number of systems that can be ranked to give a vote 
    '
    ' Returns: New instance
    '
    ' Notes: The constructor for frmBlockSystemRankingProbe
    '
    ' Revision History:
    ' Date            Description
    ' 3/24/05         Added sMaxNumSystems to allow filtering of ranks
    '**********************************************************************
    Public Sub New(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal oDP As EldeLin.CNSDPBase, ByVal nRec As Integer, ByVal sReqHitRate As String, ByVal sReqAnnualRate As String, ByVal sMinNumSignals As String, ByVal sMaxNumSystems As String)

        'This call is required by the Win Form Designer.
        Call InitializeComponent()

        moSystemsData = New DataTable

        'Save the number of votes to filter blue ranks
        msMaxNumSystems = sMaxNumSystems
        msReqHitRate = sReqHitRate
        msReqAnnualRate = sReqAnnualRate
        msMinNumSignals = sMinNumSignals

        lblMinHitRate.Text = EldeLin.modLocalize.TL("Minimum Hit Rate: " & msReqHitRate)
        lblMinAPR.Text = EldeLin.modLocalize.TL("Minimum Annual Percentage Rate: " & msReqAnnualRate)
        lblMinNumSignals.Text = EldeLin.modLocalize.TL("Minimum Number of Signals: " & msMinNumSignals)
        lblMaxNumSystems.Text = EldeLin.modLocalize.TL("Maximum Number of Systems: " & msMaxNumSystems)

        '
        'Setup the grid columns and load the data
        '
        Call SetupGridColumns()
        ' Order matters here. The table's columns must exist before the grid's display columns are
        ' indexed, and both must exist before rows are loaded.
        Call SetupGridDrawing()
        Call LoadGrid(oSignals, dBTEndDate, nRec, oDP.Compression, oDP.Periodicity)

    End Sub

#End Region

#Region "Grid Setup"
    '**********************************************************************
    '
    ' Name: SetupGridColumns
    ' Inputs: none
    ' Returns: none
    '
    ' Notes: This subroutine add the columns to the grid
    '
    ' Revision History:
    ' Date            Description
    '  3/24/05        Extended the rank number to allow users to see the number of pattern sutdies in use.
    '**********************************************************************
    Sub SetupGridColumns()

        '
        'Add the columnns to the grid
        '
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("System"), Type.GetType("System.String"))
        ' The owner-draw handler picks cells by these column names, so renaming one changes how
        ' its cells are drawn. The column order must match the width and owner-draw indexes below.
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Pass"), Type.GetType("System.Int16"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Signal"), Type.GetType("System.String"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Rank"), Type.GetType("System.String"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Hit Rate"), Type.GetType("System.Int32"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Annual % Rate"), Type.GetType("System.Single"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("# Of Signals"), Type.GetType("System.Int32"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Net Profit"), Type.GetType("System.Single"))
        moSystemsData.Columns.Add(EldeLin.modLocalize.TL("Profit Per Trade"), Type.GetType("System.Single"))

        With Me.tdbSystems
            .DataSource = moSystemsData
            .Splits(0).DisplayColumns(0).Width = 63
            .Splits(0).DisplayColumns(1).Width = 52
            .Splits(0).DisplayColumns(2).Width = 50
            .Splits(0).DisplayColumns(3).Width = 49
            .Splits(0).DisplayColumns(4).Width = 60
            .Splits(0).DisplayColumns(5).Width = 95
            .Splits(0).DisplayColumns(6).Width = 79
            .Splits(0).DisplayColumns(7).Width = 64
            .Splits(0).DisplayColumns(8).Width = 98
        End With

    End Sub

    '**********************************************************************
    '
    ' Name: SetupGridDrawing
    ' Inputs: none
    ' Returns: none
    '
    ' Notes: This subroutine setups up what columns
    '        should be owner drawn.
    '
    ' Revision History:
    ' Date             Description
    ' 11/21/02         Initial version
    '**********************************************************************
    Sub SetupGridDrawing()

        ' Created only to reach its assembly, which holds the icon resources.
        Dim oRes As Object = New OSVotingEngineResource.VotingEngineResource
        Dim imageStream As IO.Stream

        'Make columns owner drawn
        Me.tdbSystems.Splits(0).DisplayColumns(1).OwnerDraw = True
        Me.tdbSystems.Splits(0).DisplayColumns(2).OwnerDraw = True
        Me.tdbSystems.Splits(0).DisplayColumns(3).OwnerDraw = True
        Me.tdbSystems.Splits(0).DisplayColumns(4).OwnerDraw = True
        Me.tdbSystems.Splits(0).DisplayColumns(5).OwnerDraw = True
        Me.tdbSystems.Splits(0).DisplayColumns(6).OwnerDraw = True

        'Load the images we are going to use
        imageStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Check.ico")
        ' The streams are left open because Image.FromStream needs its stream for as long as the
        ' image is used.
        moCheckImage = Image.FromStream(imageStream)

        imageStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.X.ico")
        moXImage = Image.FromStream(imageStream)

        imageStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Long.ico")
        moLongImage = Image.FromStream(imageStream)

        imageStream = oRes.GetType().Assembly.GetManifestResourceStream("OSVotingEngineResource.Short.ico")
        moShortImage = Image.FromStream(imageStream)

    End Sub

    '**********************************************************************
    '
    ' Name: LoadGrid
    ' Inputs: oSignals - The voting signals object
    ' dBTEndDate - The endate of the signal
    ' nRec - The record number of the signal
    ' nCompression - Compression of the current system
    ' nPeriodicity - Periodicity of the current system
    ' Returns: none
    '
    ' Notes: This subroutine fills in the grid.
    '
    ' Revision History:
    ' Date             Description
    ' 11/21/02         Initial version
    '**********************************************************************
    Sub LoadGrid(ByVal oSignals As EldeLin.CVotingSignalsBase, ByVal dBTEndDate As Date, ByVal nRec As Integer, ByVal nCompression As Short, ByVal nPeriodicity As EldeLin.enuPeriodicity)

        Dim nCounts As Integer
        Dim oSysStats As EldeLin.TypeSysStats
        Dim sSysName As String
        Dim fIsLongSignal As Boolean
        Dim fIsShortSignal As Boolean
        Dim oNewRow As DataRow
        Dim ePeriodicity As EldeLin.enuPeriodicity
        Dim nCompr As Short
        Dim nSystemSigSign() As Integer
        Dim nSystemSigEffDate() As Integer
        Dim nDataPoints As Integer

        '
        'Go through all the tracks that are in the signal tests
        '
        For nCounts = 0 To oSignals.NumTracks(nPeriodicity, nCompression) - 1
            oSignals.TrackStatistics(nPeriodicity, nCompression, nCounts, dBTEndDate, oSysStats)
            oNewRow = moSystemsData.NewRow
            oNewRow.Item(0) = ""
            ' These are the defaults for a track with no signals: an empty name, Pass 1 (drawn as
            ' an X) and no signal icon. The row is still added.
            oNewRow.Item(1) = 1
            oNewRow.Item(2) = ""
            ' Rank is a five-character string so the grid sorts it as text. It is a leading digit,
            ' then the 1-based track number zero-padded to four digits; for example, track index 4
            ' gives "00005". The pad length goes negative past 9999 tracks.
            oNewRow.Item(3) = "0" & New String("0"c, 4 - Len(CStr(nCounts + 1))) & CStr(nCounts + 1)
            oNewRow.Item(4) = oSysStats.nHitRate
            oNewRow.Item(5) = oSysStats.fAPR
            ' The signal count is ns plus nl.
            oNewRow.Item(6) = oSysStats.ns + oSysStats.nl
            ' Only net profit is rounded, to two decimals; the other Single values are stored as
            ' returned.
            oNewRow.Item(7) = Math.Round(oSysStats.fNet, 2)
            oNewRow.Item(8) = oSysStats.fAvgPerTrade

            '
            'Now get the signal info itself...name, rank #, signal sign, pass?
            '
            'Now load the tdbgrid with the data
            '
            For nSignal As Integer = 0 To oSignals.TrackSignals(nPeriodicity, nCompression, nCounts, sSysName, fIsLongSignal, fIsShortSignal, ePeriodicity, nCompr, nSystemSigSign, nSystemSigEffDate, Nothing, nDataPoints) - 1
                oNewRow.Item(0) = sSysName
                ' Short is tested first, so a track flagged both ways gets 0. Pass values are -1
                ' for long, 0 for short and 1 for neither. The owner-draw code shows a check for
                ' -1 and 0, an X for 1, and writes "Forced" beside the 0 check.
                If fIsShortSignal Then
                    oNewRow.Item(1) = 0
                ElseIf fIsLongSignal Then
                    oNewRow.Item(1) = -1
                End If

                If Not fIsLongSignal And Not fIsShortSignal Then
                    ' Tracks with neither a long nor a short flag get a leading "9" instead, e.g.
                    ' "90005", so they sort after every flagged track. The owner-draw code drops
                    ' this first digit before it shows or tests the number.
                    oNewRow.Item(3) = "9" & New String("0"c, 4 - Len(CStr(nCounts + 1))) & CStr(nCounts + 1)
                End If

                'Get the signal for that system
                If CInt(nSystemSigEffDate.GetValue(nSignal)) = nRec Then
                    ' Only a signal dated exactly on bar nRec sets the Signal column. A buy gives
                    ' "1" and draws the long icon; a sell gives "-1" and draws the short icon. If
                    ' several fall on that bar, the last one wins.
                    If OSUtility.modSignals.SigSign(CInt(nSystemSigSign.GetValue(nSignal))) = OSUtility.modSignals.enuSigSign.enuLong Then
                        oNewRow.Item(2) = "1"
                    End If

                    If OSUtility.modSignals.SigSign(CInt(nSystemSigSign.GetValue(nSignal))) = OSUtility.modSignals.enuSigSign.enuShort Then
                        oNewRow.Item(2) = "-1"
                    End If
                ElseIf CInt(nSystemSigEffDate.GetValue(nSignal)) > nRec Then
                    ' Stops at the first signal after bar nRec, which relies on signals coming in
                    ' ascending effective-date order.
                    Exit For
                End If
            Next nSignal

            moSystemsData.Rows.Add(oNewRow)
        Next nCounts

    End Sub


#End Region

#Region "Form Utility Functions"
    '**********************************************************************
    '
    ' Name: TranslateForm
    ' Inputs: none
    ' Returns: none
    '
    ' Notes: Does any translating of text on the form needed to be done on
    '        specific languages
    '
    ' Revision History:
    ' Date             Description
    ' 7/28/00          Initial version
    '**********************************************************************
    Protected Overrides Sub TranslateForm()

        Me.Text = EldeLin.modLocalize.TL("Performance Vote Probe")
        cmdOK.Text = EldeLin.modLocalize.TL("&OK")

    End Sub


#End Region

#Region "Event Handlers"
    '**********************************************************************
    '
    ' Name: cmdOK_Click
    ' Inputs: sender, e - standard inputs
    ' Returns: none
    '
    ' Notes: This subroutine closes the form
    '
    ' Revision History:
    ' Date             Description
    ' 11/21/02         Initial version
    '**********************************************************************
    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sStackTrace As String = String.Empty

        Try
            'Close the form
            Me.Close()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            'System has run out of stack space, we can't recover from this.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description,
                ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStackTrace,
                True)
        End Try
    End Sub

    ' Owner draw cells in tdbSystems
    Private Sub tdbSystems_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbSystems.OwnerDrawCell

        Dim sStackTrace As String = String.Empty

        Try
            Dim oBackBrush As SolidBrush
            Dim oTextBrush As SolidBrush
            Dim oDrawImage As System.Drawing.Image = Nothing
            Dim fPass As Boolean = False
            Dim sMessage As String = ""

            If e.Column.Name = EldeLin.modLocalize.TL("Pass") Then
                e.Handled = True

                'Set the passed variable
                If e.Text = "0" Then
                    fPass = False
                    sMessage = "Forced"
                Else
                    fPass = True
                End If

                'Check for forced pass or failed pass
                If (e.Text = "-1" Or e.Text = "0") Then
                    'Pass
                    oDrawImage = moCheckImage
                ElseIf e.Text = "1" Then
                    'Fail
                    oDrawImage = moXImage
                Else
                    ' Any other value falls back to the grid's default drawing.
                    e.Handled = False
                End If

            ElseIf e.Column.Name = EldeLin.modLocalize.TL("Signal") Then
                e.Handled = True
                ' The Signal column shows only the icon, never text.
                fPass = True

                'XIP long or short signal
                If e.Text = "1" Then
                    oDrawImage = moLongImage
                ElseIf e.Text = "-1" Then
                    oDrawImage = moShortImage
                Else
                    e.Handled = False
                End If

            ElseIf e.Column.Name = EldeLin.modLocalize.TL("Rank") And msMaxNumSystems <> "" Then
                e.Handled = True
                ' Strips the leading marker digit and the zeros, so "90005" is shown as "5" and
                ' compared as 5. A rank equal to the maximum passes.
                sMessage = CStr(CInt(e.Text.Substring(1)))

                'Check to make sure the number is below the # of patterns allowed
                If CInt(msMaxNumSystems) >= CInt(e.Text.Substring(1)) Then
                    'Pass
                    oDrawImage = moCheckImage
                Else
                    'Fail
                    oDrawImage = moXImage
                End If
            ElseIf e.Column.Name = EldeLin.modLocalize.TL("Hit Rate") And msReqHitRate <> "" Then
                e.Handled = True

                'Check to make sure the Hit Rate is above the user defined # 
                If CSng(msReqHitRate) <= CSng(e.Text) Then
                    'Pass
                    oDrawImage = moCheckImage
                Else
                    'Fail
                    oDrawImage = moXImage
                End If
            ElseIf e.Column.Name = EldeLin.modLocalize.TL("Annual % Rate") And msReqAnnualRate <> "" Then
                e.Handled = True

                'Check to make sure the Annual Rate is above the user defined # 
                If CSng(msReqAnnualRate) <= CSng(e.Text) Then
                    'Pass
                    oDrawImage = moCheckImage
                Else
                    'Fail
                    oDrawImage = moXImage
                End If
            ElseIf e.Column.Name = EldeLin.modLocalize.TL("# Of Signals") And msMinNumSignals <> "" Then
                e.Handled = True

                'Check to make sure the number of signals is above the user defined # 
                If CSng(msMinNumSignals) <= CSng(e.Text) Then
                    'Pass
                    oDrawImage = moCheckImage
                Else
                    'Fail
                    oDrawImage = moXImage
                End If
            End If

            ' Each handled cell is painted over in full: first the background, then the icon at a
            ' 2-pixel inset, then the text 4 pixels right of the icon.
            If e.Handled Then
                'Draw the background color
                oBackBrush = New SolidBrush(e.Style.BackColor)
                oTextBrush = New SolidBrush(e.Style.ForeColor)
                e.Graphics.FillRectangle(oBackBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)

                'Draw the image
                If Not oDrawImage Is Nothing Then
                    e.Graphics.DrawImage(oDrawImage, e.CellRect.Left + 2, e.CellRect.Top + 2)
                End If

                'Draw the text
                If fPass = False Then
                    If sMessage = "" Then
                        e.Graphics.DrawString(e.Text, e.Column.Style.Font, oTextBrush, _
                            e.CellRect.Left + oDrawImage.Width + 4, _
                            e.CellRect.Top)
                    Else
                        e.Graphics.DrawString(sMessage, e.Column.Style.Font, oTextBrush, _
                            e.CellRect.Left + oDrawImage.Width + 4, _
                            e.CellRect.Top)
                    End If

                End If

                ' Brushes are created on every paint of a handled cell, so they are disposed here
                ' each time.
                oBackBrush.Dispose()
                oTextBrush.Dispose()
            End If
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sStackTrace)
            'System has run out of stack space, we can't recover from this.
            EldeLin.modOTError.LogError(ex, Err.Number, Err.Description,
                ex.StackTrace + vbNewLine + vbNewLine + "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + sStackTrace,
                True)
        End Try
    End Sub

#End Region

End Class
