''' <summary>
''' Defines value types for quotes, statistics, strategy-finder settings and results, simulation
''' parameters and two stack buffers, most with paired ToBinary and FromBinary methods over a
''' BinaryWriter and BinaryReader. Each reader takes fields in exactly the order and type its writer
''' emits; arrays travel as an Int32 count followed by the items, and dates as OLE Automation
''' doubles. The strategy-finder run results nest, with each result writing its cumulative and
''' per-bin stats inside the run, so a layout change in an inner type shifts everything after it.
''' Because these are structures, a method that changes fields changes only the variable it is
''' called on.
''' </summary>
<System.Runtime.InteropServices.Guid("EA00EC8A-9318-4030-91F6-02223BC711F3")> Public Structure TypeQuoteInfo
    Implements IComparable

    Public fOpen As Single
    Public fHigh As Single
    Public fLow As Single
    Public fClose As Single
    Public fVolume As Single
    Public fOpenInt As Single


    ''' <summary>
    ''' The parameters share the field names, so Me. is what sends each assignment to the field;
    ''' without it the value would go back into the parameter.
    ''' </summary>
    Public Sub SetQuote(ByVal fOpen As Single, ByVal fHigh As Single, ByVal fLow As Single, ByVal fClose As Single, ByVal fVolume As Single, ByVal fOpenInt As Single)

        Me.fOpen = fOpen
        Me.fHigh = fHigh
        Me.fLow = fLow
        Me.fClose = fClose
        Me.fVolume = fVolume
        Me.fOpenInt = fOpenInt


    End Sub
    ''' <summary>
    ''' Open interest is left out, so a bar whose only nonzero value is fOpenInt still counts as
    ''' null. The test is exact equality with zero.
    ''' </summary>
    Public Function IsNullQuote() As Boolean


        Return ((fOpen = 0.0) And (fHigh = 0.0) And (fLow = 0.0) And (fClose = 0.0) And (fVolume = 0.0))


    End Function
    ''' <summary>
    ''' Reads close first, then open, high, low, volume and open interest, which matches ToBinary
    ''' rather than the field declaration order; 24 bytes in all.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

        fClose = oBin.ReadSingle
        fOpen = oBin.ReadSingle
        fHigh = oBin.ReadSingle
        fLow = oBin.ReadSingle
        fVolume = oBin.ReadSingle
        fOpenInt = oBin.ReadSingle


    End Sub
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)


        oBin.Write(fClose)
        oBin.Write(fOpen)
        oBin.Write(fHigh)
        oBin.Write(fLow)
        oBin.Write(fVolume)
        oBin.Write(fOpenInt)


    End Sub
    ''' <summary>
    ''' Len of a Single is 4, so this returns 6 * 4 = 24, the number of bytes ToBinary writes per
    ''' quote.
    ''' </summary>
    Public Shared Function Size() As Integer


        Dim nLen As Integer

        nLen = 6 * (Len(CType(0.0, Single)))


        Return (nLen)

    End Function

    ''' <summary>
    ''' Compares field by field and returns at the first difference. Prices are rounded to nDecimals
    ''' and volume is scaled by nShares, so quotes that differ only beyond that precision compare as
    ''' equal. Open interest is compared exactly.
    ''' </summary>
    Public Function CompareTo(ByVal tQuote As TypeQuoteInfo, ByVal nDecimals As Integer, ByVal nShares As Integer) As Integer

        Dim nCmp As Integer

        ' With nDecimals = 2, opens of 10.004 and 10.001 both round to 10.00, so the comparison
        ' moves on to the high.
        nCmp = Math.Round(CType(Me.fOpen, Double), nDecimals).CompareTo(Math.Round(CType(tQuote.fOpen, Double), nDecimals))
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Math.Round(CType(Me.fHigh, Double), nDecimals).CompareTo(Math.Round(CType(tQuote.fHigh, Double), nDecimals))
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Math.Round(CType(Me.fLow, Double), nDecimals).CompareTo(Math.Round(CType(tQuote.fLow, Double), nDecimals))
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Math.Round(CType(Me.fClose, Double), nDecimals).CompareTo(Math.Round(CType(tQuote.fClose, Double), nDecimals))
        If (nCmp <> 0) Then Return (nCmp)

        ' Volume is divided by nShares and rounded to a whole number. With nShares = 100, 1249
        ' gives 12 and 1260 gives 13; Math.Round rounds halves to even, so 1250 gives 12. nShares
        ' must not be zero.
        nCmp = CType(Math.Round(CType(CType(Me.fVolume, Single) / nShares, Single)), Long).CompareTo(CType(Math.Round(CType(CType(tQuote.fVolume, Single) / nShares, Single)), Long))
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fOpenInt.CompareTo(tQuote.fOpenInt)
        If (nCmp <> 0) Then Return (nCmp)


        Return (0)


    End Function

    ''' <summary>
    ''' The IComparable form compares the raw values in the same field order with no rounding. obj
    ''' must be a boxed TypeQuoteInfo, or the cast throws InvalidCastException.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo

        Dim nCmp As Integer
        Dim tQuote As TypeQuoteInfo

        tQuote = CType(obj, TypeQuoteInfo)

        nCmp = Me.fOpen.CompareTo(tQuote.fOpen)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fHigh.CompareTo(tQuote.fHigh)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fLow.CompareTo(tQuote.fLow)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fClose.CompareTo(tQuote.fClose)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fVolume.CompareTo(tQuote.fVolume)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.fOpenInt.CompareTo(tQuote.fOpenInt)
        If (nCmp <> 0) Then Return (nCmp)


        Return (0)


    End Function
    Public Overrides Function ToString() As String


        ' Each value uses the general "G" format, giving text such as
        ' O=10.5,H=11,L=10,C=10.75,V=1200, OI=0.
        ToString = String.Format("O={0},H={1},L={2},C={3},V={4}, OI={5}", Format(Me.fOpen, "G"), Format(Me.fHigh, "G"), Format(Me.fLow, "G"), Format(Me.fClose, "G"), Format(Me.fVolume, "G"), Format(Me.fOpenInt, "G"))


    End Function
End Structure
''' <summary>
''' Only bthr through bttdays (except btzs), plus BarsPerYear, go through the BTOnly pair;
''' sStrategy, the dates and all other fields stay out of that stream.
''' </summary>
<System.Runtime.InteropServices.Guid("077B1FF1-F9FF-4983-937E-5FA256B09305")> Public Structure TSTATS

    Public sig As Int32
    Public sigOP As Int32
    Public sigUnMasked As Int32
    Public adv As Int16
    ''' <summary>
    ''' The MarshalAs attribute makes sStrategy marshal as a BSTR when the structure crosses into
    ''' unmanaged code.
    ''' </summary>
    <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)> Public sStrategy As String
    Public fATR As Single
    Public nAdvCutoff As Int16 ' EnterVolume in Tradestation
    Public dBTBeginDate As Date
    Public dBTEndDate As Date
    Public bthr As Int32
    Public btsr As Single
    Public btapr As Single
    Public btnp As Single
    Public fBTAvgPerTrade As Single
    Public btnl As Short
    Public btns As Short
    Public btnt As Short
    Public btpl As Short
    Public btps As Short
    Public btpt As Short
    Public btzs As Single
    Public bttdays As Short
    Public fthr As Int32
    Public ftsr As Single
    Public ftapr As Single
    Public ftnp As Single
    Public fFTAvgPerTrade As Single
    Public ftnl As Int16
    Public ftns As Int16
    Public ftnt As Int16
    Public ftpl As Int16
    Public ftps As Int16
    Public ftpt As Int16
    Public ftzs As Single
    Public fttdays As Int16
    Public DaysInSig As Int16
    Public SigType As Int16
    Public BarsPerYear As Int32 ' YearlyObservations in Tradestation
    Public lGSig As Int32 ' Gridpoint Count in Tradestation
    Public fGSigCount As Single ' Gridpoint Count in Tradestation
    Public Fulcrum As Int16 ' Relationship of Dual Fulcrum


    ''' <summary>
    ''' Writes 38 bytes: bthr as Int32, four Singles, seven Int16 counters and BarsPerYear as Int32.
    ''' btzs is skipped.
    ''' </summary>
    Public Sub ToBinaryBTOnly(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(bthr)
        oBin.Write(btsr)
        oBin.Write(btapr)
        oBin.Write(btnp)
        oBin.Write(fBTAvgPerTrade)
        oBin.Write(btnl)
        oBin.Write(btns)
        oBin.Write(btnt)
        oBin.Write(btpl)
        oBin.Write(btps)
        oBin.Write(btpt)
        oBin.Write(bttdays)
        oBin.Write(BarsPerYear)
    End Sub

    ''' <summary>
    ''' Reads back exactly what ToBinaryBTOnly wrote, in the same order and widths; fields outside
    ''' that block keep their prior values.
    ''' </summary>
    Public Sub FromBinaryBTOnly(ByVal oBin As System.IO.BinaryReader)

        bthr = oBin.ReadInt32
        btsr = oBin.ReadSingle
        btapr = oBin.ReadSingle
        btnp = oBin.ReadSingle
        fBTAvgPerTrade = oBin.ReadSingle
        btnl = oBin.ReadInt16
        btns = oBin.ReadInt16
        btnt = oBin.ReadInt16
        btpl = oBin.ReadInt16
        btps = oBin.ReadInt16
        btpt = oBin.ReadInt16
        bttdays = oBin.ReadInt16
        BarsPerYear = oBin.ReadInt32

    End Sub


End Structure
<System.Runtime.InteropServices.Guid("8A1EEC0C-2BE3-4FC5-AB6D-9852332C6068")> Public Structure TypeHotStrategyFinderSettings
    Public nTestPeriod As enuSimulationPeriod
    Public nTradeType As enuTradeTypes
    Public nList As enuListRunOptions
    Public nNumBins As Int32
    Public nPeriodicity As enuPeriodicity
    Public nCompression As Int16
    Public sRankBy As String
    Public nPlotTop As Int32

    Public nStrategyExitType As enuStrategyExitType
    Public nStrategyOptimizationType As enuStrategyOptimizationType

    Public nNumStrategiesToTest As Integer
    Public asStrategiesToTest() As String

    ''' <summary>
    ''' Orders two settings field by field and returns at the first difference. The strategy lists
    ''' are only tested for membership, so that part yields 0 or -1 but never 1.
    ''' </summary>
    Public Function CompareTo(ByVal tSettings As TypeHotStrategyFinderSettings) As Integer

        Dim nCmp As Integer
        Dim nIdx As Integer
        ' StringCollection is used here for its Contains lookup over the strategy names.
        Dim oConstraints As New Specialized.StringCollection
        Dim oConstraints2 As New Specialized.StringCollection

        nCmp = Me.nTestPeriod.CompareTo(tSettings.nTestPeriod)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nTradeType.CompareTo(tSettings.nTradeType)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nList.CompareTo(tSettings.nList)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nNumBins.CompareTo(tSettings.nNumBins)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nPeriodicity.CompareTo(tSettings.nPeriodicity)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nCompression.CompareTo(tSettings.nCompression)
        If (nCmp <> 0) Then Return (nCmp)

        ' Select Case True takes the first case whose test is True. Two names are compared with
        ' String.CompareTo, which is culture-sensitive; two Nothing values are equal; Nothing
        ' sorts before any name.
        Select Case True
            Case Is = CBool((Not (Me.sRankBy Is Nothing)) And (Not (tSettings.sRankBy Is Nothing)))
                nCmp = Me.sRankBy.CompareTo(tSettings.sRankBy)
            Case Is = CBool(Me.sRankBy Is Nothing And tSettings.sRankBy Is Nothing)
                nCmp = 0
            Case Is = CBool(Me.sRankBy Is Nothing And Not tSettings.sRankBy Is Nothing)
                nCmp = -1
            Case Is = CBool(Not Me.sRankBy Is Nothing And tSettings.sRankBy Is Nothing)
                nCmp = 1
        End Select
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = Me.nPlotTop.CompareTo(tSettings.nPlotTop)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = nStrategyExitType.CompareTo(tSettings.nStrategyExitType)
        If (nCmp <> 0) Then Return (nCmp)

        nCmp = nStrategyOptimizationType.CompareTo(tSettings.nStrategyOptimizationType)
        If (nCmp <> 0) Then Return (nCmp)

        ' Once the counts match, only this side's count drives the loop below.
        nCmp = Me.nNumStrategiesToTest.CompareTo(tSettings.nNumStrategiesToTest)
        If (nCmp <> 0) Then Return (nCmp)

        ' Each of this list's first nNumStrategiesToTest names must appear somewhere in the other
        ' list. Order is ignored, so {"A","B"} and {"B","A"} compare as 0, and a name missing from
        ' the other list returns -1.
        If (Me.nNumStrategiesToTest > 0) Then
            oConstraints.AddRange(Me.asStrategiesToTest)
            oConstraints2.AddRange(tSettings.asStrategiesToTest)

            For nIdx = 0 To (Me.nNumStrategiesToTest - 1)
                If Not (oConstraints2.Contains(oConstraints.Item(nIdx))) Then
                    Return (-1)
                End If
            Next nIdx
        End If


        ' Every earlier difference has already returned, so nCmp is 0 here.
        Return (nCmp)


    End Function
End Structure
''' <summary>
''' These are eight 4-byte fields, so ToBinary writes 32 bytes, and FromBinary reads them back in
''' the same order.
''' </summary>
<System.Runtime.InteropServices.Guid("C1B4BB9C-6310-4E86-812C-B89E8509D957")> Public Structure TypeHotStrategyFinderStats

    Public fPPTNT As Single ' $ Profit Per Trade (CUMULATIVE)
    Public nNT As Int32 ' # of Trades (CUMULATIVE)
    Public nNL As Int32 ' # of Long Trades (CUMULATIVE)
    Public nNS As Int32 ' # of Short Trades (CUMULATIVE)
    Public fHR As Single ' Hit Rate (CUMULATIVE)
    Public fAPR As Single ' Anualized Percent Return (CUMULATIVE)
    Public fPPT As Single ' PPT (Non Cumulative)
    Public fPPercent As Single ' Positive Percent (Non CUmulative)

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(fPPTNT)
        oBin.Write(nNT)
        oBin.Write(nNL)
        oBin.Write(nNS)
        oBin.Write(fHR)
        oBin.Write(fAPR)
        oBin.Write(fPPT)
        oBin.Write(fPPercent)
    End Sub

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        fPPTNT = oBin.ReadSingle
        nNT = oBin.ReadInt32
        nNL = oBin.ReadInt32
        nNS = oBin.ReadInt32
        fHR = oBin.ReadSingle
        fAPR = oBin.ReadSingle
        fPPT = oBin.ReadSingle
        fPPercent = oBin.ReadSingle
    End Sub

End Structure
''' <summary>
''' Both dates go out as OLE Automation doubles, 16 bytes per bin.
''' </summary>
<System.Runtime.InteropServices.Guid("394315CB-6CD8-4DBE-A8F8-A261ACCBB7D4")> Public Structure TypeHotStrategyFinderBin
    Public dDateBegin As Date
    Public dDateEnd As Date

    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)
        oBin.Write(dDateBegin.ToOADate)
        oBin.Write(dDateEnd.ToOADate)
    End Sub

    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)
        dDateBegin = Date.FromOADate(oBin.ReadDouble)
        dDateEnd = Date.FromOADate(oBin.ReadDouble)
    End Sub
End Structure
<System.Runtime.InteropServices.Guid("377768F9-B5B2-439B-832F-24A06E1BDE1B")> Public Structure TypeHotStrategyFinderResults
    Public sStrategy As String
    Public nRank As Integer
    Public tCumulativeStats As TypeHotStrategyFinderStats
    Public atBinStats() As TypeHotStrategyFinderStats
    Public afBinStatValues() As Single


    ''' <summary>
    ''' The layout is the length-prefixed strategy name, the Int32 rank, the 32-byte cumulative
    ''' stats, then a counted block of bin stats and a counted block of Singles. A Nothing array is
    ''' written as a count of 0.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)

        Dim nIdx As Integer

        oBin.Write(sStrategy)
        oBin.Write(nRank)
        tCumulativeStats.ToBinary(oBin)

        If Not atBinStats Is Nothing Then
            oBin.Write(atBinStats.Length)

            For nIdx = 0 To UBound(atBinStats)
                atBinStats(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

        If Not afBinStatValues Is Nothing Then
            oBin.Write(afBinStatValues.Length)
            For nIdx = 0 To UBound(afBinStatValues)
                oBin.Write(afBinStatValues(nIdx))
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

    End Sub

    ''' <summary>
    ''' A count of 0 leaves atBinStats or afBinStatValues as they were before the call, so a reused
    ''' instance keeps its earlier arrays.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)


        Dim lNum As Integer
        Dim nFValueNum As Integer
        Dim nIdx As Integer

        sStrategy = oBin.ReadString
        nRank = oBin.ReadInt32
        tCumulativeStats.FromBinary(oBin)

        lNum = oBin.ReadInt32
        If lNum > 0 Then
            ReDim atBinStats(lNum - 1)

            For nIdx = 0 To lNum - 1
                ' Calling FromBinary on an array element changes that element in place, because an
                ' array element is a variable rather than a copy.
                atBinStats(nIdx).FromBinary(oBin)
            Next nIdx

        End If

        nFValueNum = oBin.ReadInt32
        If nFValueNum > 0 Then
            ReDim afBinStatValues(nFValueNum - 1)
            For nIdx = 0 To nFValueNum - 1
                afBinStatValues(nIdx) = oBin.ReadSingle
            Next nIdx
        End If


    End Sub


End Structure

<System.Runtime.InteropServices.Guid("CC23B0F5-8598-42E5-9B34-6C497DD2B9D3")> Public Structure TypeHotStrategyFinderRunResults
    Public adDate() As Date
    Public dBTStartDate As Date
    Public dBTEndDate As Date
    Public dFTStartDate As Date
    Public dFTEndDate As Date

    Public atBins() As TypeHotStrategyFinderBin
    Public afBinMaxValues() As Single
    Public afBinMinValues() As Single
    Public atResults() As TypeHotStrategyFinderResults
    Public abPlot() As Boolean

    ''' <summary>
    ''' The layout is the counted dates, four fixed dates, then counted bins, maximum values,
    ''' minimum values, results and plot flags. Every Nothing array is written as a count of 0, and
    ''' each plot flag takes one byte.
    ''' </summary>
    Public Sub ToBinary(ByVal oBin As System.IO.BinaryWriter)

        Dim nIdx As Integer

        If Not adDate Is Nothing Then
            oBin.Write(adDate.Length)

            For nIdx = 0 To UBound(adDate)
                oBin.Write(adDate(nIdx).ToOADate)
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

        oBin.Write(dBTStartDate.ToOADate)
        oBin.Write(dBTEndDate.ToOADate)
        oBin.Write(dFTStartDate.ToOADate)
        oBin.Write(dFTEndDate.ToOADate)

        If Not atBins Is Nothing Then
            oBin.Write(atBins.Length)
            For nIdx = 0 To UBound(atBins)
                atBins(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

        If Not afBinMaxValues Is Nothing Then
            oBin.Write(afBinMaxValues.Length)
            For nIdx = 0 To UBound(afBinMaxValues)
                oBin.Write(afBinMaxValues(nIdx))
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

        If Not afBinMinValues Is Nothing Then
            oBin.Write(afBinMinValues.Length)
            For nIdx = 0 To UBound(afBinMinValues)
                oBin.Write(afBinMinValues(nIdx))
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If


        If Not atResults Is Nothing Then
            oBin.Write(atResults.Length)
            For nIdx = 0 To UBound(atResults)
                atResults(nIdx).ToBinary(oBin)
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

        If Not abPlot Is Nothing Then
            oBin.Write(abPlot.Length)
            For nIdx = 0 To UBound(abPlot)
                oBin.Write(abPlot(nIdx))
            Next nIdx
        Else
            oBin.Write(CType(0, Integer))
        End If

    End Sub

    ''' <summary>
    ''' Each counted block is read only when its count is positive, so arrays for empty blocks keep
    ''' their previous contents.
    ''' </summary>
    Public Sub FromBinary(ByVal oBin As System.IO.BinaryReader)

        Dim nNumDates As Integer
        Dim nNumBins As Integer
        Dim nNumResults As Integer
        Dim nNumPlots As Integer

        Dim nDateIdx As Integer
        Dim nBinIdx As Integer
        Dim nBinMaxMinIdx As Integer
        Dim nResultIdx As Integer
        Dim nPlotIdx As Integer

        nNumDates = oBin.ReadInt32
        If nNumDates > 0 Then
            ReDim adDate(nNumDates - 1)
            For nDateIdx = 0 To nNumDates - 1
                adDate(nDateIdx) = Date.FromOADate(oBin.ReadDouble)
            Next nDateIdx
        End If

        dBTStartDate = Date.FromOADate(oBin.ReadDouble)
        dBTEndDate = Date.FromOADate(oBin.ReadDouble)
        dFTStartDate = Date.FromOADate(oBin.ReadDouble)
        dFTEndDate = Date.FromOADate(oBin.ReadDouble)

        nNumBins = oBin.ReadInt32
        If nNumBins > 0 Then
            ReDim atBins(nNumBins - 1)

            For nBinIdx = 0 To nNumBins - 1
                atBins(nBinIdx).FromBinary(oBin)
            Next nBinIdx

        End If

        ' nBinMaxMinIdx is reused as the count for the maximum block and then for the minimum
        ' block; each block has its own count in the stream.
        nBinMaxMinIdx = oBin.ReadInt32
        If nBinMaxMinIdx > 0 Then
            ReDim afBinMaxValues(nBinMaxMinIdx - 1)
            For nDateIdx = 0 To nBinMaxMinIdx - 1
                afBinMaxValues(nDateIdx) = oBin.ReadSingle
            Next nDateIdx
        End If

        nBinMaxMinIdx = oBin.ReadInt32
        If nBinMaxMinIdx > 0 Then
            ReDim afBinMinValues(nBinMaxMinIdx - 1)
            For nDateIdx = 0 To nBinMaxMinIdx - 1
                afBinMinValues(nDateIdx) = oBin.ReadSingle
            Next nDateIdx
        End If

        nNumResults = oBin.ReadInt32
        If nNumResults > 0 Then
            ReDim atResults(nNumResults - 1)
            For nResultIdx = 0 To nNumResults - 1
                atResults(nResultIdx).FromBinary(oBin)
            Next nResultIdx
        End If

        nNumPlots = oBin.ReadInt32
        If nNumPlots > 0 Then
            ReDim abPlot(nNumPlots - 1)
            For nPlotIdx = 0 To nNumPlots - 1
                abPlot(nPlotIdx) = oBin.ReadBoolean
            Next nPlotIdx
        End If

    End Sub

End Structure

''' <summary>
''' nNumParams drives serialization, while asNames and afValues are separate arrays that must hold
''' at least nNumParams items.
''' </summary>
<System.Runtime.InteropServices.Guid("50211169-373B-44C2-B304-EA9A9D7E3FFC")> Public Structure TypeSimulationParams
    Public nNumParams As Integer
    Public asNames() As String
    Public afValues() As Single
    ''' <summary>
    ''' Makes new arrays and copies the elements, so later changes to the source arrays do not reach
    ''' this copy. A Nothing source array leaves this side's array as it was, and nNumParams is
    ''' copied either way.
    ''' </summary>
    Public Sub CopyFrom(ByVal tFromParams As TypeSimulationParams)

        If Not tFromParams.asNames Is Nothing Then
            ReDim Me.asNames(tFromParams.asNames.Length - 1)
            Array.Copy(tFromParams.asNames, Me.asNames, tFromParams.asNames.Length)
        End If

        If Not tFromParams.afValues Is Nothing Then
            ReDim Me.afValues(tFromParams.afValues.Length - 1)
            Array.Copy(tFromParams.afValues, Me.afValues, tFromParams.afValues.Length)
        End If

        Me.nNumParams = tFromParams.nNumParams

    End Sub

    ''' <summary>
    ''' Uses the same layout as the optimized-parameter block in CEquityRunDetails: an Int32 count,
    ''' then a name and a Single value per parameter.
    ''' </summary>
    Public Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)
        Dim nParamIdx As Integer

        oWriter.Write(Me.nNumParams)
        For nParamIdx = 0 To Me.nNumParams - 1
            oWriter.Write(Me.asNames(nParamIdx))
            oWriter.Write(Me.afValues(nParamIdx))
        Next nParamIdx

    End Sub

    Public Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

        Dim nParamIdx As Integer

        ' Unlike the reader in CEquityRunDetails, a count of 0 here resets both arrays to zero
        ' length.
        Me.nNumParams = oReader.ReadInt32
        ReDim Me.asNames(Me.nNumParams - 1)
        ReDim Me.afValues(Me.nNumParams - 1)

        For nParamIdx = 0 To Me.nNumParams - 1
            Me.asNames(nParamIdx) = oReader.ReadString
            Me.afValues(nParamIdx) = oReader.ReadSingle
        Next nParamIdx

    End Sub

End Structure
<System.Runtime.InteropServices.Guid("E87A04BB-EDE2-4CB2-8ADB-66242847FDC0")> Public Structure typePortSimCompareField
    Public nField As enuPortSimCompareField
    Public bAscending As Boolean
    Public Sub New(ByVal nField As enuPortSimCompareField, ByVal bAscending As Boolean)
        Me.nField = nField
        Me.bAscending = bAscending
    End Sub
End Structure

''' <summary>
''' nMax sets the number of atStack slots, and nIdx starts at 0. Destroy sets both counters to 0 and
''' replaces atStack with a zero-length array.
''' </summary>
Public Structure tTEMPLINEARRAY
    Public nMax As Integer
    Public nIdx As Integer
    Public atStack() As tTrendLine
    ''' <summary>
    ''' nMax = 0 gives ReDim atStack(-1), which is a zero-length array.
    ''' </summary>
    Public Sub New(ByVal nMax As Integer)
        Me.nMax = nMax
        Me.nIdx = 0
        ReDim Me.atStack(nMax - 1)
    End Sub
    Public Sub Destroy()
        Me.nMax = 0
        Me.nIdx = 0
        ReDim Me.atStack(-1)
    End Sub
End Structure
''' <summary>
''' Follows the same pattern for integers. The constructor allocates nStackSize slots with nSP and
''' nAllocation at 0, and Destroy returns every field to zero with a zero-length anStack.
''' </summary>
Public Structure tHULL
    Public nSize As Integer
    Public nSP As Integer
    Public anStack() As Integer
    Public nAllocation As Integer

    Public Sub New(ByVal nStackSize As Integer)
        ReDim Me.anStack(nStackSize - 1)
        Me.nSP = 0
        Me.nSize = nStackSize
        Me.nAllocation = 0
    End Sub

    Public Sub Destroy()
        ReDim Me.anStack(-1)
        Me.nSP = 0
        Me.nSize = 0
        Me.nAllocation = 0
    End Sub

End Structure
