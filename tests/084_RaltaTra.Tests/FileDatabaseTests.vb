''' <summary>
''' Bars in the file database: written to a symbol's history file the way the history update writes them, read back
''' through the host's INSLoadSave (CLSNSData).
''' </summary>
Public Class FileDatabaseTests

    <Fact>
    Public Sub BarsWrittenToTheHistoryFileAreReadBackByTheHost()
        Dim oEngine As New EngineSetup("AAA", "BBB")
        Dim tSymbol As New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        goDBUpdates.SaveHistory(tSymbol, EngineSetup.MakeBars(#1/5/2026#, 5), 5, False)

        Dim oLoadSave As INSLoadSave = New CLSNSData
        Dim adDate() As Date = Nothing, afOpen() As Single = Nothing, afHigh() As Single = Nothing, afLow() As Single = Nothing
        Dim afClose() As Single = Nothing, afVolume() As Single = Nothing, afOpenInt() As Single = Nothing
        Dim nBars As Integer = oLoadSave.LoadData("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, oEngine.DataRoot, enuProfileMode.enuEOD, 100,
                                                  #1/31/2026#, enuPeriodicity.enuPeriodDaily, 1, adDate, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, Nothing, Nothing)

        Assert.Equal(5, nBars)
        Assert.Equal(#1/5/2026#, adDate(0))
        Assert.Equal(#1/9/2026#, adDate(4))
        Assert.Equal(104.0F, afClose(4))
        Assert.Equal(103.5F, afOpen(4))
        Assert.Equal(5000.0F, afVolume(4))
    End Sub

    ''' <summary>Deleting a symbol's data after a date removes every bar after it, not every other one.</summary>
    <Fact>
    Public Sub DeletingTheDataAfterADateRemovesEveryBarAfterIt()
        Dim oEngine As New EngineSetup("AAA")
        Dim tSymbol As New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        goDBUpdates.SaveHistory(tSymbol, EngineSetup.MakeBars(#1/5/2026#, 5), 5, False)

        modDataGlobal.DeleteHistory(tSymbol, #1/6/2026#)

        Dim atBars() As TypeBar = Nothing, nNumBars As Integer
        Assert.True(goDBUpdates.LoadHistory(tSymbol, atBars, nNumBars))
        Assert.Equal(2, nNumBars)
        Assert.Equal(#1/6/2026#, atBars(1).dDate)
    End Sub

    ''' <summary>
    ''' A date's industry groups, lists, folders and fundamental criteria are updated from their own files of that date,
    ''' not from the date's fundamentals file (whose values would land in the Symbols table).
    ''' </summary>
    <Fact>
    Public Sub UpdatingADatesTablesReadsTheirOwnFilesNotTheFundamentalsFile()
        Dim oEngine As New EngineSetup("AAA")
        Dim tSymbol As New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        Dim nType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
        Dim dDate As Date = #1/12/2026#
        Directory.CreateDirectory(goDBCD.GetFundamentalsPath("US", nType))
        File.WriteAllText(goDBCD.GetFundamentalsFileName("US", nType, dDate), "Version=2005.1" & vbCrLf & "Operation:S:1|Symbol:S:20|PE:N:" & vbCrLf & "U|AAA|12.5" & vbCrLf)
        File.WriteAllText(goDBCD.GetIndustryGroupFileName("US", nType, dDate), "Version=2005.1" & vbCrLf & "Operation:S:1|GroupID:I:|GroupName:S:100" & vbCrLf & "U|10|Semiconductors" & vbCrLf)
        File.WriteAllText(goDBCD.GetFundamentalListsFileName("US", nType, dDate), "Version=2005.1" & vbCrLf & "Operation:S:1|ListID:I:|ListName:S:100" & vbCrLf & "U|2|All Stocks" & vbCrLf)
        File.WriteAllText(goDBCD.GetFundamentalFoldersFileName("US", nType, dDate), "Version=2005.1" & vbCrLf & "Operation:S:1|FolderID:I:|FolderName:S:100" & vbCrLf & "U|1|Scans" & vbCrLf)
        File.WriteAllText(goDBCD.GetFundamentalCriteriaFileName("US", nType, dDate), "Version=2005.1" & vbCrLf & "Operation:S:1|ShortName:S:50|MaximumValue:N:" & vbCrLf & "U|PE|200" & vbCrLf)

        Assert.True(goDBCD.UpdateIndustryGroupInfo("US", nType, dDate))
        Assert.True(goDBCD.UpdateListsInfo("US", nType, dDate))
        Assert.True(goDBCD.UpdateFoldersInfo("US", nType, dDate))
        Assert.True(goDBCD.UpdateFundamentalCriteria("US", nType, dDate))

        Dim oSymbolsDB As CClientDatabase = goDBCD.GetSymbolsDatabase("US", nType)
        oSymbolsDB.Refresh(True)
        Dim dPE As Double
        Assert.False(oSymbolsDB.GetFieldDouble(tSymbol, "PE", dPE), "PE set to " & dPE)
    End Sub

    ''' <summary>Bars loaded for a date range that ends on a weekend stop at the last bar before it, not the Monday after.</summary>
    <Fact>
    Public Sub BarsOfADateRangeEndingOnAWeekendStopAtTheBarBeforeIt()
        Dim oEngine As New EngineSetup("AAA")
        Dim tSymbol As New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        ' Monday 1/5 to Friday 1/9, then Monday 1/12.
        goDBUpdates.SaveHistory(tSymbol, EngineSetup.MakeBars(#1/5/2026#, 6), 6, False)

        Dim atBars() As TypeBar = Nothing, nNumBars As Integer
        Assert.True(goDBUpdates.LoadHistory(tSymbol, #1/6/2026#, #1/10/2026#, atBars, nNumBars))
        Assert.Equal(4, nNumBars)
        Assert.Equal(#1/6/2026#, atBars(0).dDate)
        Assert.Equal(#1/9/2026#, atBars(nNumBars - 1).dDate)
    End Sub

    ''' <summary>A type's history copied to another data folder keeps its place under the country folder there.</summary>
    <Fact>
    Public Sub CopiedHistoryKeepsItsPlaceUnderTheCountryFolder()
        Dim oEngine As New EngineSetup("AAA")
        Dim tSymbol As New TypeSymbol("AAA", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
        goDBUpdates.SaveHistory(tSymbol, EngineSetup.MakeBars(#1/5/2026#, 5), 5, False)
        Dim sCopy As String = Path.Combine(oEngine.DataRoot, "Copy")

        Assert.Equal(1, goDBUpdates.CopyHistory("US", enuSymbolType.enuSymbolTypeStock, sCopy))

        Assert.True(File.Exists(sCopy & "\US\History\" & SymbolTypeToPath(enuSymbolType.enuSymbolTypeStock) & "\A\AAA.his"))
    End Sub

    ''' <summary>A date's file commands are saved to their own file, where the update looks for them, and leave the date's SQL commands as they were.</summary>
    <Fact>
    Public Sub FileCommandsOfADateAreSavedApartFromItsSQLCommands()
        Dim oEngine As New EngineSetup("AAA")
        Dim nType As enuSymbolType = enuSymbolType.enuSymbolTypeStock
        Directory.CreateDirectory(goDBUpdates.GetQuotesPath("US", nType))
        Assert.True(goDBUpdates.SaveBinaryData(enuFileType.enuSQLCommands, "US", nType, #1/12/2026#, False, System.Text.Encoding.ASCII.GetBytes("SQL commands")))
        Assert.True(goDBUpdates.SaveBinaryData(enuFileType.enuFileCommands, "US", nType, #1/12/2026#, False, System.Text.Encoding.ASCII.GetBytes("File commands")))

        Dim atFiles() As TypeFileInfo = Nothing, nFiles As Integer
        Assert.True(goDBUpdates.GetFileInfo(enuFileType.enuFileCommands, "US", nType, #1/1/1970#, False, atFiles, nFiles))
        Assert.Equal(1, nFiles)
        Assert.Equal("File commands", File.ReadAllText(atFiles(0).sFileName))
        Assert.True(goDBUpdates.GetFileInfo(enuFileType.enuSQLCommands, "US", nType, #1/1/1970#, False, atFiles, nFiles))
        Assert.Equal(1, nFiles)
        Assert.Equal("SQL commands", File.ReadAllText(atFiles(0).sFileName))
    End Sub

End Class
