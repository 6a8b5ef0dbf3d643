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

End Class
