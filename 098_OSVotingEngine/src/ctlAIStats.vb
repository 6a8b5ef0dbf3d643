' Shows per-bin statistics of one variable in a read-only grid. Initialize must run once before
' DisplayGridStats. It builds the mdtStatistics columns, locks the matching grid columns, wraps
' the grid in CGrid, then binds tdbStatistics to a DataView over the table. Each later
' DisplayGridStats call clears and refills the table through that view and labels the bins by
' input type.
Imports System.Data
Imports EldeLin
Friend Class ctlAIStats
    Inherits ctlBase

    ''' <summary>
    ''' Holds one row per bin and is cleared on every DisplayGridStats call.
    ''' </summary>
    Private mdtStatistics As DataTable
    ''' <summary>
    ''' Bound to tdbStatistics; rows are added through this view so the grid shows them.
    ''' </summary>
    Private mdvStatistics As DataView
    ''' <summary>
    ''' Gives tdbStatistics extended multi-selection; WithEvents lets this class handle its events.
    ''' </summary>
    Private WithEvents moGridStatistics As OSUtility.CGrid

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Protected Overrides Sub TranslateForm()
        ToolTip1.SetToolTip(tdbStatistics, TL("View the Data Mining Statistics."))
    End Sub

    Friend Sub Initialize()
        ' The order matters: the table must exist before BindDataTables wraps it in mdvStatistics,
        ' and DisplayGridStats needs both.
        Call InitializeDataTable()
        Call InitGrid()
        Call BindDataTables()
    End Sub

    Private Sub InitializeDataTable()
        mdtStatistics = New DataTable
        ' Bin Value is a string column so it can hold labels such as Long as well as bin numbers.
        mdtStatistics.Columns.Add("Bin Value", System.Type.GetType("System.String"))
        mdtStatistics.Columns.Add("Low Value", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("High Value", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Median", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Avg Target", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Max Target", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Min Target", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Upper Quartile", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Lower Quartile", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("St Dev", System.Type.GetType("System.Single"))
        mdtStatistics.Columns.Add("Samples", System.Type.GetType("System.Int32"))
    End Sub

    ''' <summary>
    ''' Locks every column so the statistics cannot be edited, then allows whole-row selection.
    ''' </summary>
    Private Sub InitGrid()
        'Set some column properties
        tdbStatistics.Splits(0).DisplayColumns("Bin Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Low Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("High Value").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Median").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Avg Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Max Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Min Target").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Upper Quartile").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Lower Quartile").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("St Dev").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Samples").Locked = True
        moGridStatistics = New OSUtility.CGrid(tdbStatistics, OSUtility.CGrid.enuMultiSelect.enuMultiSelectExtended, False)
        tdbStatistics.AllowRowSelect = True
    End Sub

    Private Sub BindDataTables()
        '===========================
        ' Set data views
        '===========================
        mdvStatistics = New DataView(mdtStatistics)

        'Bind the grid to the data view
        tdbStatistics.SetDataBinding(mdvStatistics, "", True)
    End Sub

    ''' <summary>
    ''' The length of afBinLow sets the bin count, and every other statistics array is read at the
    ''' same index, so each must be at least that long. When afBinLow is Nothing or empty, the table
    ''' is only cleared and column visibility stays as it was.
    ''' </summary>
    Friend Sub DisplayGridStats(ByVal tVariableStats As OSUtility.modMiningUtils.tVariableStatistics, ByVal nInputType As Integer)
        Dim DrvCurrentRow As DataRowView
        Dim i As Integer

        mdtStatistics.Clear()
        If tVariableStats.afBinLow Is Nothing = False Then
            If tVariableStats.afBinLow.Length > 0 Then
                For i = 0 To tVariableStats.afBinLow.Length - 1
                    DrvCurrentRow = mdvStatistics.AddNew
                    ' nInputType 1 labels bin 0 False and any later bin True, leaving Low Value
                    ' and High Value empty.
                    If nInputType = 1 Then 'Indicators
                        If i = 0 Then
                            DrvCurrentRow.Item("Bin Value") = "False"
                        Else
                            DrvCurrentRow.Item("Bin Value") = "True"
                        End If
                    ElseIf nInputType = 2 Then 'Zone
                        ' nInputType 2 labels bins 0, 1 and 2 as No Signal, Long and Short; any
                        ' bin past 2 is also labelled Short.
                        If i = 0 Then
                            DrvCurrentRow.Item("Bin Value") = "No Signal"
                        ElseIf i = 1 Then
                            DrvCurrentRow.Item("Bin Value") = "Long"
                        Else
                            DrvCurrentRow.Item("Bin Value") = "Short"
                        End If
                    Else 'Continuous bin the Values
                        ' Other types number bins from 1, so bin index 0 is stored as the text 1,
                        ' together with its low and high bounds.
                        DrvCurrentRow.Item("Bin Value") = i + 1
                        DrvCurrentRow.Item("Low Value") = tVariableStats.afBinLow(i)
                        DrvCurrentRow.Item("High Value") = tVariableStats.afBinHigh(i)
                    End If
                    DrvCurrentRow.Item("Median") = tVariableStats.afMedian(i)
                    DrvCurrentRow.Item("Avg Target") = tVariableStats.afAvg(i)
                    DrvCurrentRow.Item("Max Target") = tVariableStats.afMax(i)
                    DrvCurrentRow.Item("Min Target") = tVariableStats.afMin(i)
                    DrvCurrentRow.Item("Upper Quartile") = tVariableStats.afQuartileUp(i)
                    DrvCurrentRow.Item("Lower Quartile") = tVariableStats.afQuartileDown(i)
                    DrvCurrentRow.Item("St Dev") = tVariableStats.afStDev(i)
                    DrvCurrentRow.Item("Samples") = tVariableStats.anSamples(i)
                    ' EndEdit commits the row started by AddNew into mdtStatistics.
                    DrvCurrentRow.EndEdit()
                Next

                ' Low, High and Median columns are visible only for types above 2; for types 1 and
                ' 2 Median is still filled but hidden.
                tdbStatistics.Splits(0).DisplayColumns("Low Value").Visible = CBool(nInputType > 2)
                tdbStatistics.Splits(0).DisplayColumns("High Value").Visible = CBool(nInputType > 2)
                tdbStatistics.Splits(0).DisplayColumns("Median").Visible = CBool(nInputType > 2)
            End If
        End If
    End Sub

End Class
