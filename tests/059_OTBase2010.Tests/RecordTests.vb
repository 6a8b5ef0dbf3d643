''' <summary>
''' The SDK's data records of 059 (built once, in EldeLin): their binary layouts as
''' files of bars, statistics and pattern results use them.
''' </summary>
Public Class RecordTests

    ''' <summary>
    ''' Flush pushes buffered bytes into the stream and the rewind lets the caller read from the
    ''' start. The writer is not disposed, because disposing it would close the stream.
    ''' </summary>
    Private Shared Function WriteAndRewind(ByVal oWrite As Action(Of BinaryWriter)) As MemoryStream
        Dim oStream As New MemoryStream()
        Dim oWriter As New BinaryWriter(oStream)
        oWrite(oWriter)
        oWriter.Flush()
        oStream.Position = 0
        Return oStream
    End Function

    <Fact>
    Public Sub BarRecordsAreWrittenCloseFirstAndReadBack()
        Dim tBar As New TypeBarInfo()
        tBar.dDate = New Date(2024, 3, 8)
        ' fOpen, fLow and fOpenInt read back from the first, third and sixth arguments.
        tBar.tQuote.SetQuote(10.5F, 11.25F, 9.75F, 11.0F, 12000.0F, 300.0F)

        Dim oStream As MemoryStream = WriteAndRewind(Sub(w) tBar.ToBinary(w))
        Assert.Equal(TypeBarInfo.Size(), CInt(oStream.Length))
        ' 32 bytes fits an 8-byte OLE Automation date followed by six 4-byte singles. The first
        ' single is the close (11.0), not the open.
        Assert.Equal(32, CInt(oStream.Length))
        Dim oReader As New BinaryReader(oStream)
        Assert.Equal(New Date(2024, 3, 8), Date.FromOADate(oReader.ReadDouble()))
        Assert.Equal(11.0F, oReader.ReadSingle())

        oStream.Position = 0
        Dim tCopy As New TypeBarInfo()
        tCopy.FromBinary(New BinaryReader(oStream))
        Assert.Equal(tBar.dDate, tCopy.dDate)
        Assert.Equal(10.5F, tCopy.tQuote.fOpen)
        Assert.Equal(9.75F, tCopy.tQuote.fLow)
        Assert.Equal(300.0F, tCopy.tQuote.fOpenInt)
        ' The copy compares equal to the original.
        Assert.Equal(0, tCopy.CompareTo(tBar))
    End Sub

    <Fact>
    Public Sub BacktestStatsCarryOnlyTheBacktestBlock()
        Dim tStats As New TSTATS()
        tStats.bthr = 62
        tStats.btapr = 18.5F
        tStats.btnt = 40
        tStats.bttdays = 310
        tStats.BarsPerYear = 251
        tStats.DSSRank = 3
        tStats.fthr = 55

        Dim oStream As MemoryStream = WriteAndRewind(Sub(w) tStats.ToBinaryBTOnly(w))
        ' Only the backtest block is written, 56 bytes.
        Assert.Equal(56, CInt(oStream.Length))
        Dim tCopy As New TSTATS()
        ' fthr is set to 7 first; it still being 7 after the read shows that fields outside the
        ' block are left untouched.
        tCopy.fthr = 7
        tCopy.FromBinaryBTOnly(New BinaryReader(oStream))
        Assert.Equal(62, tCopy.bthr)
        Assert.Equal(18.5F, tCopy.btapr)
        Assert.Equal(40, tCopy.btnt)
        Assert.Equal(310, tCopy.bttdays)
        Assert.Equal(251, tCopy.BarsPerYear)
        Assert.Equal(3, tCopy.DSSRank)
        Assert.Equal(7, tCopy.fthr)
    End Sub

    <Fact>
    Public Sub HotStrategyFinderResultsCarryTheirBinStatsAndValues()
        Dim tResult As New TypeHotStrategyFinderResults()
        tResult.sStrategy = "Breakout"
        tResult.nRank = 2
        tResult.tCumulativeStats.nNT = 25
        tResult.tCumulativeStats.fAPR = 12.5F
        ' ReDim with 1 gives two bin records, at indexes 0 and 1.
        ReDim tResult.atBinStats(1)
        tResult.atBinStats(1).nNL = 9
        tResult.afBinStatValues = {1.5F, -0.25F}

        Dim oStream As MemoryStream = WriteAndRewind(Sub(w) tResult.ToBinary(w))
        ' The string, its one-byte length, the rank, 36 bytes of totals, 2 x 36 bytes of bins, 2 values and both counts.
        Assert.Equal(9 + 4 + 36 + 4 + 72 + 4 + 8, CInt(oStream.Length))
        Dim tCopy As New TypeHotStrategyFinderResults()
        tCopy.FromBinary(New BinaryReader(oStream))
        Assert.Equal("Breakout", tCopy.sStrategy)
        Assert.Equal(2, tCopy.nRank)
        Assert.Equal(25, tCopy.tCumulativeStats.nNT)
        Assert.Equal(12.5F, tCopy.tCumulativeStats.fAPR)
        Assert.Equal(9, tCopy.atBinStats(1).nNL)
        ' The values array comes back at its written length of two.
        Assert.Equal(New Single() {1.5F, -0.25F}, tCopy.afBinStatValues)
    End Sub

    <Fact>
    Public Sub PatternResultsAreReadBackAndOrderedByNameThenKey()
        Dim tResult As New CPatternBase.TypePatternResult()
        tResult.InitializeBinaryWrite()
        tResult.sPatternName = "Flag"
        tResult.sPatternKey = "F-UP-01"
        tResult.nDirection = CPatternBase.enuSignalSign.enuLong
        tResult.dStartDate = New Date(2024, 1, 2)
        tResult.dFormDate = New Date(2024, 1, 10)
        tResult.dEndDate = New Date(2024, 1, 19)
        tResult.bCustom = True
        tResult.fProfit = 4.25
        tResult.nBarsInTrade = 12
        tResult.anBlobData = {1, 2, 3}

        Dim oStream As MemoryStream = WriteAndRewind(Sub(w) tResult.ToBinary(w))
        Dim tCopy As New CPatternBase.TypePatternResult()
        tCopy.FromBinary(New BinaryReader(oStream))
        ' Position equal to length shows that FromBinary reads exactly the bytes ToBinary wrote.
        Assert.Equal(oStream.Length, oStream.Position)
        Assert.Equal("Flag", tCopy.sPatternName)
        Assert.Equal("F-UP-01", tCopy.sPatternKey)
        ' sDescription was never assigned, yet it reads back as an empty string.
        Assert.Equal("", tCopy.sDescription)
        Assert.Equal(CPatternBase.enuSignalSign.enuLong, tCopy.nDirection)
        Assert.Equal(New Date(2024, 1, 19), tCopy.dEndDate)
        Assert.True(tCopy.bCustom)
        Assert.Equal(4.25, tCopy.fProfit)
        Assert.Equal(12, tCopy.nBarsInTrade)
        Assert.Equal(New Byte() {1, 2, 3}, tCopy.anBlobData)
        Assert.Equal(0, tCopy.CompareTo(tResult))

        Dim tOther As CPatternBase.TypePatternResult = tResult
        tOther.sPatternKey = "F-UP-02"
        ' With the same name, key "F-UP-01" against "F-UP-02" gives a negative result.
        Assert.True(tResult.CompareTo(tOther) < 0)
        tOther.sPatternName = "Double Bottom"
        ' The name decides before the key: "Flag" sorts after "Double Bottom".
        Assert.True(tResult.CompareTo(tOther) > 0)
    End Sub

    <Fact>
    Public Sub APatternResultsSizeIsTheLengthItWrites()
        Dim tResult As New CPatternBase.TypePatternResult()
        tResult.InitializeBinaryWrite()
        tResult.sPatternName = "Flag"
        tResult.sPatternKey = "F-UP-01"
        tResult.anBlobData = {1, 2, 3}

        Dim oStream As MemoryStream = WriteAndRewind(Sub(w) tResult.ToBinary(w))
        ' Size() is checked against the bytes written for a record with two strings and a
        ' three-byte blob.
        Assert.Equal(CInt(oStream.Length), tResult.Size())
    End Sub

    <Fact>
    Public Sub PatternDataAreFoundInAListWhateverTheCaseOfTheirCodes()
        Dim tFound As New CPatternBase.TypePatternData()
        tFound.nStartRec = 10
        tFound.nEndRec = 20
        tFound.nDirection = CPatternBase.enuSignalSign.enuLong
        tFound.sPatternCode = "LBPCBASE"
        tFound.sSlopeCode = "SS"
        tFound.sTimeCode = "SR"
        ' tAsked differs from tFound only in the case of its pattern code. Contains goes by
        ' equality, which ignores that case but not an end record of 21 against 20.
        Dim tAsked As CPatternBase.TypePatternData = tFound
        tAsked.sPatternCode = "lbpcbase"

        Assert.Contains(tAsked, New List(Of CPatternBase.TypePatternData) From {tFound})
        tAsked.nEndRec = 21
        Assert.DoesNotContain(tAsked, New List(Of CPatternBase.TypePatternData) From {tFound})
    End Sub

    <Fact>
    Public Sub HotStrategyFinderSettingsWithARankSortAfterThoseWithout()
        Dim tRanked As New TypeHotStrategyFinderSettings()
        tRanked.sRankBy = "APR"
        Dim tPlain As New TypeHotStrategyFinderSettings()

        ' A non-empty sRankBy sorts after an unset one, giving 1 and -1, and two unset settings
        ' compare as 0.
        Assert.Equal(1, tRanked.CompareTo(tPlain))
        Assert.Equal(-1, tPlain.CompareTo(tRanked))
        Assert.Equal(0, tPlain.CompareTo(New TypeHotStrategyFinderSettings()))
    End Sub

End Class
