''' <summary>
''' The results records (built in EldeLin): condition texts numbered in the results database through
''' DAO (stubs/dao) and trade records written and read back against a data file whose bars have moved.
''' </summary>
Public Class RecordTests

    Private Shared Function NewResultsDatabase() As dao.Database
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "dorbetor_" & Guid.NewGuid().ToString("N") & ".otr")
        Dim oEngine As New dao.DBEngine
        Dim oDB As dao.Database = oEngine.CreateDatabase(sPath, ";LANGID=0x0409;CP=1252;COUNTRY=0")
        oDB.Execute("CREATE TABLE [ConditionInfo] ([Condition] TEXT(255) NOT NULL, [ConditionIndex] COUNTER NOT NULL, Primary Key ([Condition]))")
        oDB.Execute("Create Index [ConditionInfo_SEEK_CONDITIONS] ON [ConditionInfo] ([Condition]);")
        oDB.Execute("Create Index [ConditionInfo_SEEK_INDEX] ON [ConditionInfo] ([ConditionIndex]);")
        oDB.CreateQueryDef("ConditionInfo_INSERT_CONDITION", "Parameters [parCondition] Text; Insert Into [ConditionInfo] ([Condition]) Values([parCondition]);")
        oDB.Close()
        Return oEngine.OpenDatabase(sPath, False, False)
    End Function

    <Fact>
    Public Sub ConditionsGetTheirIndexFromTheResultsDatabaseAndNewOnesAreAdded()
        Dim oDB As dao.Database = NewResultsDatabase()
        Dim oConditions As New CConditionManager(oDB)

        oConditions.SetCondition("Close > Open")
        Assert.Equal(1, oConditions.ConditionIndex)
        oConditions.SetCondition("RSI(14) < 30")
        Assert.Equal(2, oConditions.ConditionIndex)
        ' A known text keeps its index; no second row is added.
        oConditions.SetCondition("Close > Open")
        Assert.Equal(1, oConditions.ConditionIndex)
        Assert.Equal(2, oDB.OpenRecordset("ConditionInfo", dao.RecordsetTypeEnum.dbOpenTable).RecordCount)

        Assert.Equal("RSI(14) < 30", oConditions.GetCondition(2))
        Assert.Equal("", oConditions.GetCondition(7))
        ' No text means no condition: -1, and the database is not asked.
        oConditions.SetCondition("")
        Assert.Equal(-1, oConditions.ConditionIndex)
        oDB.Close()
    End Sub

    Private Shared Function Days(ByVal dFirst As Date, ByVal nCount As Integer) As Date()
        Dim adDates(nCount - 1) As Date
        For i As Integer = 0 To nCount - 1
            adDates(i) = dFirst.AddDays(i)
        Next
        Return adDates
    End Function

    <Fact>
    Public Sub ATradeReadBackAgainstALongerDataFileMovesToTheSameDates()
        ' The trade was saved on bars starting 2024-01-10; the data file now starts three days earlier.
        Dim adSaved As Date() = Days(#1/10/2024#, 10)
        Dim adNow As Date() = Days(#1/7/2024#, 14)
        Dim oTrade As New COrderStrategy
        oTrade.sSource = "Turtle Dual SMA"
        oTrade.bLong = True
        oTrade.nSigEntryRec = 2 : oTrade.nEntryRec = 3 : oTrade.fEntryValue = 101.5F
        oTrade.nSigExitRec = 6 : oTrade.nExitRec = 7 : oTrade.fExitValue = 104.25F
        oTrade.nFulcrumRec = 4 : oTrade.nFulcrumEndRec = 5
        Dim oPlan As New COrderTradePlan With {.sSymbol = "IBM", .sCountry = "US", .sExchange = "NYSE", .fQuantity = 100,
                                              .dDate = adSaved(3), .fPrice = 101.5F, .sCondition = "Close > Open", .dPriceFactor = 1}
        oTrade.aoOrderTradePlan = {oPlan}

        Dim oStream As New MemoryStream()
        oTrade.ToBinary(New BinaryWriter(oStream), Nothing)
        oStream.Position = 0
        Dim oBack As New COrderStrategy
        Assert.True(oBack.FromBinary(New BinaryReader(oStream), adSaved, adNow, Nothing))

        Assert.Equal("Turtle Dual SMA", oBack.sSource)
        Assert.Equal({5, 6, 9, 10, 7, 8}, {oBack.nSigEntryRec, oBack.nEntryRec, oBack.nSigExitRec, oBack.nExitRec, oBack.nFulcrumRec, oBack.nFulcrumEndRec})
        Assert.Equal(#1/13/2024#, oBack.dEntryDate)
        Assert.Equal(#1/17/2024#, oBack.dExitDate)
        Assert.Equal(104.25F, oBack.fExitValue)
        Assert.Equal("Close > Open", oBack.aoOrderTradePlan(0).sCondition)
        Assert.Equal(#1/13/2024#, oBack.aoOrderTradePlan(0).dDate)

        ' A data file that no longer holds the exit bar cannot take the trade.
        oStream.Position = 0
        Assert.False(New COrderStrategy().FromBinary(New BinaryReader(oStream), adSaved, Days(#1/7/2024#, 8), Nothing))
    End Sub

End Class
