''' <summary>
''' The samples a GA run scores its rules on: per gene the bin of each sample (anDataSet) and the
''' samples in each bin (anLookup), and per sample its record, symbol, dates and target values.
''' The first constructor holds all the training samples; the second takes one of the parts the
''' validation splits them into.
''' </summary>
Public Class CGADataSet

    ''' <summary>
    ''' How the training samples are split into the parts that validate a rule.
    ''' enuDefault: the dates go in windows of one epoch (nNumBarsInEpoch dates), dealt to the
    ''' parts in turn. enuSymbol: each symbol goes whole to one part, in turn. enuTimeSlices: the
    ''' dates run in cycles of nTrainingNumBars dates for part 0 (the set the rules evolve on)
    ''' followed by nValidateNumBars dates for each further part.
    ''' </summary>
    Public Enum EnumDataSetMethod
        enuDefault = 0
        enuSymbol = 1
        enuTimeSlices = 2
    End Enum

    Public anLookup(,) As List(Of Integer)
    Public anDataSet()() As Single
    Public anRecord() As Integer
    Public asSymbols() As String
    Public adDates() As Date
    Public adTargetDates() As Date
    Public anBarsInTrade() As Integer
    Public afProfit() As Single
    Public afAPR() As Single
    Public afSNR() As Single
    Public afExcursion() As Single
    Public afWildersRisk() As Single
    Public afVBATarget() As Single
    ''' <summary>Rows of the whole data table, before the side's filters.</summary>
    Public mnNumSamplesAll As Integer
    ''' <summary>This set's samples over all the training samples (1 for the training set).</summary>
    Public mfDataSampleRatio As Single

    Public Sub New(ByVal anLookupIn(,) As List(Of Integer), ByVal afDataSet()() As Single, ByVal anRecordIn() As Integer, ByVal asSymbolsIn() As String,
                   ByVal adDatesIn() As Date, ByVal adTargetDatesIn() As Date, ByVal anBarsInTradeIn() As Integer, ByVal afProfitIn() As Single,
                   ByVal afAPRIn() As Single, ByVal afSNRIn() As Single, ByVal afExcursionIn() As Single, ByVal afWildersRiskIn() As Single,
                   ByVal afVBATargetIn() As Single, ByVal nNumUnfilteredSamples As Integer)
        anLookup = anLookupIn
        anDataSet = afDataSet
        anRecord = anRecordIn
        asSymbols = asSymbolsIn
        adDates = adDatesIn
        adTargetDates = adTargetDatesIn
        anBarsInTrade = anBarsInTradeIn
        afProfit = afProfitIn
        afAPR = afAPRIn
        afSNR = afSNRIn
        afExcursion = afExcursionIn
        afWildersRisk = afWildersRiskIn
        afVBATarget = afVBATargetIn
        mnNumSamplesAll = nNumUnfilteredSamples
        mfDataSampleRatio = 1.0F
    End Sub

    ''' <summary>
    ''' Part nIndex (0 to nNumDataSets - 1) of oAll, split by nMethod. The samples keep their order.
    ''' </summary>
    Public Sub New(ByVal nMethod As EnumDataSetMethod, ByVal nIndex As Integer, ByVal nNumDataSets As Integer, ByVal nTrainingNumBars As Integer,
                   ByVal nValidateNumBars As Integer, ByVal oAll As CGADataSet, ByVal nNumBarsInEpoch As Integer, ByVal nGenes As Integer)

        Dim nAll As Integer = oAll.adDates.Length
        Dim anPart(nAll - 1) As Integer
        Dim nEpoch As Integer = Math.Max(1, nNumBarsInEpoch)

        Select Case nMethod
            Case EnumDataSetMethod.enuSymbol
                Dim oSymbols As New SortedList(Of String, Integer)
                For Each sSymbol As String In oAll.asSymbols
                    If Not oSymbols.ContainsKey(sSymbol) Then oSymbols.Add(sSymbol, 0)
                Next
                For n As Integer = 0 To nAll - 1
                    anPart(n) = oSymbols.IndexOfKey(oAll.asSymbols(n)) Mod nNumDataSets
                Next
            Case Else
                Dim oDates As New SortedList(Of Date, Integer)
                For Each dDate As Date In oAll.adDates
                    If Not oDates.ContainsKey(dDate) Then oDates.Add(dDate, 0)
                Next
                Dim nTrain As Integer = If(nMethod = EnumDataSetMethod.enuTimeSlices, Math.Max(1, nTrainingNumBars), nEpoch)
                Dim nValidate As Integer = If(nMethod = EnumDataSetMethod.enuTimeSlices, Math.Max(1, nValidateNumBars), nEpoch)
                Dim nCycle As Integer = nTrain + (nNumDataSets - 1) * nValidate
                For n As Integer = 0 To nAll - 1
                    Dim nPos As Integer = oDates.IndexOfKey(oAll.adDates(n)) Mod nCycle
                    anPart(n) = If(nPos < nTrain, 0, 1 + (nPos - nTrain) \ nValidate)
                Next
        End Select

        Dim oRecords As New List(Of Integer)
        For n As Integer = 0 To nAll - 1
            If anPart(n) = nIndex Then oRecords.Add(n)
        Next
        Dim nCount As Integer = oRecords.Count

        ReDim anRecord(nCount - 1)
        ReDim asSymbols(nCount - 1)
        ReDim adDates(nCount - 1)
        ReDim adTargetDates(nCount - 1)
        ReDim anBarsInTrade(nCount - 1)
        ReDim afProfit(nCount - 1)
        ReDim afAPR(nCount - 1)
        ReDim afSNR(nCount - 1)
        ReDim afExcursion(nCount - 1)
        ReDim afWildersRisk(nCount - 1)
        ReDim afVBATarget(nCount - 1)
        ReDim anDataSet(nGenes - 1)
        ReDim anLookup(nGenes - 1, oAll.anLookup.GetLength(1) - 1)
        For nGene As Integer = 0 To nGenes - 1
            anDataSet(nGene) = New Single(nCount - 1) {}
            For nBin As Integer = 0 To anLookup.GetLength(1) - 1
                anLookup(nGene, nBin) = New List(Of Integer)
            Next
        Next

        For n As Integer = 0 To nCount - 1
            Dim nSource As Integer = oRecords(n)
            anRecord(n) = oAll.anRecord(nSource)
            asSymbols(n) = oAll.asSymbols(nSource)
            adDates(n) = oAll.adDates(nSource)
            adTargetDates(n) = oAll.adTargetDates(nSource)
            anBarsInTrade(n) = oAll.anBarsInTrade(nSource)
            afProfit(n) = oAll.afProfit(nSource)
            afAPR(n) = oAll.afAPR(nSource)
            afSNR(n) = oAll.afSNR(nSource)
            afExcursion(n) = oAll.afExcursion(nSource)
            afWildersRisk(n) = oAll.afWildersRisk(nSource)
            afVBATarget(n) = oAll.afVBATarget(nSource)
            For nGene As Integer = 0 To nGenes - 1
                anDataSet(nGene)(n) = oAll.anDataSet(nGene)(nSource)
                anLookup(nGene, CInt(anDataSet(nGene)(n))).Add(n)
            Next
        Next

        mnNumSamplesAll = oAll.mnNumSamplesAll
        mfDataSampleRatio = If(nAll > 0, CSng(nCount / nAll), 0.0F)

    End Sub

End Class
