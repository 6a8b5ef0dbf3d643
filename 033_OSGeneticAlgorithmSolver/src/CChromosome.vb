''' <summary>
''' One rule of the genetic algorithm: a value per gene (its bin, or -1 for "don't care") and the
''' statistics CalculateFitnessByIndividual finds for the samples the rule hits.
''' </summary>
<Serializable()> Public Class CChromosome

    Public Genes() As Integer
    Public mbLong As Boolean
    Public RuleNumber As Integer
    Public NumActiveGenes As Integer
    Public StartDate As Date
    Public EndDate As Date
    Public PerformedGoodRuleSelection As Boolean

    Public Fitness As Double
    Public Hits As Integer
    Public HitRate As Single
    Public Profit As Single
    Public ProfitUnweighted As Double
    Public APR As Single
    Public APRUnweighted As Double
    Public SignalToNoiseRatio As Single
    Public SignalToNoiseRatioUnweighted As Double
    Public Excursion As Single
    Public ExcursionUnweighted As Double
    Public WildersRisk As Single
    Public WildersRiskUnweighted As Double
    Public EC As Single
    Public Uniqueness As Single
    Public AvgBarsInTrade As Single
    Public StandardDeviation As Double
    Public ConstraintsOK As Boolean

    Public Sub New(ByVal bLong As Boolean)
        mbLong = bLong
    End Sub

    ''' <summary>
    ''' A copy with its own gene array.
    ''' </summary>
    Public Sub New(ByVal oSource As CChromosome)
        Initialize(oSource)
    End Sub

    ''' <summary>
    ''' Takes the genes, dates, flags and statistics of oSource.
    ''' </summary>
    Public Sub Initialize(ByVal oSource As CChromosome)
        If oSource.Genes Is Nothing Then
            Genes = Nothing
        Else
            Genes = CType(oSource.Genes.Clone(), Integer())
        End If
        mbLong = oSource.mbLong
        RuleNumber = oSource.RuleNumber
        NumActiveGenes = oSource.NumActiveGenes
        StartDate = oSource.StartDate
        EndDate = oSource.EndDate
        PerformedGoodRuleSelection = oSource.PerformedGoodRuleSelection
        CopyStats(oSource)
    End Sub

    ''' <summary>
    ''' Takes the statistics of oSource (a cached rule with the same genes); the genes stay.
    ''' </summary>
    Public Sub CopyStats(ByVal oSource As CChromosome)
        Fitness = oSource.Fitness
        Hits = oSource.Hits
        HitRate = oSource.HitRate
        Profit = oSource.Profit
        ProfitUnweighted = oSource.ProfitUnweighted
        APR = oSource.APR
        APRUnweighted = oSource.APRUnweighted
        SignalToNoiseRatio = oSource.SignalToNoiseRatio
        SignalToNoiseRatioUnweighted = oSource.SignalToNoiseRatioUnweighted
        Excursion = oSource.Excursion
        ExcursionUnweighted = oSource.ExcursionUnweighted
        WildersRisk = oSource.WildersRisk
        WildersRiskUnweighted = oSource.WildersRiskUnweighted
        EC = oSource.EC
        Uniqueness = oSource.Uniqueness
        AvgBarsInTrade = oSource.AvgBarsInTrade
        StandardDeviation = oSource.StandardDeviation
        ConstraintsOK = oSource.ConstraintsOK
    End Sub

    ''' <summary>
    ''' Clears the statistics, so the rule is scored again, and recounts the active genes after
    ''' the genes were edited.
    ''' </summary>
    Public Sub Reset()
        Fitness = 0
        Hits = 0
        HitRate = 0
        Profit = 0
        ProfitUnweighted = 0
        APR = 0
        APRUnweighted = 0
        SignalToNoiseRatio = 0
        SignalToNoiseRatioUnweighted = 0
        Excursion = 0
        ExcursionUnweighted = 0
        WildersRisk = 0
        WildersRiskUnweighted = 0
        EC = 0
        Uniqueness = 0
        AvgBarsInTrade = 0
        StandardDeviation = 0
        ConstraintsOK = False

        NumActiveGenes = 0
        If Genes IsNot Nothing Then
            For Each nGene As Integer In Genes
                If nGene <> -1 Then NumActiveGenes += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' The key of the rule's genes, e.g. "-1,2,0", used to cache statistics and find duplicates.
    ''' </summary>
    Public Function GenesID() As String
        If Genes Is Nothing Then Return ""
        Return String.Join(",", Genes)
    End Function

    ''' <summary>
    ''' True when this rule makes oOther redundant: the two are the same rule or relatives (the
    ''' active genes of one are all set, to the same values, in the other) and this rule's fitness
    ''' is at least oOther's.
    ''' </summary>
    Public Function CompareTo(ByVal oOther As CChromosome) As Boolean
        If Genes Is Nothing OrElse oOther.Genes Is Nothing OrElse Genes.Length <> oOther.Genes.Length Then Return False
        If Fitness < oOther.Fitness Then Return False

        Dim bMineInOther As Boolean = True
        Dim bOtherInMine As Boolean = True
        For n As Integer = 0 To Genes.Length - 1
            If Genes(n) <> -1 AndAlso Genes(n) <> oOther.Genes(n) Then bMineInOther = False
            If oOther.Genes(n) <> -1 AndAlso oOther.Genes(n) <> Genes(n) Then bOtherInMine = False
        Next
        Return bMineInOther OrElse bOtherInMine
    End Function

    ''' <summary>
    ''' Orders rules by fitness, highest first (for List.Sort).
    ''' </summary>
    Public Shared Function CompareHighestFitness(ByVal oA As CChromosome, ByVal oB As CChromosome) As Integer
        Return oB.Fitness.CompareTo(oA.Fitness)
    End Function

End Class

''' <summary>
''' The gene value of a rule that does not use the gene ("don't care").
''' </summary>
Public Enum enuAttributeConstants
    enuDoNotUse = -1
End Enum

''' <summary>
''' The bin value of a gene the rule does not use.
''' </summary>
Public Enum enuGeneBinValue
    enuNA = -1
End Enum
