Imports System.Windows.Forms

''' <summary>
''' The scan forms opened as the scan-list tree opens them (under xvfb), on lists the engine made.
''' </summary>
Public Class FormTests

    ''' <summary>
    ''' The start-list picker for scan A offers the other lists (My Symbols, made at start, and All Scans) but neither A itself, nor a list already among A's start lists, nor a scan
    ''' that starts from A (a circular start).
    ''' </summary>
    <Fact>
    Public Sub StartListPickerOffersOnlyListsThatCanStartTheScan()
        Dim oEngine As New EngineSetup("AAA", "BBB")
        Dim oLanraFen As New CLanraFen
        oLanraFen.Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Dim oFolder As CSymbolListFolder = goSymbolListManager.Folders.Item(0)
        Dim oScanA As CSymbolList = goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.RenameList(oScanA, "Scan A"))
        Assert.True(goSymbolListManager.AddStartList(oScanA, "2"))
        Dim oScanB As CSymbolList = goSymbolListManager.AddSymbolList(oFolder, ILanraFenList.enuListType.enuCustomList, "")
        Assert.True(goSymbolListManager.RenameList(oScanB, "Scan B"))
        Assert.True(goSymbolListManager.AddStartList(oScanB, oScanA))

        Using oForm As New frmSelectSymbolList
            oForm.Initialize(goSymbolListManager.Folders, oScanA)
            oForm.Show()
            Application.DoEvents()
            Dim asOffered As New List(Of String)
            For Each oItem As ListViewItem In oForm.lvSymbolLists.Items
                asOffered.Add(oItem.Text)
            Next
            Assert.Equal(New String() {"My Symbols", "All Scans"}, asOffered.ToArray())
            oForm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The group trader settings with nothing authorized (the engine's security as it starts): the ETF tab, which needs
    ''' the GroupTrader3 authorization, is taken away and only the groups' settings are offered.
    ''' </summary>
    <Fact>
    Public Sub GroupTraderSettingsOfferNoETFTabWithoutItsAuthorization()
        Dim oEngine As New EngineSetup("AAA")
        Dim tSettings As New TypeGroupTraderSettings With {.sSortField = "PE", .nTopCharts = 5}
        Using oForm As New frmGroupTraderSettings
            oForm.Initialize(New String() {"PE", "Sales"}, New String() {"Price/Earnings", "Sales"}, 2, tSettings, tSettings)
            oForm.Show()
            Application.DoEvents()
            Assert.Equal(1, oForm.tabSettings.TabPages.Count)
            Assert.Same(oForm.tabGroups, oForm.tabSettings.TabPages(0))
            oForm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The scan-list control made visible before it starts (as a host that shows it at once does) is still visible, its
    ''' tree too, once it has built the tree.
    ''' </summary>
    <Fact>
    Public Sub ScanListControlMadeVisibleIsStillVisibleOnceStarted()
        Dim oEngine As New EngineSetup("AAA")
        Call New CLanraFen().Initialize("", enuSymbolType.enuSymbolTypeStock, False)
        Using oCtl As New ctlLanraFen
            oCtl.Visible = True
            oCtl.Initialize(IntPtr.Zero)
            Assert.True(oCtl.IsInitialized)
            Assert.True(oCtl.Visible)
            Assert.True(oCtl.ctlNSTreeview.Visible)
        End Using
    End Sub

End Class
