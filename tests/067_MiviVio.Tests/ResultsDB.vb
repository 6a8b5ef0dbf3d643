' Builds a temporary profile and results database in a new folder and points the shared
' application globals at them: the app path, DAO engine, globals, mouse, profile and profile INI.
' Tests can then save and load orders as the application does. Trade builds a two-leg trade. Save
' stamps each leg with the symbol and market and stores the trades through a COrders initialised
' for that symbol. Dispose clears the results database and closes the profile before deleting the
' folder. Because this state lives in shared modules, the assembly attribute turns off parallel
' test runs, so no two tests rewire the globals at once.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A profile (its focus list) and its results database, made as the host makes them: the profile
''' file through DAO, the results file through OSUtility's InitializeResults. Orders are stored in it
''' through COrders.SaveOrders, which files each symbol under 023's CResultSymbolMgr.
''' </summary>
Friend Class ResultsDB
    Implements IDisposable

    Public Const PROFILE As String = "Test"
    ''' <summary>
    ''' A new GUID per instance gives each database its own folder.
    ''' </summary>
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "mivivio_" & Guid.NewGuid().ToString("N"))
    Public ReadOnly Results As dao.Database
    Public ReadOnly Settings As New TypeAnalyzeSettings

    Public Sub New(ByVal ParamArray asFocusList() As String)
        Directory.CreateDirectory(Dir)
        modAppUtils.UserAppPath = Dir
        Dim oUtility As New CUtility()
        oUtility.SetDBEngine(New dao.DBEngine())
        modUtilityMain.goGlobals = New CGlobals()
        EldeLin.modMain.goMouse = New Host.CHostMouse()

        ' The profile is a DAO database file named after PROFILE. The same file is opened again as
        ' the profile's INI below.
        Dim oProfile As dao.Database = New dao.DBEngine().CreateDatabase(Path.Combine(Dir, PROFILE & ".otp"), ";LANGID=0x0409;CP=1252;COUNTRY=0")
        ' Each focus-list symbol gets country US, exchange NYSE and the stock type, matching the
        ' values Save and the tests use.
        oProfile.Execute("CREATE TABLE [FocusList] ([Symbol] TEXT(16), [Country] TEXT(16), [ExchangeName] TEXT(16), [Type] SHORT)")
        Dim rs As dao.Recordset = oProfile.OpenRecordset("FocusList", dao.RecordsetTypeEnum.dbOpenTable)
        For Each sSymbol As String In asFocusList
            rs.AddNew()
            rs.Fields("Symbol").Value = sSymbol
            rs.Fields("Country").Value = "US"
            rs.Fields("ExchangeName").Value = "NYSE"
            rs.Fields("Type").Value = CShort(enuSymbolType.enuSymbolTypeStock)
            rs.Update()
        Next
        rs.Close()
        ' The profile and its INI are set before InitializeResults runs.
        modUtilityMain.goGlobals.gdbProfile = oProfile
        modUtilityMain.goProfileIni = New CIni(Path.Combine(Dir, PROFILE & ".otp"), "INI")

        oUtility.InitializeResults(PROFILE)
        Results = modUtility.goDBResults()
        ' 100 back-test bars and 50 forward-test bars: bars 0-99 and 100-149.
        Settings.nLenBT = 100
        Settings.nLenFT = 50
    End Sub

    ''' <summary>A trade of 100 shares (or -100 short) from bar nEntry at fEntry to bar nExit at fExit.</summary>
    Public Shared Function Trade(ByVal bLong As Boolean, ByVal nEntry As Integer, ByVal fEntry As Single, ByVal nExit As Integer, ByVal fExit As Single, Optional ByVal nADV As Short = 0) As COrderStrategy
        ' Negative for a short, and the exit leg uses the opposite sign, so the position returns
        ' to zero.
        Dim fQuantity As Single = If(bLong, 100, -100)
        ' Dates are day offsets from 2025-01-01, so bar 10 is January 11. The extremes sit 1
        ' beyond the prices: 50 to 55 gives 56 and 49.
        Dim oOrder As New COrderStrategy With {.bLong = bLong, .nADV = nADV, .nEntryExecution = 1, .nExitExecution = 1,
            .nSigEntryRec = nEntry, .nEntryRec = nEntry, .fEntryValue = fEntry, .dEntryDate = New Date(2025, 1, 1).AddDays(nEntry),
            .nSigExitRec = nExit, .nExitRec = nExit, .fExitValue = fExit, .dExitDate = New Date(2025, 1, 1).AddDays(nExit),
            .fHighestHigh = Math.Max(fEntry, fExit) + 1, .fLowestLow = Math.Min(fEntry, fExit) - 1}
        ' The entry is step 0 and the exit step 1.
        oOrder.aoOrderTradePlan = {Plan(fQuantity, fEntry, 0, nEntry, oOrder.dEntryDate), Plan(-fQuantity, fExit, 1, nExit, oOrder.dExitDate)}
        Return oOrder
    End Function

    Private Shared Function Plan(ByVal fQuantity As Single, ByVal fPrice As Single, ByVal nStep As Short, ByVal nTBO As Integer, ByVal dDate As Date) As COrderTradePlan
        Return New COrderTradePlan With {.fQuantity = fQuantity, .fPrice = fPrice, .nStep = nStep, .nTBO = nTBO, .dDate = dDate,
            .nSymbolType = enuSymbolType.enuSymbolTypeStock, .fExchangeRate = 1, .sCondition = ""}
    End Function

    ''' <summary>Stores one symbol's trades for a strategy, daily bars: back test bars 0-99, forward test 100-149.</summary>
    Public Sub Save(ByVal sStrategy As String, ByVal sSymbol As String, ByVal ParamArray aoTrades() As COrderStrategy)
        For Each oTrade As COrderStrategy In aoTrades
            For Each oPlan As COrderTradePlan In oTrade.aoOrderTradePlan
                ' This writes into the caller's trade objects, so a trade saved twice carries its
                ' latest symbol.
                oPlan.sSymbol = sSymbol
                oPlan.sCountry = "US"
                oPlan.sExchange = "NYSE"
            Next
        Next
        Dim oOrders As New COrders(Results)
        ' A COrders is created and initialised for each symbol that is saved.
        oOrders.Initialize(sStrategy, sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, enuPeriodicity.enuPeriodDaily, 1, Settings, "")
        Dim oProfitData As New CProfitData()
        oProfitData.PriceFactor = 1
        Dim tStats As New TSTATS With {.BarsPerYear = 252}
        ' The profit data uses a price factor of 1, and the statistics assume 252 bars a year.
        oOrders.SaveOrders(Nothing, sSymbol, "US", "NYSE", enuSymbolType.enuSymbolTypeStock, oProfitData, 0, 100, 100, 50, aoTrades, tStats, Settings, False)
        oOrders.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Clears the shared results database before the profile is closed.
        Call New CUtility().SetDBResults(Nothing)
        modUtilityMain.goGlobals.gdbProfile.Close()
        ' An IOException during deletion is swallowed, so a file that is still in use leaves the
        ' folder behind instead of failing the test.
        Try
            Directory.Delete(Dir, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
