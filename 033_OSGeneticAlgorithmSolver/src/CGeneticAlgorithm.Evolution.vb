' Runs one generation of a rule-mining genetic algorithm and reports aggregate statistics for
' mined rules stored in a database. Evolve keeps the first mnNoOfRules chromosomes of
' matPopulation as survivors and writes mnPopulationSize offspring after them, built by
' single-point crossover and per-gene mutation through RandomizeGene. It then rescans the whole
' array for up to ten passes, replacing duplicates and rejected rules with random chromosomes.
' CalculateStats builds a Jet SQL query over the per-side rules table and any numbered overflow
' tables, either itself or through SelectRulesTables, sums the stats columns over DAO, and divides
' by a rule count from CountRules.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports OSUtility
Imports EldeLin.modOTError
Imports OSUtility.modMiningUtils
Imports System.Runtime.Serialization

Partial Public Class CGeneticAlgorithm
    Implements ISerializable

    ''' <summary>
    ''' Assigns a random value to one gene, with a range set by that gene's type in the long or
    ''' short type table; -1 is the value this file treats as an inactive gene.
    ''' </summary>
    Private Sub RandomizeGene(ByVal oChromosome As CChromosome, ByVal nGene As Integer, ByVal bLong As Boolean, ByVal nTotGenes As Integer, ByVal bRequired As Boolean)
        Dim anGeneType As enuGeneType()

        If (bLong) Then
            anGeneType = manTypeLong
        Else
            anGeneType = manTypeShort
        End If

        ' Required genes never receive the -1 value, even when don't-care mode is on.
        Dim bDontCare As Boolean = mbDontCare And Not bRequired

        Select Case anGeneType(nGene)
            Case enuGeneType.enuBinary
                If bDontCare Then
                    ' Rnd() is in [0,1), so Rnd()*3-0.5 rounds to 0..2 and the result is -1..1;
                    ' for example Rnd()=0.9 gives 2.2, then 2, then 1. Without don't-care,
                    ' Rnd()*2-0.5 rounds only to 0 or 1.
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * 3 - 0.5)) - 1)
                Else
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * 2 - 0.5)))
                End If

            Case enuGeneType.enuTrinary
                If (bDontCare) Then
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * 4 - 0.5)) - 1)
                Else
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * 3 - 0.5)))
                End If

            Case enuGeneType.enuContinuous
                If bDontCare Then
                    ' Continuous genes take one of mnDiscretization levels 0..mnDiscretization-1,
                    ' with -1 added as an extra outcome in don't-care mode; symbol and group genes
                    ' follow the same pattern using the list counts.
                    oChromosome.Genes(nGene) = (CShort(Math.Round((Rnd() * (mnDiscretization + 1) - 0.5))) - 1)
                Else
                    oChromosome.Genes(nGene) = (CShort(Math.Round((Rnd() * mnDiscretization - 0.5))))
                End If

            Case enuGeneType.enuSymbol
                If bDontCare Then
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * (mlistSymbols.Count + 1) - 0.5)) - 1)
                Else
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * mlistSymbols.Count - 0.5)))
                End If

            Case enuGeneType.enuGroup
                If bDontCare Then
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * (mlistGroups.Count + 1) - 0.5)) - 1)
                Else
                    oChromosome.Genes(nGene) = (CShort(Math.Round(Rnd() * mlistGroups.Count - 0.5)))
                End If
        End Select

        ' Thins active genes: a gene keeps its value only when Rnd() is at most 5/nTotGenes. With
        ' 50 genes that happens about 10% of the time; with 5 or fewer genes the ratio is at least
        ' 1, so the value is never cleared.
        If bDontCare And Rnd() > (5 / nTotGenes) Then oChromosome.Genes(nGene) = -1
    End Sub

    ''' <summary>
    ''' Resizes the long or short type table to nNumgenes entries while keeping existing entries,
    ''' then sets entry n, so callers can fill the table one gene at a time. n must be below
    ''' nNumgenes.
    ''' </summary>
    Public Sub SetGeneType(ByVal n As Integer, ByVal nGeneType As enuGeneType, ByVal nNumgenes As Integer, ByVal bLong As Boolean)
        Dim sNativeErrInfo As String = String.Empty
        Try

            If bLong Then
                ReDim Preserve manTypeLong(nNumgenes - 1)
                Me.manTypeLong(n) = nGeneType
            Else
                ReDim Preserve manTypeShort(nNumgenes - 1)
                Me.manTypeShort(n) = nGeneType
            End If

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            ' Exceptions get here only when FilterNativeException accepts them; it also fills
            ' sNativeErrInfo for the log.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeErrInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Remove duplicates and redundant rules, introduce new chromosomes
    ''' </summary>
    ''' <param name="bLong"></param>
    ''' <remarks></remarks>
    Public Sub Evolve(ByVal bLong As Boolean, ByVal nGenes As Integer, ByVal abRequired() As Boolean, ByVal anFrequencyDomain() As Integer, ByVal nIteration As Integer, ByVal anNumRules() As Integer, ByVal nNumRulesLastResetIter As Integer)
        Dim sNativeErrInfo As String = String.Empty
        Try

            ' Maps each exact fitness value to the survivor indexes already kept with that
            ' fitness.
            Dim slistFitness As New SortedList(Of Double, List(Of Integer))
            Dim aslistSorted, slistSorted As SortedList(Of String, String)

            Dim ni, ni2, nCrosspointer, nCrosspointer2, nParentSplicePoint As Integer
            Dim nMutationPos As Short

            ' Initialize the sorted lists
            slistSorted = New SortedList(Of String, String)

            ' Restarts the survivors when the rule count has grown too slowly. Example with
            ' mnEvolve_KickSurvivorsNumIterations=10 at iteration 20: anNumRules(19)=12 and
            ' anNumRules(10)=10 give a growth of 2, so with a minimum of 5 every survivor is
            ' replaced. anNumRules must be indexable up to nIteration-1.
            Dim bDeduplicate As Boolean = nIteration > mnEvolve_KickSurvivorsNumIterations AndAlso
                    nIteration Mod mnEvolve_KickSurvivorsNumIterations = 0 AndAlso
                    anNumRules(nIteration - 1) > 0 AndAlso
                    matPopulation(mnNoOfRules - 1).ConstraintsOK AndAlso
                    anNumRules(nIteration - 1) - anNumRules(nIteration - mnEvolve_KickSurvivorsNumIterations) < mnEvolve_KickSurvivorsMinRules

            If bDeduplicate Then
                For ni = 0 To mnNoOfRules - 1
                    matPopulation(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                Next

            Else

                ' Keeps at most five survivors per fitness value. A sixth or later one is replaced
                ' and not recorded, so any further survivor with that fitness is replaced too.
                For ni = 0 To mnNoOfRules - 1
                    If Not slistFitness.ContainsKey(matPopulation(ni).Fitness) Then slistFitness.Add(matPopulation(ni).Fitness, New List(Of Integer))
                    If slistFitness(matPopulation(ni).Fitness).Count >= 5 Then
                        'Kick the duplicate out of the population
                        matPopulation(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                    Else
                        slistFitness(matPopulation(ni).Fitness).Add(ni)
                    End If
                Next
            End If

            ' Offspring are new chromosomes sized to nGenes, so no gene array is shared with the
            ' parents.
            Dim matOffspring(mnPopulationSize - 1) As CChromosome
            For ni = 0 To mnPopulationSize - 1
                matOffspring(ni) = New CChromosome(bLong)
                ReDim matOffspring(ni).Genes(nGenes - 1)
            Next

            'Do crossover on the population until we have population size offspring
            Dim nLen As Integer

            ' Pair distance nLen is random between 2 and about half the population; parent i is
            ' paired with parent i+nLen.
            nLen = CInt(Rnd() * mnPopulationSize / 2)
            If nLen < 2 Then nLen = 2

            ' Blocks of nLen pairs start every 2*nLen slots. With a population of 10 and nLen=3
            ' the pairs are (0,3), (1,4), (2,5), then (6,9), (7,0), (8,1), so the mod wrap can
            ' overwrite offspring written earlier.
            For nParentSplicePoint = 0 To mnPopulationSize - 1 Step nLen * 2
                For ni = 0 To nLen - 1
                    If nParentSplicePoint + ni >= mnPopulationSize Then Exit For

                    ' Cut point in 0..nGenes-1; genes before it come from the first parent and the
                    ' rest from the second.
                    nMutationPos = CShort(Rnd() * (nGenes - 1) + 0.5)
                    nCrosspointer = nParentSplicePoint + ni
                    ' The mod keeps the partner index inside the parent range when a block runs
                    ' past the end.
                    nCrosspointer2 = (nParentSplicePoint + ni + nLen) Mod mnPopulationSize

                    ' With probability mfEvolve_RuleCrossoverPercent, and only when more than one
                    ' good rule exists past index nNumRulesLastResetIter, the partner is a good
                    ' rule at an index from nNumRulesLastResetIter to matGoodRules.Count-1. Both
                    ' children then mix the current parent with that rule, and the population
                    ' member at nCrosspointer2 is not read.
                    If Rnd() < mfEvolve_RuleCrossoverPercent AndAlso matGoodRules.Count - nNumRulesLastResetIter > 1 Then
                        'Random number on the good rules (>1)
                        Dim nGoodRules As Integer = CInt(Rnd() * (matGoodRules.Count - nNumRulesLastResetIter - 1) + 0.5) + nNumRulesLastResetIter

                        For ni2 = 0 To nGenes - 1
                            If ni2 < nMutationPos Then
                                matOffspring(nCrosspointer).Genes(ni2) = matPopulation(nCrosspointer).Genes(ni2)       'use the top row to crossover
                                matOffspring(nCrosspointer2).Genes(ni2) = matGoodRules(nGoodRules).Genes(ni2)       'use the top row to crossover
                            Else
                                matOffspring(nCrosspointer).Genes(ni2) = matGoodRules(nGoodRules).Genes(ni2)       'use the top row to crossover
                                matOffspring(nCrosspointer2).Genes(ni2) = matPopulation(nCrosspointer).Genes(ni2)       'use the top row to crossover
                            End If
                        Next ni2
                    Else

                        ' Ordinary single-point crossover: the two children receive complementary
                        ' halves of the two population parents.
                        For ni2 = 0 To nGenes - 1
                            If ni2 < nMutationPos Then
                                matOffspring(nCrosspointer).Genes(ni2) = matPopulation(nCrosspointer).Genes(ni2)       'use the top row to crossover
                                matOffspring(nCrosspointer2).Genes(ni2) = matPopulation(nCrosspointer2).Genes(ni2)       'use the top row to crossover
                            Else
                                matOffspring(nCrosspointer).Genes(ni2) = matPopulation(nCrosspointer2).Genes(ni2)       'use the top row to crossover
                                matOffspring(nCrosspointer2).Genes(ni2) = matPopulation(nCrosspointer).Genes(ni2)       'use the top row to crossover
                            End If
                        Next ni2
                    End If
                Next ni
            Next nParentSplicePoint

            'Do mutation on the entire population
            For ni = 0 To mnPopulationSize - 1
                ' Each offspring mutates with probability mnMutationRate/100.
                If mnMutationRate > Rnd() * 100 Then
                    ' Rnd()*nGenes-0.5 rounds to a gene index 0..nGenes-1, which also selects that
                    ' gene's required flag.
                    nMutationPos = CShort(Rnd() * nGenes - 0.5)
                    RandomizeGene(matOffspring(ni), nMutationPos, bLong, nGenes, abRequired(nMutationPos))
                End If

                matOffspring(ni).Reset()

                ' Reset comes before this check so NumActiveGenes reflects the new genes; a
                ' chromosome with no active gene is redrawn until it has one.
                Do While matOffspring(ni).NumActiveGenes = 0 'never make a row that is 0 filled
                    nMutationPos = CShort(Rnd() * nGenes - 0.5)
                    matOffspring(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                Loop
            Next ni

            ' Offspring fill matPopulation from index mnNoOfRules, so the array must hold
            ' mnNoOfRules+mnPopulationSize entries.
            matOffspring.CopyTo(matPopulation, mnNoOfRules)
            Dim sKey As String
            ' Seeds the key set with every good rule's GenesID; SortedList.Add throws on a
            ' repeated key, so these IDs must be distinct.
            For ni = 0 To matGoodRules.Length - 1
                sKey = matGoodRules(ni).GenesID
                slistSorted.Add(sKey, sKey)
            Next

            Dim bContinue As Boolean
            Dim nNumIterations As Integer
            ' Repeats the scan while any chromosome was replaced, for at most 10 passes, so a
            ' replacement drawn in the final pass is not checked again.
            Do
                bContinue = False
                ' Each pass starts from the good-rule keys alone, so keys collected in one pass do
                ' not carry into the next.
                aslistSorted = New SortedList(Of String, String)(slistSorted)
                For ni = 0 To mnPopulationSize + mnNoOfRules - 1

                    ' Survivors and offspring are scanned together; a chromosome whose key matches
                    ' a good rule or an earlier kept member is replaced.
                    sKey = matPopulation(ni).GenesID

                    'See if it's already in the list
                    If aslistSorted.ContainsKey(sKey) Then
                        'We got a duplicate, skip it.
                        matPopulation(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                        bContinue = True
                    ElseIf matPopulation(ni).ConstraintsOK Then
                        'We got a good rule, Add it to the sorted list
                        aslistSorted.Add(sKey, sKey)
                        ' A chromosome that already meets the constraints has its key recorded, so
                        ' later copies are replaced as duplicates, and is then itself replaced by
                        ' a random chromosome.
                        matPopulation(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                        bContinue = True
                    Else
                        ' Check for wasted space and rules that occur too rarely -- This will just create mutated variants of rules in the population
                        'Another method is to compress the genes to remove these situations -- Read up on compression and Huffman storage
                        CheckFrequencyDomain(matPopulation(ni), nGenes, anFrequencyDomain)
                        'If it's all dont cares, set it randomly
                        ' If it gets too many genes set, enable "Truncate Long Rules" to limit the max number of // can also put a restraint on the algo
                        If matPopulation(ni).NumActiveGenes = 0 OrElse
                            (mbDontCare AndAlso matPopulation(ni).NumActiveGenes < mnConstraintMinNumActiveGenes) OrElse
                            (mbDontCare AndAlso mbConstraintMaxGenesEnabled AndAlso matPopulation(ni).NumActiveGenes > mnConstraintMaxNumActiveGenes) Then
                            ' Rules with no active genes are redrawn. In don't-care mode, rules
                            ' with fewer than the minimum active genes, or more than the maximum
                            ' when that limit is enabled, are redrawn as well.
                            matPopulation(ni) = CreateRandomChromosome(nGenes, bLong, abRequired, anFrequencyDomain)
                            bContinue = True
                        Else
                            'We got a good rule, Add it to the temp list
                            aslistSorted.Add(sKey, sKey)
                        End If
                    End If
                Next ni
                ' Counts passes for the cap of 10.
                nNumIterations += 1
            Loop While bContinue AndAlso nNumIterations < 10

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf & "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeErrInfo, True)
        End Try
    End Sub

    ''' <summary>
    ''' Walks every chromosome in matPopulation and counts its genes that are not -1.
    ''' </summary>
    Private Sub DumpNILLChromosomes(ByVal sName As String, ByVal bAll As Boolean)
        Dim ni As Integer
        Dim ngene As Integer
        Dim nCount As Integer

        ' matPopulation.Count covers survivors and offspring alike.
        For ni = 0 To matPopulation.Count - 1
            'Count the genes
            nCount = 0
            For ngene = 0 To matPopulation(ni).Genes.Count - 1
                If Not matPopulation(ni).Genes(ngene) = -1 Then nCount += 1
            Next

            If nCount = 0 Or bAll Then
            End If
        Next
    End Sub

    ''' <summary>
    ''' Tallies, for each gene, how many survivors have it set (value 0 or more).
    ''' </summary>
    Private Sub DumpDiversity()
        Dim ni As Integer
        Dim nj As Integer
        Dim anGenes() As Integer

        'Count the genes
        ReDim anGenes(mnNumGenes - 1)
        For ni = 0 To mnNoOfRules - 1
            For nj = 0 To mnNumGenes - 1
                If matPopulation(ni).Genes(nj) >= 0 Then anGenes(nj) += 1
            Next
        Next

        For ni = 0 To mnNumGenes - 1
            ' The threshold is 20% of the survivors; with 50 rules a gene counts when more than 10
            ' of them set it.
            If anGenes(ni) > mnNoOfRules * 0.2 Then
            End If
        Next
    End Sub

    ''' <summary>
    ''' Single-gene form: nGene above 0 becomes a one-element gene list, and 0 or below means no
    ''' gene filter. It forwards with no required-gene clause and returns 0 when the call throws.
    ''' </summary>
    Public Function CalculateStats( _
        ByVal atGenes() As TypeInput, _
        ByVal bLong As Boolean, ByVal dDate As Date, _
        ByVal sAccuracyClause As String, _
        ByVal nGene As Integer, bRemaining As Boolean, _
        ByRef fAvgHits As Single, ByRef fAvgFitness As Single, _
        ByRef fAvgStDev As Single, ByRef fAvgPPT As Single, _
        ByRef fAvgHitRate As Single, ByRef fAvgAPR As Single, _
        ByRef fAvgSNR As Single, ByRef fAvgWildersRisk As Single, ByRef fAvgExcursion As Single, ByRef fAvgBarsInTrade As Single, ByRef fAvgUniqueness As Single) _
    As Integer

        Dim sNativeErrInfo As String = String.Empty
        Dim nCounter As Integer
        Try
            Dim anGeneList() As Integer = Nothing
            If nGene > 0 Then
                ReDim anGeneList(0)
                anGeneList(0) = nGene
            End If

            nCounter = CalculateStats(atGenes, bLong, dDate, sAccuracyClause,
                                      anGeneList, False, 0, bRemaining,
                                      fAvgHits, fAvgFitness,
                                      fAvgStDev, fAvgPPT, fAvgHitRate, fAvgAPR, fAvgSNR, fAvgWildersRisk, fAvgExcursion, fAvgBarsInTrade, fAvgUniqueness)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf & "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeErrInfo, False)
        End Try
        Return nCounter
    End Function

    ''' <summary>
    ''' Sums the Hits and stats columns over the matching rule rows, then divides by a rule count
    ''' from CountRules. The return value is that count, and it is 0 on a logged exception.
    ''' </summary>
    Public Function CalculateStats( _
            ByVal atGenes() As TypeInput, _
            ByVal bLong As Boolean, ByVal dDate As Date, _
            ByVal sAccuracyClause As String, _
            ByVal anGeneList() As Integer, ByVal bRequired As Boolean, _
            ByVal nRequiredGene As Integer, bRemaining As Boolean, _
            ByRef fAvgHits As Single, ByRef fAvgFitness As Single, _
            ByRef fAvgStDev As Single, ByRef fAvgPPT As Single, _
            ByRef fAvgHitRate As Single, ByRef fAvgAPR As Single, _
            ByRef fAvgSNR As Single, ByRef fAvgWildersRisk As Single, ByRef fAvgExcursion As Single, ByRef fAvgBarsInTrade As Single, ByRef fAvgUniqueness As Single) _
        As Integer
        Dim odb As CADOConnection
        Dim rsRules As dao.Recordset
        Dim dbRules As dao.Database
        Dim nCounter As Integer
        Dim nTotal As Integer
        Dim bDate As Boolean
        Dim sTable As String
        Dim sSQL As String
        Dim sNativeErrInfo As String = String.Empty
        Try

            ' The ADO connection is used only to test for tables and fields; the rows themselves
            ' are read through DAO below.
            odb = New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" + msPath)

            ' Outputs start at zero, so they stay zero when the rules table does not exist.
            fAvgHits = 0
            fAvgFitness = 0
            fAvgStDev = 0
            fAvgPPT = 0
            fAvgHitRate = 0
            fAvgAPR = 0
            fAvgSNR = 0
            fAvgWildersRisk = 0
            fAvgExcursion = 0
            fAvgBarsInTrade = 0
            fAvgUniqueness = 0

            ' get the total number of rules in the table
            sTable = MODDBUtils.SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
            ' The table name is msName after SQLFixup plus the long or short suffix; overflow
            ' tables append 2, 3 and so on.
            odb.Open()
            If odb.TableExists(sTable) Then

                ' With dynamic mining or more inputs than MAX_GENES_PER_TABLE, and exactly one
                ' gene requested, the query joins only the table holding that gene's column
                ' instead of every table.
                If (Me.mbDynamic OrElse atGenes.Length > MAX_GENES_PER_TABLE) AndAlso anGeneList IsNot Nothing AndAlso anGeneList.Length = 1 Then
                    ' look for the correct rules table.
                    Dim sGene As String = "Gene" & modMiningUtils.GetInputIndex(atGenes, anGeneList(0), bLong)
                    Dim bFoundColumn As Boolean = odb.FieldExists(sTable, sGene)
                    If bFoundColumn Then
                        ' The column we are looking for is automatically flagged as required, so look in this table
                        sSQL = "SELECT * FROM [" & sTable & "]"
                    Else
                        ' Probes tables 2, 3 and onward until one has the gene column or the next
                        ' numbered table is missing.
                        Dim i As Integer = 1
                        Do While Not bFoundColumn
                            i += 1
                            If Not odb.TableExists(sTable & i.ToString) Then Exit Do
                            bFoundColumn = odb.FieldExists(sTable & i.ToString, sGene)
                        Loop
                        ' Stats columns come from the base table, while the gene columns come from
                        ' the numbered table joined on ID.
                        sSQL = "SELECT [" & sTable & "].ID,"

                        If mbDynamic Then sSQL &= " [" & sTable & "].Date, "

                        sSQL &= "Fitness, Hits, StDeviation, Profit, APR, SNR, WildersRisk, HitRate, AvgBarsInTrade, Excursion, Uniqueness, [" & sTable & i.ToString & "].* "
                        sSQL &= "FROM (" & "[" & sTable & "] " & "LEFT JOIN [" & sTable & i.ToString & "] ON [" & sTable & "].[ID] = [" & sTable & i.ToString & "].[ID]"

                        ' In dynamic mode rows also have to match on Date, because ID alone does
                        ' not pair them across tables.
                        If mbDynamic Then sSQL &= " AND " & "[" & sTable & "].[Date] = [" & sTable & i.ToString & "].[Date]"

                        sSQL &= ") "
                    End If
                    Dim sWhere As String = ""

                    If mbDynamic Then
                        ' Restricts rows to the single day of dDate, from midnight up to but not
                        ' including the next midnight; bDate records that a WHERE clause now
                        ' exists.
                        sWhere &= " WHERE " & "[" & sTable & "].[Date] >= #" & DateFormatToUS(dDate.Date) & "# AND " & "[" & sTable & "].[Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "# "
                        bDate = True
                    End If
                    sSQL &= sWhere
                Else
                    sSQL = "SELECT * " & SelectRulesTables(atGenes, bLong, dDate, sAccuracyClause, odb, bDate)
                End If

                ' note when there are a large # of tables this is sufficient speed -- Microsoft COMPACTS when the tables are  created -- gets 10X faster
                dbRules = modUtility.goDBEngine().OpenDatabase(msPath, False, False)

                ' bDate decides whether the gene filter opens with WHERE or joins the existing
                ' clause with AND.
                Dim sWhereGene As String = "" ' this is building up where genelist(0) = 0 AND genelist(1) = 1...
                If anGeneList IsNot Nothing Then
                    Dim idx As Integer
                    For idx = 0 To anGeneList.Length - 1
                        If (sWhereGene.Length = 0) Then
                            sWhereGene = If(bDate, " AND (", " WHERE (")
                        End If
                        ' With bRemaining, every listed gene must be -1 (AND); otherwise at least
                        ' one listed gene must not be -1 (OR). For two genes the filter becomes
                        ' "(GeneA <> -1 OR GeneB <> -1)".
                        sWhereGene &= "Gene" & GetInputIndex(atGenes, anGeneList(idx), bLong) & If(bRemaining, " = - 1 AND ", " <> -1 OR ")
                    Next idx
                    ' Cutting 4 characters removes " OR " completely, and for " AND " it leaves
                    ' one harmless trailing space before the closing parenthesis.
                    If sWhereGene.EndsWith(" AND ") OrElse sWhereGene.EndsWith(" OR ") Then
                        sWhereGene = sWhereGene.Substring(0, sWhereGene.Length - 4) ' trim the last ANd/OR off.
                        sWhereGene &= ")"
                        ' The required gene must be set when bRemaining is true and must be -1
                        ' otherwise.
                        If bRequired Then
                            sWhereGene &= " AND " & "Gene" & GetInputIndex(atGenes, nRequiredGene, bLong) & If(bRemaining, " <> -1", " = -1")
                        End If
                        sSQL &= sWhereGene
                    End If
                End If


                ' A dynaset over the built SQL; each row adds its Hits to nCounter and its stats
                ' to the running sums.
                rsRules = dbRules.OpenRecordset(sSQL, dao.RecordsetTypeEnum.dbOpenDynaset)
                Do Until rsRules.EOF
                    nCounter += CType(rsRules.Fields("Hits").Value, Integer)

                    ' get the average for the stats
                    fAvgFitness += CType(rsRules.Fields("Fitness").Value, Single)
                    fAvgStDev += CType(rsRules.Fields("StDeviation").Value, Single)
                    fAvgPPT += CType(rsRules.Fields("Profit").Value, Single)
                    fAvgHitRate += CType(rsRules.Fields("HitRate").Value, Single)
                    fAvgAPR += CType(rsRules.Fields("APR").Value, Single)
                    fAvgSNR += CType(rsRules.Fields("SNR").Value, Single)
                    fAvgWildersRisk += CType(rsRules.Fields("WildersRisk").Value, Single)
                    fAvgExcursion += CType(rsRules.Fields("Excursion").Value, Single)
                    fAvgBarsInTrade += CType(rsRules.Fields("AvgBarsInTrade").Value, Single)
                    fAvgUniqueness += CType(rsRules.Fields("Uniqueness").Value, Single)

                    rsRules.MoveNext()
                Loop
                rsRules.Close()
                rsRules = Nothing
                dbRules.Close()
                dbRules = Nothing
            End If

            odb.Close()
            odb.Dispose()
            odb = Nothing

            ' The divisor comes from CountRules, not from the rows read. Without bRemaining it is
            ' the full count minus the count for the gene list; for example 200-150 gives 50, and
            ' 400 hits then average to 8.
            nTotal = If(bRemaining, CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList),
                      CountRules(atGenes, bLong, dDate, sAccuracyClause, 0) - CountRules(atGenes, bLong, dDate, sAccuracyClause, anGeneList))

            ' When nTotal is 0 the outputs keep their unscaled sums.
            If nTotal > 0 Then

                ' get the average for the stats
                fAvgHits = nCounter / nTotal
                fAvgFitness /= nTotal
                fAvgStDev /= nTotal
                fAvgPPT /= nTotal
                fAvgHitRate /= nTotal
                fAvgAPR /= nTotal
                fAvgSNR /= nTotal
                fAvgWildersRisk /= nTotal
                fAvgExcursion /= nTotal
                fAvgBarsInTrade /= nTotal
                fAvgUniqueness /= nTotal
            End If

            Return nTotal

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf & "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeErrInfo, False)
        Finally
            ' Covers the exception path; on the normal path these objects were already closed and
            ' set to Nothing.
            If rsRules IsNot Nothing Then rsRules.Close()
            If dbRules IsNot Nothing Then dbRules.Close()
            If odb IsNot Nothing Then odb.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Builds the FROM and WHERE text for a query over the base rules table left-joined to every
    ''' numbered overflow table. bWhere reports whether a WHERE clause was started, so the caller
    ''' knows whether to continue with AND.
    ''' </summary>
    Private Function SelectRulesTables( _
        ByVal atGenes() As TypeInput, _
        ByVal bLong As Boolean, ByVal dDate As Date, _
        ByVal sAccuracyClause As String, ByVal oConn As CADOConnection, ByRef bWhere As Boolean) As String

        Dim sSQL As String
        Dim i As Integer
        Dim sFromClause As String
        Dim sFromJoin As String
        Dim sSelect As String

        ' this logic will get the number of tables to join (using a left join)
        sSQL = MODDBUtils.SQLFixup(msName) & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)

        ' Overflow tables are numbered from 2; the base table itself has no number.
        i = 2
        sFromClause = ""
        sFromJoin = ""
        bWhere = False
        ' Jet needs nested parentheses for chained joins. With tables 2 and 3 this yields "(([T]
        ' LEFT JOIN [T2] ON ...) LEFT JOIN [T3] ON ...)", with one "(" prepended per table.
        Do While oConn.TableExists(sSQL & i.ToString)
            ' this allows the rules tables to stack the joins -- Left Join tbl2 on tbl 1 Left JOIN tbl3 on tbl1 (as the number of tables cane be determind in advance)
            sFromClause &= "("
            ' when mined this way there is only 1 where clause per rules table (master rules table plus the stacking of rules tables)
            sFromJoin &= "LEFT JOIN [" & sSQL & i.ToString & "] ON [" & sSQL & "].[ID] = [" & sSQL & i.ToString & "].[ID]"
            If Me.mbDynamic Then sFromJoin &= " AND [" & sSQL & "].[Date] = [" & sSQL & i.ToString & "].[Date]"
            sFromJoin &= ") "
            i += 1
        Loop

        sSelect = " FROM " & sFromClause & "[" & sSQL & "] " & sFromJoin

        ' build the WHERE clause for the SELECT query
        If Me.mbDynamic Then
            ' Same single-day date window that CalculateStats uses for the one-gene query.
            sSelect &= " WHERE " & "[" & sSQL & "].[Date] >= #" & DateFormatToUS(dDate.Date) & "# AND " & "[" & sSQL & "].[Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "# "
            bWhere = True
        End If

        ' add the where clause for the accuracy levels requested
        If sAccuracyClause.Length > 0 Then
            ' sAccuracyClause is inserted as raw SQL text, and an empty string adds nothing.
            sSelect &= If(bWhere, " AND ", " WHERE ") & sAccuracyClause
            bWhere = True
        End If

        ' if we are static mining, make FORCE the visual basic rule to allow calculate stats to tie back to VB code.
        If Not Me.mbDynamic AndAlso atGenes.Length <= MAX_GENES_PER_TABLE AndAlso atGenes IsNot Nothing Then
            For i = 1 To atGenes.Length - 1
                ' In static mining within a single table, inputs from index 1 upward that are
                ' disabled for this side, and whose signal is not only for the opposite side, must
                ' be -1 in every selected rule.
                If If(bLong, (atGenes(i).bDisabledLong AndAlso atGenes(i).nSignal <> enuAISignalType.enuShort), (atGenes(i).bDisabledShort AndAlso atGenes(i).nSignal <> enuAISignalType.enuLong)) Then
                    sSelect &= If(bWhere, " AND ", " WHERE ") & "Gene" & GetInputIndex(atGenes, i, bLong) & " = -1"
                    bWhere = True
                End If
            Next i
        End If

        ' Returns only the FROM/WHERE part; the caller adds its own SELECT list in front.
        Return sSelect
    End Function

    ''' <summary>
    ''' Single-gene wrapper for the list overload, following the same rule as CalculateStats: nGene
    ''' 0 or below passes no list. It returns 0 when the call throws.
    ''' </summary>
    Public Function CountRules( _
        ByVal atGenes() As TypeInput, _
        ByVal bLong As Boolean, ByVal dDate As Date, _
        ByVal sAccuracyClause As String, ByVal nGene As Integer) As Integer

        Dim sNativeErrInfo As String = String.Empty
        Dim nCounter As Integer
        Try
            Dim anGeneList() As Integer = Nothing
            If nGene > 0 Then
                ReDim anGeneList(0)
                anGeneList(0) = nGene
            End If

            nCounter = CountRules(atGenes, bLong, dDate, sAccuracyClause,
                                  anGeneList)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeErrInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace + vbCrLf + vbCrLf & "NATIVE EXCEPTION INFO/STACK:" + vbCrLf + sNativeErrInfo, False)
        End Try
        Return nCounter
    End Function

End Class
