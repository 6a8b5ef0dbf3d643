'This form draws data samples file as a scatter plot. 
#Region " Namespaces "
Imports EldeLin
#End Region

Public Class frmBlockGASignalsScatter
    Inherits EldeLin.frmBase

#Region " Member Variables "
    ''' <summary>
    ''' Supplied by the caller and read on every redraw; each row must have a Date column and the
    ''' columns named in the Select Case of DrawScatter.
    ''' </summary>
    Private mdtSamples As DataTable
    ''' <summary>
    ''' Chooses the point color in DrawScatter: green when True, red when False.
    ''' </summary>
    Private mbLong As Boolean
    Private mbInitializing As Boolean        'So set up happens faster.
#End Region

    ''' <summary>
    ''' dtSamples holds one row per data sample: its Date and the statistics the combo offers.
    ''' </summary>
    Public Sub New(ByVal dtSamples As DataTable, ByVal bLong As Boolean)
        InitializeComponent()

        mdtSamples = dtSamples
        mbLong = bLong

        ' Setting SelectedIndex below raises SelectedIndexChanged, which calls DrawScatter; with
        ' the flag set that call does nothing, and the chart is drawn once by the DrawScatter call
        ' after the flag is cleared.
        mbInitializing = True
        ' The order of these items must match the Case numbers in DrawScatter, since the selected
        ' index, not the translated text, picks the data column.
        cmbFitness.Items.AddRange(New Object() {modLocalize.TL("Profit"), modLocalize.TL("APR"), modLocalize.TL("SNR"), _
            modLocalize.TL("Excursion"), modLocalize.TL("Wilders Risk"), modLocalize.TL("Bars in Trade")})
        cmbFitness.SelectedIndex = 0
        mbInitializing = False
        DrawScatter()
    End Sub

#Region " Private Functions "

    Private Sub DrawScatter()
        If Not mbInitializing Then
            ' fill data and draw result

            c1cOutput2D.Visible = True
            c1cOutput2D.Footer.Visible = False

            Dim i As Integer

            c1cOutput2D.ChartArea.AxisX.Text = "Date"
            ' ---axis labels---
            c1cOutput2D.ChartArea.AxisY.Text = cmbFitness.SelectedItem.ToString

            c1cOutput2D.ChartArea.AxisX.Thickness = 1
            ' X values are Dates, so the X axis annotations are formatted as short dates.
            c1cOutput2D.ChartArea.AxisX.AnnoFormat = C1.Win.C1Chart.FormatEnum.DateShort
            c1cOutput2D.ChartArea.AxisY.Thickness = 1
            c1cOutput2D.ChartArea.AxisY2.Thickness = 1

            ' ---color the axis---
            c1cOutput2D.ChartArea.AxisY2.ForeColor = c1cOutput2D.ChartArea.AxisY.ForeColor
            Dim dsc As C1.Win.C1Chart.ChartDataSeriesCollection
            ' ---get the data series collection---
            dsc = c1cOutput2D.ChartGroups(0).ChartData.SeriesList
            ' clear all data
            dsc.Clear()
            ' add a new series
            Dim ds As C1.Win.C1Chart.ChartDataSeries
            ' The series list is cleared first, so each redraw holds exactly one series and
            ' switching statistics replaces the old points.
            ds = dsc.AddNewSeries
            ' draw scattered points
            ds.SymbolStyle.Color = IIf(mbLong, Color.Green, Color.Red)
            ' No connecting line, only small box symbols, which makes the series a scatter plot.
            ds.LineStyle.Pattern = C1.Win.C1Chart.LinePatternEnum.None
            ds.SymbolStyle.Size = 3
            ds.SymbolStyle.Shape = C1.Win.C1Chart.SymbolShapeEnum.Box
            ' The point arrays are sized to the row count before X and Y are set by index; an
            ' empty table gives an empty chart.
            ds.PointData.Length = mdtSamples.Rows.Count

            Dim sField As String

            For i = 0 To mdtSamples.Rows.Count - 1
                ds.X(i) = mdtSamples.Rows(i)("Date")
                ' Maps the combo index to a column name; e.g. index 4, shown as Wilders Risk,
                ' reads the WildersRisk column.
                Select Case cmbFitness.SelectedIndex
                    Case 0
                        sField = "Profit"
                    Case 1
                        sField = "APR"
                    Case 2
                        sField = "SNR"
                    Case 3
                        sField = "Excursion"
                    Case 4
                        sField = "WildersRisk"
                    Case 5
                        sField = "BarsInTrade"
                End Select
                ds.Y(i) = mdtSamples.Rows(i).Item(sField)
            Next i
        End If
    End Sub

#End Region

#Region " Overrides "

    Protected Overrides Sub TranslateForm()
        Me.Text = modLocalize.TL("Data Samples Scatter Plot")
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

    ''' <summary>
    ''' Every change of the chosen statistic rebuilds the whole series; errors that pass the
    ''' native-exception filter are logged with sNativeErrorInfo appended to the stack trace.
    ''' </summary>
    Private Sub cmbFitness_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbFitness.SelectedIndexChanged
        Const sPROCEDURE_NAME As String = "cmbFitness_SelectedIndexChanged"
        Dim sNativeErrorInfo As String = String.Empty

        Try
            DrawScatter()    'Draw the chart
        Catch ex As System.Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sNativeErrorInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeErrorInfo, True)
        End Try
    End Sub

#End Region


End Class
