''' <summary>
''' Symbol lists as the scan-list tree makes them: the engine started through CLanraFen.Initialize (the host's call),
''' a folder and lists added, renamed and given symbols through the list manager, then the engine started again and
''' the lists read back.
''' </summary>
Public Class SymbolListTests

    <Fact>
    Public Sub ListsCreatedAndSavedAreThereWhenTheEngineStartsAgain()
        Dim oEngine As New EngineSetup("AAA", "BBB", "CCC")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Assert.True(oLanraFen.IsInitialized)

        Dim oFolder As CSymbolListFolder = goSymbolListManager.AddFolder(goSymbolListManager.Folders)
        Assert.NotNull(oFolder)
        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomList, "")
        Assert.NotNull(oList)
        Assert.True(goSymbolListManager.RenameList(oList, "Breakouts"))
        Dim sListId As String = oList.ListID

        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oReloaded As CSymbolList = goSymbolListManager.FindListByID(goSymbolListManager.Folders, sListId)
        Assert.NotNull(oReloaded)
        Assert.Equal("Breakouts", oReloaded.ListName)
        Assert.Equal(oFolder.FolderID, oReloaded.FolderID)
    End Sub

    <Fact>
    Public Sub StaticSymbolsAddedAndRemovedAreThereWhenTheEngineStartsAgain()
        Dim oEngine As New EngineSetup("AAA", "BBB", "CCC")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(goSymbolListManager.AddFolder(goSymbolListManager.Folders), ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.AddStaticSymbol(oList, {"AAA", "BBB", "CCC"}))
        Assert.True(goSymbolListManager.DeleteStaticSymbol(oList, {"BBB"}))

        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oReloaded As CSymbolList = goSymbolListManager.FindListByID(goSymbolListManager.Folders, oList.ListID)
        Assert.NotSame(oList, oReloaded)
        Assert.Equal(New String() {"AAA", "CCC"}, oReloaded.StaticSymbols.OrderBy(Function(s) s).ToArray())
    End Sub

    ''' <summary>
    ''' A list comes back from the scan engine as a copy (its name, start list and static symbols; a change to the copy
    ''' leaves the list); with analyzed lists only, each folder comes back with its analyzed lists alone.
    ''' </summary>
    <Fact>
    Public Sub ListsComeBackAsCopiesAndAnalyzedOnlyLeavesOutTheOthers()
        Dim oEngine As New EngineSetup("AAA", "BBB")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oFolder As CSymbolListFolder = goSymbolListManager.AddFolder(goSymbolListManager.Folders)
        Dim oList As CSymbolList = goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.RenameList(oList, "Breakouts"))
        Assert.True(goSymbolListManager.AddStartList(oList, "2"))
        Assert.True(goSymbolListManager.AddStaticSymbol(oList, {"AAA"}))
        goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomList, "").IsAnalyzed = False

        Dim oCopy As CSymbolList = oLanraFen.GetList(oList.ListID, False)
        Assert.NotSame(oList, oCopy)
        Assert.Equal("Breakouts", oCopy.ListName)
        Assert.Equal("All Stocks", oCopy.StartLists.Item(0).ListName)
        Assert.Equal(New String() {"AAA"}, oCopy.StaticSymbols.ToArray())
        oCopy.AddStaticSymbol("BBB")
        Assert.Equal(New String() {"AAA"}, oList.StaticSymbols.ToArray())

        ' All Stocks and the second new list are not analyzed.
        Dim asLists As New List(Of String)
        For Each oAnalyzed As CSymbolListFolder In oLanraFen.GetLists(True)
            For Each oAnalyzedList As CSymbolList In oAnalyzed.Lists
                asLists.Add(oAnalyzed.FolderName & "/" & oAnalyzedList.ListName)
            Next
        Next
        Assert.Equal(New String() {"My Symbols Lists/My Symbols", "Scans/All Scans", "New Folder/Breakouts"}, asLists.ToArray())
    End Sub

    ''' <summary>
    ''' A saved rule of the criteria library whose name the script language does not take is renamed as the engine
    ''' starts: to its letters and digits, or, where those start with a digit, to the next free NewCriteria name.
    ''' </summary>
    <Fact>
    Public Sub ASavedRuleWhoseLettersAndDigitsAreNoValidNameIsRenamedNewCriteriaAsTheEngineStarts()
        Dim oEngine As New EngineSetup("AAA")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        ' The library holds a range rule (PE of 1 or more) saved as "1% Up".
        Dim oDB As dao.Database = New dao.DBEngine().OpenDatabase(goDBCD.GetSymbolsDatabaseName("US", enuSymbolType.enuSymbolTypeStock))
        oDB.Execute("INSERT INTO [CriteriaLibrary] VALUES ('1% Up', '<CriteriaRule name=""1% Up"" type=""5"" field=""PE"" fieldDisplay=""Price/Earnings"" " &
                    "usePercent=""0"" lowerValue=""1"" />', True, True, True, 0, #1/1/2026#)")
        oDB.Close()

        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Assert.Null(CCriteriaRuleLibrary.GetInstance.GetRuleByName("1Up"))
        Assert.Equal("PE", CCriteriaRuleLibrary.GetInstance.GetRuleByName("NewCriteria").FieldShortName)
    End Sub

    ''' <summary>
    ''' The stocks a list's filter selects from a symbols database (the filter of All Stocks), each with its sector
    ''' classification; a symbol that is not active is left out.
    ''' </summary>
    <Fact>
    Public Sub StockSymbolsLoadedByAListsFilterAreTheActiveStocksWithTheirSectors()
        Dim oEngine As New EngineSetup("AAA", "BBB", "CCC")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oDB As dao.Database = New dao.DBEngine().OpenDatabase(goDBCD.GetSymbolsDatabaseName("US", enuSymbolType.enuSymbolTypeStock))
        oDB.Execute("UPDATE [Symbols] SET [MGSECT] = 7 WHERE [Symbol] = 'AAA'")
        oDB.Execute("UPDATE [Symbols] SET [Status] = 'D' WHERE [Symbol] = 'CCC'")

        Dim atSymbols() As TypeSymbol = Nothing
        Dim nNumSymbols As Integer
        goSymbolListManager.GetSymbolsDAO(oDB, enuSymbolType.enuSymbolTypeStock, "[Type] = 1", atSymbols, nNumSymbols)
        oDB.Close()
        Assert.Equal(New String() {"AAA:MG7", "BBB:"}, atSymbols.Take(nNumSymbols).Select(Function(t) t.sSymbol & ":" & t.sSector).OrderBy(Function(s) s).ToArray())
    End Sub

End Class
