''' <summary>
''' Results stored, read back and deleted through CResultsMgr and its per-symbol results, as the strategy engine does,
''' on a results database made here (stubs/dao).
''' </summary>
Public Class ResultsStoreTests
    Implements IDisposable

    ''' <summary>
    ''' The one day that every save and load here is keyed on. mdDay.AddDays(1) gives a second day
    ''' that holds only the "Blocks" results.
    ''' </summary>
    Private Shared ReadOnly mdDay As New Date(2026, 3, 2)
    ''' <summary>
    ''' The file name takes a fresh Guid, and xUnit builds a new instance for each test, so each
    ''' test works on its own empty results file.
    ''' </summary>
    Private ReadOnly msPath As String = Path.Combine(Path.GetTempPath(), "results_" & Guid.NewGuid().ToString("N") & ".otr")
    Private ReadOnly moDB As dao.Database = New dao.DBEngine().CreateDatabase(msPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")

    ''' <summary>
    ''' The database is closed before the file is deleted, so the file is no longer in use when
    ''' File.Delete runs.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        moDB.Close()
        File.Delete(msPath)
    End Sub

    ''' <summary>
    ''' Counts rows by walking the recordset, since only the number is needed. sWhere is pasted into
    ''' the SQL as it stands, so a caller passes a whole condition such as "[Symbol]='ABC'".
    ''' </summary>
    Private Function CountRows(ByVal sWhere As String) As Integer
        Dim rs As dao.Recordset = moDB.OpenRecordset("SELECT [Item] FROM [Results_Trend] WHERE " & sWhere)
        Do While Not rs.EOF
            CountRows += 1
            rs.MoveNext()
        Loop
        rs.Close()
    End Function

    <Fact>
    Public Sub ValuesSavedForASymbolAreReadBackFromTheDatabase()
        Dim oMgr As New CResultsMgr(msPath, "Trend", moDB)
        Dim oResult As CVotingResultBase = oMgr.GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        oResult.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", 3.5F)
        oResult.SaveBoolean(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Long", True)
        oResult.SaveDate(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Entry", New Date(2026, 2, 27))
        oResult.SaveFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", New Single() {1, -1, 2})
        Dim atSaved() As TypeResult = {New TypeResult With {.sItem = "RSI", .afValues = New Single() {30, 40, 99}, .nNumValues = 2}}
        oResult.SaveResults(enuPeriodicity.enuPeriodDaily, 1, mdDay.AddDays(1), "Blocks", 1, atSaved)
        Assert.Equal(7, CountRows("[Symbol]='ABC'"))

        ' A new manager on the same file starts with an empty cache, so every value comes from the table.
        Dim oReread As CVotingResultBase = New CResultsMgr(msPath, "Trend", moDB).GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Dim fScore As Single, bLong As Boolean, dEntry As Date, afVotes() As Single = Nothing, atResults() As TypeResult = Nothing
        Assert.True(oReread.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", fScore))
        Assert.Equal(3.5F, fScore)
        Assert.True(oReread.LoadBoolean(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Long", bLong))
        Assert.True(bLong)
        Assert.True(oReread.LoadDate(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Entry", dEntry))
        Assert.Equal(New Date(2026, 2, 27), dEntry)
        Assert.Equal(3, oReread.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", afVotes))
        Assert.Equal(New Single() {1, -1, 2}, afVotes)
        Assert.Equal(1, oReread.LoadResults(enuPeriodicity.enuPeriodDaily, 1, mdDay.AddDays(1), "Blocks", atResults))
        Assert.Equal("RSI", atResults(0).sItem)
        Assert.Equal(New Single() {30, 40}, atResults(0).afValues)
        ' Score was saved only on mdDay, so asking for it on the next day finds nothing and
        ' returns False rather than a value.
        Assert.False(oReread.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay.AddDays(1), "Score", fScore))
    End Sub

    <Fact>
    Public Sub ASecondSaveUpdatesTheRowAndTheCache()
        Dim oResult As CVotingResultBase = New CResultsMgr(msPath, "Trend", moDB).GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Dim fScore As Single
        oResult.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", 1)
        ' The second save on the same period, day and item replaces the first. One Score row
        ' remains, and the cached value reads 2.
        oResult.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", 2)
        Assert.Equal(1, CountRows("[Item]='Score'"))
        Assert.True(oResult.LoadFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", fScore))
        Assert.Equal(2.0F, fScore)
    End Sub

    <Fact>
    Public Sub AShorterArraySavedOverALongerOneIsReadBackAsSaved()
        Dim oResult As CVotingResultBase = New CResultsMgr(msPath, "Trend", moDB).GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Dim afSaved() As Single = {7, 8, 9}, afVotes() As Single = Nothing
        oResult.SaveFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", New Single() {1, 2, 3, 4, 5})
        oResult.SaveFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", afSaved)
        ' The caller's array is changed after the save. Reading back 7, 8, 9 shows that the stored
        ' values do not follow later changes to it.
        afSaved(0) = 0
        Assert.Equal(3, oResult.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", afVotes))
        Assert.Equal(New Single() {7, 8, 9}, afVotes)
        ' A new manager reads the table, not the cache.
        Dim oReread As CVotingResultBase = New CResultsMgr(msPath, "Trend", moDB).GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        ' The table also gives 3, so the two extra elements from the longer save are gone from the
        ' database as well as from the cache.
        Assert.Equal(3, oReread.LoadFloatArray(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Votes", afVotes))
    End Sub

    <Fact>
    Public Sub DeletesReachOnlyTheirSymbolOrTheWholeStrategy()
        Dim oMgr As New CResultsMgr(msPath, "Trend", moDB)
        oMgr.GetResult("B1", "ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", 1)
        oMgr.GetResult("B1", "XYZ", "US", "NYSE", enuSymbolType.enuSymbolTypeStock).SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Score", 2)
        Dim oXYZ As CVotingResultBase = oMgr.GetResult("B1", "XYZ", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        oXYZ.SaveFloat(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Other", 5)
        oXYZ.DeleteItem(enuPeriodicity.enuPeriodDaily, 1, mdDay, "Other")
        Assert.Equal(0, CountRows("[Item]='Other'"))

        ' The strategy is the one named when oMgr was made ("Trend"), so only that strategy's rows
        ' for ABC are removed.
        oMgr.DeleteSymbolResults("ABC", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Assert.Equal(0, CountRows("[Symbol]='ABC'"))
        Assert.Equal(1, CountRows("[Symbol]='XYZ'"))

        ' The host hands its DAO engine to OSUtility, which the shared delete opens the file with.
        Call New OSUtility.CUtility().SetDBEngine(New dao.DBEngine())
        CResultsMgr.DeleteAllResults(msPath, "Trend")
        ' TableDefs is refreshed so that moDB sees the table dropped through the other DAO engine.
        ' Without the refresh its table list could still show Results_Trend.
        moDB.TableDefs.Refresh()
        ' DeleteAllResults removes the whole Results_Trend table, not only its rows.
        Assert.False(OSUtility.modDBUtils.DAOTableExists(moDB, "Results_Trend"))
    End Sub

End Class
