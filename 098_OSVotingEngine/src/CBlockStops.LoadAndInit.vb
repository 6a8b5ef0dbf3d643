' Keeps a solution's stop, stop-parameter, entry-rule and re-entry-rule tables, all named with the
' msUniqueID prefix, in step with the stops registered in gcolAllStops. It then loads those tables
' into memory and builds the runtime stop and execution settings from them. UpdateStops writes the
' database first. LoadStops reads the four tables into DataTables and links each stop to its
' parameter rows. InitStops, InitEntryExecution and InitReEntryExecution build their records from
' those tables, so LoadStops must run before them. InitStops also branches on mtExitExecution, so
' InitExitExecution or InitDefaultExitExecution has to set it first.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports OSUtility
Imports System.Data.OleDb

Partial Public Class CBlockStops
    Inherits CStrategyBlockBase

#Region "Members"

#End Region

#Region "UpdateDatabase"
    ''' <summary>
    ''' Returns True when an enabled stop was removed, orphan parameter rows were deleted, or a
    ''' compiled stop's parameters were rewritten. For a new solution it instead seeds the entry and
    ''' re-entry rule tables and inserts every registered stop.
    ''' </summary>
    Private Function UpdateStops(ByVal oConnection As CADOConnection, ByVal bNewlyCreating As Boolean) As Boolean
        Dim oRead As System.Data.Common.DbDataReader
        Dim adtStops As DataTable
        Dim advStops As DataView
        Dim advParameters As DataView
        Dim oStop As CStopBase
        Dim bDeleted As Boolean
        Dim bReturnEnabled As Boolean
        Dim sStop As String
        Dim lCount As Integer

        If Not bNewlyCreating Then
            ' First pass over the saved rows: a stop no longer registered in gcolAllStops loses
            ' its stop row and its parameter rows. Removing a stop that was enabled sets the
            ' return flag.
            oRead = oConnection.GetDataReader("SELECT [Stop], Enabled FROM [" & msUniqueID & "_Stops] ORDER BY Stop ASC")
            Do While oRead.Read
                sStop = oRead.GetString(0)
                If Not gcolAllStops.ContainsKey(sStop) Then
                    If oRead.GetBoolean(1) Then bReturnEnabled = True
                    Log("Deleting stop: '" & sStop & "'")
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Stops] WHERE [Stop]='" & SQLFixup(sStop) & "'")
                    oConnection.ExecuteNonQuery("DELETE * FROM [" & msUniqueID & "_Parameters] WHERE [Stop]='" & SQLFixup(sStop) & "'")
                End If
            Loop
            oRead.Close()
            oRead = Nothing

            ' Cleanup parameters that don't have a Stop
            If oConnection.ExecuteNonQuery("DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Stop] NOT IN (SELECT [Stop] FROM [" & msUniqueID & "_Stops])") > 0 Then bReturnEnabled = True
        Else
            ' a newly created solution - add the default entry and re-entry rules to the database
            AddRulesToTables(oConnection)
        End If

        ' Read after the deletions, so only stops that are still registered, plus any inserted by
        ' AddRulesToTables' callers, appear here.
        adtStops = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Stop ASC", msUniqueID & "_Stops")
        advStops = New DataView(adtStops)
        ' Sorting on Stop is what lets advStops.Find look a stop up by name in the last pass.
        advStops.Sort = "Stop"
        advStops.RowStateFilter = DataViewRowState.CurrentRows

        ' Holds every parameter row; the RowFilter below narrows it to one stop at a time.
        advParameters = oConnection.GetDataView("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Stop ASC", msUniqueID & "_Parameters")

        If Not bNewlyCreating Then
            ' Second pass, existing solutions only. Every row left is registered, because the
            ' first pass removed the rest, so the gcolAllStops lookup finds a ProgID.
            For lCount = 0 To adtStops.Rows.Count - 1
                sStop = adtStops.Rows(lCount).Item("Stop")

                oStop = CVotingEngineLib.CreateStopObject(CStr(gcolAllStops.Item(sStop)))
                advParameters.RowFilter = "Stop='" & SQLFixup(sStop) & "'"
                ' A compiled stop whose row count differs from its parameter count has its rows
                ' rebuilt, for example 3 saved rows against 4 parameters. A stop that is not
                ' compiled keeps its rows unchanged even on a mismatch.
                If advParameters.Count <> oStop.NumParameters Then
                    If oStop.Compiled Then
                        bReturnEnabled = True
                        Log(TL("Mismatch between number of parameters (%1) in table, and in the stop (%2). Re-adding parameters for: %3", advParameters.Count, oStop.NumParameters, sStop))
                        AddStopParametersToTable(oConnection, oStop, sStop)
                    End If
                End If
                oStop.Dispose()
            Next
        End If
        ' Figure out which stops need to be added
        For lCount = 0 To gcolAllStops.Count - 1
            ' Third pass over every registered stop, to insert those the table lacks; each created
            ' stop object is disposed after use.
            sStop = gcolAllStops.GetKey(lCount)
            oStop = CVotingEngineLib.CreateStopObject(CStr(gcolAllStops.GetByIndex(lCount)))
            If bNewlyCreating Then
                ' On a new solution only "Fixed Loss Stop" and "Eights Stop" get True, compared
                ' case-insensitively. AddStopToTable takes this value as Enabled, so those two
                ' start enabled and every other stop starts disabled.
                bDeleted = bNewlyCreating And (StrComp(oStop.Name, "Fixed Loss Stop", vbTextCompare) = 0 Or StrComp(oStop.Name, "Eights Stop", vbTextCompare) = 0)
                AddStopToTable(oConnection, oStop, bDeleted)
                AddStopParametersToTable(oConnection, oStop, oStop.Name)
            Else
                ' Find returns -1 when no row has this name, so only stops missing from the table
                ' are inserted.
                If advStops.Find(sStop) < 0 Then
                    ' bNewlyCreating is always False on this branch, so stops registered since the
                    ' last run are saved as disabled.
                    AddStopToTable(oConnection, oStop, bNewlyCreating)
                    AddStopParametersToTable(oConnection, oStop, oStop.Name)
                End If
            End If
            oStop.Dispose()
        Next lCount

        adtStops.Clear()
        adtStops.Dispose()
        adtStops = Nothing

        advStops.Dispose()
        advStops = Nothing

        advParameters.Dispose()
        advParameters = Nothing

        ' Callers get True only for the cases set above; adding new stops never sets it.
        Return bReturnEnabled
    End Function

    ''' <summary>
    ''' Deletes any row with the stop's name before inserting, so calling it again replaces the row
    ''' rather than duplicating it. Optimize is always stored as 0. Unit and EntryCalcOption store
    ''' the integer values of the stop's current settings.
    ''' </summary>
    Private Sub AddStopToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, ByVal bEnable As Boolean)
        Dim sSQL As String

        sSQL = "DELETE FROM [" & msUniqueID & "_Stops] WHERE [Stop]='" & SQLFixup(oStop.Name) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_Stops] ([Stop], [Enabled], [Optimize], [Unit], [EntryCalcOption]) VALUES ('" & SQLFixup(oStop.Name) & "', " & CStr(IIf(bEnable, "1", "0")) & ", 0, " & CInt(oStop.Unit).ToString & ", " & CInt(oStop.EntryCalcOption).ToString & ")"
        oConnection.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Each of the two calls empties its own table first, so repeated calls do not pile up rows.
    ''' </summary>
    Private Sub AddRulesToTables(ByVal oConnection As CADOConnection)
        AddEntryRulesToTables(oConnection)
        AddReEntryRulesToTables(oConnection)
    End Sub

    ''' <summary>
    ''' Rebuilds the entry-rule table. Two TimeBoundary rows take Parameter 0 and 1. The parameters
    ''' of the "Highest High Price" indicator follow from Parameter 2, then a Time Limit row under
    ''' the indicator's name. That indicator must be registered in gcolAllIndicators.
    ''' </summary>
    Private Sub AddEntryRulesToTables(ByVal oConnection As CADOConnection)
        Dim lCount As Integer
        Dim sSQL As String
        Dim oIndicator As CIndicatorBase

        lCount = 0
        oIndicator = CVotingEngineLib.CreateIndicatorObject(CStr(gcolAllIndicators.Item("Highest High Price")))

        ' Delete all the old ones just in case they didn't clean up last time
        sSQL = "DELETE * FROM [" & msUniqueID & "_EntryParameters]"
        oConnection.ExecuteNonQuery(sSQL)

        ' Minutes After Open ranges from 0 to 90 in steps of 10, with default 0 and not optimized.
        ' The next row gives Minutes Before Close the same range.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup("TimeBoundary") & "', " & CStr(0) & ", " & "'" & SQLFixup("Minutes After Open") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(90) & ", " & NumericToUS(10) & ", " & NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup("TimeBoundary") & "', " & CStr(1) & ", " & "'" & SQLFixup("Minutes Before Close") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(90) & ", " & NumericToUS(10) & ", " & NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        ' Indicator parameters are numbered from 2 because 0 and 1 are taken by the TimeBoundary
        ' rows.
        For lCount = 0 To oIndicator.NumParameters - 1
            sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup(oIndicator.Name) & "', " & CStr(lCount + 2) & ", " & "'" & SQLFixup(oIndicator.ParameterName(lCount)) & "', " & CStr(oIndicator.ParameterOptimized(lCount)) & ", " & NumericToUS(oIndicator.ParameterMinValue(lCount)) & ", " & NumericToUS(oIndicator.ParameterMaxValue(lCount)) & ", " & NumericToUS(oIndicator.ParameterIncrementValue(lCount)) & ", " & NumericToUS(oIndicator.ParameterFixedValue(lCount)) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next lCount

        ' After the For loop lCount equals NumParameters, so Time Limit takes the next free
        ' number. With 2 indicator parameters, those use 2 and 3 and Time Limit gets 4. It ranges
        ' from 0 to 5 in steps of 1, with default 5.
        sSQL = "INSERT INTO [" & msUniqueID & "_EntryParameters] ([EntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup(oIndicator.Name) & "', " & CStr(lCount + 2) & ", " & "'" & SQLFixup("Time Limit") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(5) & ", " & NumericToUS(1) & ", " & NumericToUS(5) & ")"
        oConnection.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Empties the re-entry table and inserts three rows under rule "ReEntry", none optimized.
    ''' N-Times runs 0 to 3 with default 1, Max Loss runs 1 to 5 with default 1, and Time Limit runs
    ''' 0 to 5 with default 0.
    ''' </summary>
    Private Sub AddReEntryRulesToTables(ByVal oConnection As CADOConnection)
        Dim sSQL As String

        sSQL = "DELETE * FROM [" & msUniqueID & "_ReEntryParameters]"
        oConnection.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup("ReEntry") & "', " & CStr(0) & ", " & "'" & SQLFixup("N-Times") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(3) & ", " & NumericToUS(1) & ", " & NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup("ReEntry") & "', " & CStr(1) & ", " & "'" & SQLFixup("Max Loss") & "', " & CStr(False) & ", " & NumericToUS(1) & ", " & NumericToUS(5) & ", " & NumericToUS(1) & ", " & NumericToUS(1) & ")"
        oConnection.ExecuteNonQuery(sSQL)

        sSQL = "INSERT INTO [" & msUniqueID & "_ReEntryParameters] ([ReEntryRule], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup("ReEntry") & "', " & CStr(2) & ", " & "'" & SQLFixup("Time Limit") & "', " & CStr(False) & ", " & NumericToUS(0) & ", " & NumericToUS(5) & ", " & NumericToUS(1) & ", " & NumericToUS(0) & ")"
        oConnection.ExecuteNonQuery(sSQL)
    End Sub

    ''' <summary>
    ''' Replaces all parameter rows keyed by sName with one row per stop parameter, numbered from 0.
    ''' Each row takes the stop's name, optimize flag, range and increment for that parameter, and
    ''' stores its fixed value as DefaultValue.
    ''' </summary>
    Private Sub AddStopParametersToTable(ByVal oConnection As CADOConnection, ByVal oStop As CStopBase, ByVal sName As String)
        Dim lCount As Integer
        Dim sSQL As String

        sSQL = "DELETE FROM [" & msUniqueID & "_Parameters] WHERE [Stop]='" & SQLFixup(sName) & "'"
        oConnection.ExecuteNonQuery(sSQL)

        For lCount = 0 To oStop.NumParameters - 1
            sSQL = "INSERT INTO [" & msUniqueID & "_Parameters] ([Stop], [Parameter], [ParameterName], [Optimize], [MinValue], [MaxValue], [Increment], [DefaultValue]) VALUES ('" & SQLFixup(sName) & "', " & CStr(lCount) & ", " & "'" & SQLFixup(oStop.ParameterName(lCount)) & "', " & CStr(oStop.ParameterOptimized(lCount)) & ", " & NumericToUS(oStop.ParameterMinValue(lCount)) & ", " & NumericToUS(oStop.ParameterMaxValue(lCount)) & ", " & NumericToUS(oStop.ParameterIncrementValue(lCount)) & ", " & NumericToUS(oStop.ParameterFixedValue(lCount)) & ")"
            oConnection.ExecuteNonQuery(sSQL)
        Next lCount
    End Sub
#End Region

#Region "Initialize"

    ''' <summary>
    ''' Disposes the tables from any earlier load before replacing them, so this can run more than
    ''' once.
    ''' </summary>
    Private Sub LoadStops(ByVal oConnection As CADOConnection)
        ' Load all the stop info and parameters
        If (mdtStops IsNot Nothing) Then mdtStops.Dispose()
        If (mdtParameters IsNot Nothing) Then mdtParameters.Dispose()
        If (mdsData IsNot Nothing) Then mdsData.Dispose()
        If (mdtEntryParameters IsNot Nothing) Then mdtEntryParameters.Dispose()
        If (mdtReEntryParameters IsNot Nothing) Then mdtReEntryParameters.Dispose()

        ' InitStops walks the rows in this order: disabled stops first, then enabled, each group
        ' by name.
        mdtStops = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Stops] ORDER BY Enabled ASC, Stop ASC", msUniqueID & "_Stops")
        mdtParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_Parameters] ORDER BY Stop ASC, Parameter ASC", msUniqueID & "_Parameters")
        ' The relation is named "Parameters" and joins on the Stop columns. InitStop fetches a
        ' stop's rows through GetChildRows("Parameters"), so that name must stay the same in both
        ' places.
        mdsData = CADOConnection.ConnectTables("Parameters", mdtStops, "Stop", mdtParameters, "Stop")

        ' Ordering by Parameter matters because InitEntryExecution reads these rows by position.
        mdtEntryParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_EntryParameters] ORDER BY Parameter ASC", msUniqueID & "_EntryParameters")
        mdtReEntryParameters = oConnection.GetDataTable("SELECT * FROM [" & msUniqueID & "_ReEntryParameters] ORDER BY ReEntryRule ASC, Parameter ASC", msUniqueID & "_ReEntryParameters")
    End Sub

    ''' <summary>
    ''' Disposes the stop objects built by an earlier call, then rebuilds mcolStops keyed by stop
    ''' name. mbMechanicalExits ends False only when a next-pivot-point stop gets installed.
    ''' </summary>
    Private Sub InitStops()
        Dim stStopInfo As TypeStopInfo
        Dim oStop As CStopBase
        Dim sStop As String
        Dim sProgID As String
        Dim lCount As Integer

        If Not mcolStops Is Nothing Then
            For Each stStopInfo In mcolStops.Values
                stStopInfo.oStop.Dispose()
            Next
        End If

        mbMechanicalExits = True
        ' With market-reversal exits the saved stop table is ignored. Only "Next Pivot Point exit" is
        ' installed, working in points from closing prices.
        If mtExitExecution.mnExecution = enumExitExecution.enuMarketReversal Then
            ' The capacity of 2 only sizes the list at the start; it sets no limit.
            mcolStops = New SortedList(2)
            sStop = "Next Pivot Point exit"
            ' When this stop is not registered, the list stays empty and mbMechanicalExits stays
            ' True.
            If gcolAllStops.Contains(sStop) Then
                sProgID = CStr(gcolAllStops.Item(sStop))
                oStop = CVotingEngineLib.CreateStopObject(sProgID)
                ' The unit, entry calculation and close-price settings are fixed here, not read
                ' from the table.
                oStop.Unit = enuPriceUnit.enuPriceUnitPoints
                oStop.EntryCalcOption = INSStops.enuEntryCalcOptions.enuClose

                oStop.UseClosePrice = True

                stStopInfo = New TypeStopInfo(oStop)
                With stStopInfo
                    .bEnabled = True
                    .bOptimize = False
                End With
                mcolStops.Add(oStop.Name, stStopInfo)
                mbMechanicalExits = False
            End If

            ' Reversing signals are always on in this mode.
            mbReversingSignals = True
        Else
            ' Only rows whose Enabled is true and whose stop is still registered become stop
            ' objects. SortedList.Add throws if two rows produce the same oStop.Name.
            mcolStops = New SortedList(mdtStops.Rows.Count + 2)
            For lCount = 0 To mdtStops.Rows.Count - 1
                If CBool(mdtStops.Rows(lCount).Item("Enabled")) Then
                    sStop = CStr(mdtStops.Rows(lCount).Item("Stop"))
                    If gcolAllStops.Contains(sStop) Then
                        sProgID = CStr(gcolAllStops.Item(sStop))
                        InitStop(mdtStops.Rows(lCount), sProgID, oStop, stStopInfo)
                        mcolStops.Add(oStop.Name, stStopInfo)
                        ' Any next-pivot-point stop among the enabled rows turns mechanical exits
                        ' off.
                        If TypeOf oStop Is OSStops.CStops_NextPivotPoint Then
                            mbMechanicalExits = False
                        End If
                    End If
                End If
            Next lCount

            ' Only enabled rows were added, so when "Reversing Signals Exit" is in the list its
            ' bEnabled is True.
            stStopInfo = mcolStops("Reversing Signals Exit")
            mbReversingSignals = stStopInfo.bEnabled
        End If
    End Sub

    ''' <summary>
    ''' Creates the stop from its ProgID and applies the row's Unit, EntryCalcOption and ClosePrices
    ''' columns. It copies Enabled and Optimize into the TypeStopInfo, then fills the parameter
    ''' arrays from the related rows. Both objects go back to the caller through ByRef.
    ''' </summary>
    Private Sub InitStop(ByVal drStop As DataRow, ByVal sProgID As String, ByRef oStop As CStopBase, ByRef oStopInfo As TypeStopInfo)
        oStop = CVotingEngineLib.CreateStopObject(sProgID)
        oStop.Unit = CInt(drStop("Unit"))

        oStop.EntryCalcOption = CInt(drStop("EntryCalcOption"))

        oStop.UseClosePrice = CBool(drStop("ClosePrices"))

        oStopInfo = New TypeStopInfo(oStop)
        With oStopInfo
            .bEnabled = CBool(drStop("Enabled"))
            .bOptimize = CBool(drStop("Optimize"))
        End With

        InitStopParameters(oStopInfo, drStop.GetChildRows("Parameters"))
    End Sub

    ''' <summary>
    ''' Sizes each array to the stop's NumParameters and takes the row at position i as parameter i.
    ''' So at least NumParameters rows must arrive, in Parameter order. A stop with 0 parameters
    ''' gets empty arrays from ReDim(-1), and the loop does not run.
    ''' </summary>
    Private Sub InitStopParameters(ByRef oStopInfo As TypeStopInfo, ByVal oRows() As DataRow)
        Dim lCount As Integer
        Dim lParam As Integer

        lParam = oStopInfo.oStop.NumParameters
        ReDim oStopInfo.abOptimize(lParam - 1)
        ReDim oStopInfo.afDefParam(lParam - 1)
        ReDim oStopInfo.afOptParam(lParam - 1)
        ReDim oStopInfo.afMinParam(lParam - 1)
        ReDim oStopInfo.afMaxParam(lParam - 1)
        ReDim oStopInfo.afIncParam(lParam - 1)

        For lCount = 0 To lParam - 1
            oStopInfo.abOptimize(lCount) = CBool(oRows(lCount).Item("Optimize"))
            oStopInfo.afDefParam(lCount) = CSng(oRows(lCount).Item("DefaultValue"))
            oStopInfo.afMinParam(lCount) = CSng(oRows(lCount).Item("MinValue"))
            oStopInfo.afMaxParam(lCount) = CSng(oRows(lCount).Item("MaxValue"))
            oStopInfo.afIncParam(lCount) = CSng(oRows(lCount).Item("Increment"))
        Next lCount
    End Sub

    ''' <summary>
    ''' Reads entry settings from the ini, falling back to market-on-close for both directions.
    ''' Optimize-by falls back to the General OptimizeBy value.
    ''' </summary>
    Private Sub InitEntryExecution(ByVal oIni As CIni)
        Dim lCount As Integer
        Dim nGlobalOptimizeBy As enuCalculationType
        ' dont clone the optimize by as the form cloning will do it
        nGlobalOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.enuCalculationTypeNetProfit)), enuCalculationType)

        With mtEntryExecution
            .mnExecution = CType(oIni.LoadData("Execution", "EntryExecution", CInt(enumEntryExecution.enuMarketOnClose)), enumEntryExecution)
            ' A saved stop-market-disabled execution is treated as market-on-close.
            If .mnExecution = enumEntryExecution.enuStopMarketDisabled Then .mnExecution = enumEntryExecution.enuMarketOnClose
            .mnOptimizeBy = CType(oIni.LoadData("Execution", "OptimizeEntryBy", CInt(nGlobalOptimizeBy)), enuCalculationType)
            .mnEnterTrades = CType(oIni.LoadData("Execution", "EnterTrades", CInt(enumEnterTrades.enuBoth)), enumEnterTrades)
            ' Enum ToString gives member names, for example "Entry_enuMarketOnClose_enuBoth".
            .msName = "Entry_" & .mnExecution.ToString() & "_" & .mnEnterTrades.ToString()

            .mnNumParam = mdtEntryParameters.Rows.Count
            ' For market-on-open or market-on-close the count drops by 2, and the loop reads from
            ' the first row. So the last two rows in Parameter order are not loaded. With 6 rows,
            ' Parameters 0 to 3 are kept and 4 and 5 are left out.
            If .mnExecution = enumEntryExecution.enuMarketOnOpen Or .mnExecution = enumEntryExecution.enuMarketOnClose Then
                .mnNumParam -= 2
            End If

            .bOptimize = False
            .bEnabled = True

            ReDim .abOptimize(.mnNumParam - 1)
            ReDim .afDefParam(.mnNumParam - 1)
            ReDim .afOptParam(.mnNumParam - 1)
            ReDim .afMinParam(.mnNumParam - 1)
            ReDim .afMaxParam(.mnNumParam - 1)
            ReDim .afIncParam(.mnNumParam - 1)
            For lCount = 0 To .mnNumParam - 1
                .abOptimize(lCount) = CBool(mdtEntryParameters.Rows(lCount).Item("Optimize"))

                ' The record counts as optimized as soon as any one parameter is flagged.
                .bOptimize = .bOptimize OrElse .abOptimize(lCount)

                .afDefParam(lCount) = CSng(mdtEntryParameters.Rows(lCount).Item("DefaultValue"))
                .afMinParam(lCount) = CSng(mdtEntryParameters.Rows(lCount).Item("MinValue"))
                .afMaxParam(lCount) = CSng(mdtEntryParameters.Rows(lCount).Item("MaxValue"))
                .afIncParam(lCount) = CSng(mdtEntryParameters.Rows(lCount).Item("Increment"))

                ' Working values start at the defaults.
                .afOptParam(lCount) = .afDefParam(lCount)
            Next lCount
        End With
    End Sub

    ''' <summary>
    ''' Exit execution defaults to market reversal when the ini has no value. Its optimize-by comes
    ''' straight from General, with no execution-specific key.
    ''' </summary>
    Private Sub InitExitExecution(ByVal oIni As CIni)
        With mtExitExecution
            .mnExecution = CType(oIni.LoadData("Execution", "ExitExecution", CInt(enumExitExecution.enuMarketReversal)), enumExitExecution)
            .mnOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.enuCalculationTypeNetProfit)), enuCalculationType)
            .msName = "Exit_" & .mnExecution.ToString()
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as entry execution, but it loads every row of the re-entry table, ordered by
    ''' rule and then by parameter. Execution defaults to none.
    ''' </summary>
    Private Sub InitReEntryExecution(ByVal oIni As CIni)
        Dim lCount As Integer
        Dim nGlobalOptimizeBy As enuCalculationType
        ' dont clone the optimize by as the form cloning will do it
        nGlobalOptimizeBy = CType(oIni.LoadData("General", "OptimizeBy", CInt(enuCalculationType.enuCalculationTypeNetProfit)), enuCalculationType)

        With mtReEntryExecution
            .mnExecution = CType(oIni.LoadData("Execution", "ReEntryExecution", CInt(enumReEntryExecution.enuNone)), enumReEntryExecution)
            .mnOptimizeBy = CType(oIni.LoadData("Execution", "OptimizeReEntryBy", CInt(nGlobalOptimizeBy)), enuCalculationType)
            .msName = "ReEntry_" & .mnExecution.ToString()

            .mnNumParam = mdtReEntryParameters.Rows.Count
            .bEnabled = True
            .bOptimize = False

            ReDim .abOptimize(.mnNumParam - 1)
            ReDim .afDefParam(.mnNumParam - 1)
            ReDim .afOptParam(.mnNumParam - 1)
            ReDim .afMinParam(.mnNumParam - 1)
            ReDim .afMaxParam(.mnNumParam - 1)
            ReDim .afIncParam(.mnNumParam - 1)
            For lCount = 0 To .mnNumParam - 1
                .abOptimize(lCount) = CBool(mdtReEntryParameters.Rows(lCount).Item("Optimize"))
                .bOptimize = .bOptimize OrElse .abOptimize(lCount)

                .afDefParam(lCount) = CSng(mdtReEntryParameters.Rows(lCount).Item("DefaultValue"))
                .afMinParam(lCount) = CSng(mdtReEntryParameters.Rows(lCount).Item("MinValue"))
                .afMaxParam(lCount) = CSng(mdtReEntryParameters.Rows(lCount).Item("MaxValue"))
                .afIncParam(lCount) = CSng(mdtReEntryParameters.Rows(lCount).Item("Increment"))

                .afOptParam(lCount) = .afDefParam(lCount)
            Next lCount
        End With
    End Sub

    ''' <summary>
    ''' Defaults with no ini or table: market-on-close for both directions and zero parameters.
    ''' ReDim with -1 leaves each array empty.
    ''' </summary>
    Private Sub InitDefaultEntryExecution()
        With mtEntryExecution
            .mnExecution = enumEntryExecution.enuMarketOnClose
            .mnOptimizeBy = enuCalculationType.enuCalculationTypeNetProfit
            .mnEnterTrades = enumEnterTrades.enuBoth
            .msName = "Entry_" & .mnExecution.ToString() & "_" & .mnEnterTrades.ToString()

            .bOptimize = False
            .bEnabled = True

            .mnNumParam = 0

            ReDim .abOptimize(.mnNumParam - 1)
            ReDim .afDefParam(.mnNumParam - 1)
            ReDim .afOptParam(.mnNumParam - 1)
            ReDim .afMinParam(.mnNumParam - 1)
            ReDim .afMaxParam(.mnNumParam - 1)
            ReDim .afIncParam(.mnNumParam - 1)
        End With
    End Sub

    ''' <summary>
    ''' The default here is market-on-close, whereas InitExitExecution falls back to market reversal
    ''' when the ini has no ExitExecution value.
    ''' </summary>
    Private Sub InitDefaultExitExecution()
        With mtExitExecution
            .mnExecution = enumExitExecution.enuMarketOnClose
            .mnOptimizeBy = enuCalculationType.enuCalculationTypeNetProfit
            .msName = "Exit_" & .mnExecution.ToString()
        End With
    End Sub

    ''' <summary>
    ''' Re-entry is set to none, with empty parameter arrays made the same way as in
    ''' InitDefaultEntryExecution.
    ''' </summary>
    Private Sub InitDefaultReEntryExecution()
        With mtReEntryExecution
            .mnExecution = enumReEntryExecution.enuNone
            .mnOptimizeBy = enuCalculationType.enuCalculationTypeNetProfit
            .msName = "ReEntry_" & .mnExecution.ToString()
            .mnNumParam = 0
            ReDim .abOptimize(.mnNumParam - 1)
            ReDim .afDefParam(.mnNumParam - 1)
            ReDim .afOptParam(.mnNumParam - 1)
            ReDim .afMinParam(.mnNumParam - 1)
            ReDim .afMaxParam(.mnNumParam - 1)
            ReDim .afIncParam(.mnNumParam - 1)
        End With
    End Sub
#End Region

End Class
