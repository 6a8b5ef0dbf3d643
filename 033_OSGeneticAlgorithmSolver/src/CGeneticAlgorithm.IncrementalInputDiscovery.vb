' Prunes the genetic algorithm's inputs and brings the stored rules back in line afterwards, for
' either the long side or the short side as chosen by bLong. MarkInputsToDelete drops each gene's
' rules in turn and, when the hit count does not change, sets that gene's StDev column to -1.
' DetermineInputsToReplace then picks up those flagged genes along with unused or weak ones.
' DeleteRules collects the IDs of rules that use given inputs into the GeneEditing list in the ini
' store, which ModifiedRulesExist tests and RecheckConstraints re-scores, saves and clears. All
' methods share msPath, which is both the Jet database and the ini location; msName, which
' prefixes every table; and the matGoodRules array.
#Region "Imports"

Imports OSUtility
Imports EldeLin
Imports System.Math
Imports System.Data.OleDb
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports OSVBA
Imports System.Globalization 'BTNET_Bug#2731

#End Region 'Imports

#Region "CGeneticAlgorithm"

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable


#Region "Variables"

#Region "Constant"

#End Region 'Constant


#Region "Private"


    '*************************************************
    '*  Commonly Used/Changed Genetic Properties
    '*************************************************

    'Grid variables

    'File and name

    'Best rules

#End Region 'Private


#Region "Public"

#End Region 'Public


#End Region 'Variables


#Region " Methods "

#Region "Incremental Input-Discovery"

    ''' <summary>
    ''' Returns the inputs to drop for one side, keyed and valued by the consecutive input number
    ''' from GetGeneMapping, not by the table's Number column. Every unused or StDev-flagged gene is
    ''' always included, even past nNumDelete. Rarely used genes only fill the space left below
    ''' nNumDelete. There is no Try block here, so database or lookup errors reach the caller.
    ''' </summary>
    Private Function DetermineInputsToReplace( _
                                              ByVal bLong As Boolean, _
                                              ByVal nNumDelete As Integer _
                                              ) As SortedList(Of Integer, Integer)

        ' Filled by DetermineInputsWhichDontCompile before either query runs, so whatever it holds
        ' afterwards counts against the nNumDelete limit below.
        Dim oColDeleted As New SortedList(Of Integer, Integer)
        Dim sSQL As String
        Dim nInputNum As Integer = 1

        ' Opens the Access database at msPath through the Jet OLE DB provider in shared mode. The
        ' same connection string is repeated in each method that opens its own connection.
        Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            oConn.Open()

            ' The map skips genes of the opposite side. The Signal filters in both queries below
            ' must agree with that skip rule, because the SortedList indexer throws when a Number
            ' is missing from the map.
            Dim colInputMap As SortedList(Of Integer, Integer) = GetGeneMapping(oConn, bLong)

            ' The program name (file name without extension) and the script name built from it and
            ' msName identify the compiled script whose non-compiling inputs are looked up.
            Dim sPRD_Name As String = System.IO.Path.GetFileNameWithoutExtension(msPath)
            Dim sGA_Name As String = CIDE.ScriptNameFix(sPRD_Name & "_" & msName & "_")
            CInputTracking.DetermineInputsWhichDontCompile(sPRD_Name, sGA_Name, colInputMap, oColDeleted)

            '*** Find UNUSED inputs to DELETE ***
            sSQL = "SELECT * FROM [" & SQLFixup(msName & GENES_TABLE) & _
                   "] WHERE ([Signal]=" & If(bLong, 1, 2) & " OR [Signal]=" & 0 & ")" & _
                   " AND " & If(bLong, "IterationsLong", "IterationsShort") & ">0" & _
                   " AND (" & If(bLong, "UsedLong=0 OR StDevLong=-1", "UsedShort=0 OR StDevShort=-1") & ")" & _
                   " AND " & If(bLong, "PreserveGeneLong", "PreserveGeneShort") & "=0" & _
                   " ORDER BY Number"
            ' The query selects genes for this side, or for both sides (Signal 0), that have been
            ' iterated at least once. Each one either was never used or had StDev set to -1 by
            ' MarkInputsToDelete, and is not preserved. All matches are added with no limit, and
            ' repeats are skipped because SortedList.Add throws on a duplicate key.
            Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                While oRS.Read()

                    '*** Map the input number ***
                    nInputNum = colInputMap(oRS("Number"))

                    '*** Check if this input has already been marked for deletion ***
                    If Not oColDeleted.ContainsKey(nInputNum) Then
                        oColDeleted.Add(nInputNum, nInputNum)
                    End If
                End While
            End Using

            '*** Find rarely used inputs to DELETE (if needed) ***
            If nNumDelete > 0 Then

                ' The query ranks the used, unpreserved genes from weakest to strongest. When
                ' mbAutoInputs_DeleteByUsedStatistic is set, genes are ranked first by usage ratio
                ' (Used/Iterations), then by ascending DeltaFitness, then by Number as the tie
                ' break. The Iterations>0 filter keeps the ratio's divisor non-zero.
                sSQL = "SELECT TOP " & nNumDelete & " * FROM [" & SQLFixup(msName & GENES_TABLE) & _
                       "] WHERE ([Signal]=" & If(bLong, 1, 2) & " OR [Signal]=" & 0 & ")" & _
                       " AND " & If(bLong, "IterationsLong", "IterationsShort") & ">0" & _
                       " AND " & If(bLong, "UsedLong", "UsedShort") & ">0 AND " & _
                       If(bLong, "PreserveGeneLong", "PreserveGeneShort") & "=0" & _
                       " ORDER BY " & _
                       If(mbAutoInputs_DeleteByUsedStatistic, If(bLong, "UsedLong/IterationsLong", "UsedShort/IterationsShort") & " ASC, ", "") & _
                       If(bLong, "DeltaFitnessLong", "DeltaFitnessShort") & " ASC, Number"

                Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                    ' The count includes genes already taken. For example, with nNumDelete=5 and
                    ' three unused genes already listed, at most two rarely used ones are added.
                    ' With five or more already listed, nothing is read.
                    While oRS.Read AndAlso oColDeleted.Count < nNumDelete

                        '*** Map the input number ***
                        nInputNum = colInputMap(oRS("Number"))

                        '*** Check if this input has already been marked for deletion ***
                        If Not oColDeleted.ContainsKey(nInputNum) Then
                            oColDeleted.Add(nInputNum, nInputNum)
                        End If
                    End While
                End Using

            End If

            oConn.Close()

        End Using

        ' An empty list means no input needs replacing. Keys come back in ascending input-number
        ' order.
        Return oColDeleted

    End Function


    'Way faster than calling the GA Methods for saving the gene statistics
    Public Sub MarkInputsToDelete( _
                                    ByVal bLong As Boolean, _
                                    ByVal oDataSet As CGADataSet, _
                                    ByVal colGenes As Collection, _
                                    ByVal dStartDate As DateTime, _
                                    ByVal dEndDate As DateTime _
                                )

        ' The When filter fills this with native exception details before the catch block logs it.
        Dim sCustomErrMsg As String = String.Empty

        Try

#Region "Variables"

            Dim colRules As List(Of CChromosome)
            Dim oColDeleted As New SortedList(Of Integer, Integer)
            Dim colInputMap As SortedList(Of Integer, Integer)
            Dim colDeletedRules As List(Of CChromosome)
            Dim aoResultsByGene() As CChromosome
            Dim oBestRule As CChromosome
            Dim nNumInputs As Integer
            Dim nResult As Integer

#End Region 'Variables

            ' With no good rules there is no baseline to compare against, so no gene statistic is
            ' touched.
            If matGoodRules Is Nothing OrElse matGoodRules.Count = 0 Then
                'No rules to check
                Exit Sub
            End If

            ' Genes are numbered 1 to nNumInputs in the loop below, which lines up with the
            ' consecutive numbering from GetGeneMapping.
            nNumInputs = CountInputs(colGenes, True)

#Region "Get Gene Mapping"

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                ' Translates table Numbers to input numbers, so the update pass below can find
                ' each flagged input's row.
                colInputMap = GetGeneMapping(oConn, bLong)
                oConn.Close()

            End Using

#End Region 'Get Gene Mapping

#Region "Find Unused Inputs"

            '*** Make a local copy of the rules ***
            colRules = New List(Of CChromosome)(matGoodRules)

            '*** Baseline ***
            oBestRule = EvaluateGARules(colRules, oDataSet, bLong, nNumInputs, dStartDate, dEndDate)

            '*** Create a array of results for each gene deleted ***
            ReDim aoResultsByGene(nNumInputs)

            '*** Delete each gene and check result ***
            For nGene As Integer = 1 To nNumInputs

                '*** Delete the rules of this gene if needed ***
                colDeletedRules = FilterRulesByGene(colRules, nGene - 1)

                '*** Measure the result ***
                aoResultsByGene(nGene) = EvaluateGARules(colDeletedRules, oDataSet, bLong, nNumInputs, dStartDate, dEndDate)

                '*** Was there no improvement? ***
                If aoResultsByGene(nGene).Hits = oBestRule.Hits Then
                    ' The removal is greedy. The reduced rule set and its result become the new
                    ' baseline, so gene 2 is tested on rules already stripped of gene 1 when gene
                    ' 1 made no difference. Only an exact match in Hits counts; any rise or fall
                    ' keeps the gene.
                    oColDeleted.Add(nGene, nGene)
                    colRules = colDeletedRules
                    oBestRule = aoResultsByGene(nGene)
                End If

            Next

            '*** Delete unused inputs ***
            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()
                ' Walks table Numbers and checks each one's mapped input number. For example, with
                ' a map of {1→1, 4→2, 7→3} and input 2 flagged, row Number 4 is updated.
                For Each nGene As Integer In colInputMap.Keys
                    If oColDeleted.ContainsKey(colInputMap(nGene)) Then

                        '*** Delete the gene statistic ***
                        Dim sSQL As String = "UPDATE [" & SQLFixup(msName & GENES_TABLE) & "] SET " & _
                                        If(bLong, "StDevLong", "StDevShort") & "=-1 WHERE [Number]=" & nGene
                        ' A StDev of -1 is the marker that the first query in
                        ' DetermineInputsToReplace treats as unused.
                        nResult = oConn.ExecuteNonQuery(sSQL)

                    End If
                Next
                oConn.Close()
            End Using

#End Region 'Find Unused Inputs

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            ' Only exceptions that the native filter accepts are caught and logged. Any others
            ' propagate to the caller.
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Sub


    ''' <summary>
    ''' Returns a new list holding only the rules that do not use the gene, meaning the rules whose
    ''' slot at the zero-based index nExcludeGene is -1. The source list is not changed. Null or
    ''' empty input gives an empty list.
    ''' </summary>
    Private Shared Function FilterRulesByGene( _
                                               ByVal oSourceRules As List(Of CChromosome), _
                                               ByVal nExcludeGene As Integer _
                                               ) As List(Of CChromosome)

        Dim oResultList As New List(Of CChromosome)

        If oSourceRules Is Nothing OrElse oSourceRules.Count <= 0 Then Return oResultList

        For nRule As Integer = 0 To oSourceRules.Count - 1
            If oSourceRules(nRule).Genes(nExcludeGene) = -1 Then
                oResultList.Add(oSourceRules(nRule))
            End If
        Next

        Return oResultList

    End Function


#Region "Modify Rules"

    ''' <summary>
    ''' Maps each gene table Number to a consecutive input number starting at 1, keeping this side's
    ''' genes and the both-side genes in ascending Number order. For example, Numbers 1 (long), 2
    ''' (short), 4 (both) and 7 (long) give {1→1, 4→2, 7→3} when bLong is true. If an exception is
    ''' caught, the function ends without a Return and the caller receives Nothing.
    ''' </summary>
    Public Function GetGeneMapping( _
                                    ByVal oConn As CADOConnection, _
                                    ByVal bLong As Boolean _
                                  ) As SortedList(Of Integer, Integer)

        Dim sCustomErrMsg As String = String.Empty
        Try
            Dim sSQL As String
            Dim ColInputMap As New SortedList(Of Integer, Integer)
            Dim eSigType As enuAISignalType
            Dim nInputNum As Integer = 1

            '**** Get a Gene mapping from GENE_TABLE number (sparse) to GA source code/numbering (consecutive) ***
            sSQL = "SELECT * FROM [" & SQLFixup(msName & GENES_TABLE) & "] ORDER BY [Number] ASC"
            Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                While oRS.Read

                    ' The Signal column is read as the signal-type enum, which is what the
                    ' opposite-side test below compares against.
                    eSigType = oRS("Signal")

                    '*** Skip opposite genes ***
                    If eSigType = If(bLong, enuAISignalType.enuShort, enuAISignalType.enuLong) Then
                        Continue While
                    End If

                    '*** Group "both" genes with current gene mapping type ***
                    ColInputMap.Add(oRS("Number"), nInputNum)
                    nInputNum += 1
                End While
            End Using

            Return ColInputMap

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Function

    '''<summary>
    '''Deletes rules
    '''</summary>
    Public Sub DeleteRules( _
                            ByVal bLong As Boolean, _
                            ByVal colDeleteInputs As SortedList(Of Integer, Integer) _
                          )

        ' This method does not remove rows. It finds every rule that uses one of the given inputs
        ' and adds that rule's ID to the re-evaluation list that RecheckConstraints later
        ' processes.
        Dim sCustomErrMsg As String = String.Empty

        Try

            Dim oTableRules As DataTable
            Dim aoTableRules() As DataTable = Nothing
            Dim oColRules As New SortedList(Of Integer, Integer)
            Dim sSQL As String

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()

                '*** Load rules ***
                oTableRules = LoadRulesFromDB(bLong, Now, False, aoTableRules)

                ' When no rules table loads, nothing is marked and MarkRuleToBeReevaluated is not
                ' called.
                If Not oTableRules Is Nothing Then

                    'Mark rules to check. Loop Through each input
                    For Each nInput As Integer In colDeleteInputs.Keys

                        '*** Reinitialize SQL ***
                        sSQL = ""

                        ' The input's Gene column is looked for first in the main rules table.
                        ' Only when it is absent there are the overflow tables searched.
                        If oTableRules.Columns.Contains("Gene" & nInput) Then
                            sSQL = "SELECT [ID] FROM [" & SQLFixup(msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)) & _
                                    "] WHERE Gene" & nInput & "<>-1"
                        Else

                            'Loop through each rule table
                            If Not aoTableRules Is Nothing Then
                                For nRuleTable As Integer = 0 To aoTableRules.Count - 1

                                    'Gene exists in this table
                                    If aoTableRules(nRuleTable).Columns.Contains("Gene" & nInput) Then
                                        ' Overflow table i is stored with the suffix 2+i, so index
                                        ' 0 is table "2". This matches the numbering VerifyRuleIDs
                                        ' walks. Only the first overflow table holding the column
                                        ' is queried.
                                        sSQL = "SELECT [ID] FROM [" & _
                                                SQLFixup(msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)) & _
                                                CStr(2 + nRuleTable) & _
                                                "] WHERE Gene" & nInput & _
                                               "<>-1"
                                        Exit For

                                    End If

                                Next nRuleTable
                            End If
                        End If

                        '**************************
                        'Get all rules that are used
                        '**************************
                        If sSQL.Length > 0 Then
                            ' Inputs whose Gene column exists in no table leave the SQL empty and
                            ' are skipped. A rule that uses several of the deleted inputs is kept
                            ' only once.
                            Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
                                While oRS.Read
                                    If Not oColRules.ContainsKey(oRS("ID")) Then _
                                        oColRules.Add(oRS("ID"), oRS("ID"))
                                End While

                            End Using
                        End If
                    Next

                    ' Runs after every input has been scanned, so the stored list is rewritten
                    ' once with all the collected IDs.
                    MarkRuleToBeReevaluated(bLong, oColRules)

                    ' Each loaded table is disposed after use, including each overflow table.
                    oTableRules.Dispose()
                    If Not aoTableRules Is Nothing Then
                        For nTable As Integer = 0 To aoTableRules.Count - 1
                            aoTableRules(nTable).Dispose()
                        Next nTable
                    End If

                End If
                oConn.Close()
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Sub

    ''' <summary>
    ''' Merges the rule IDs already stored under GeneEditing into colRules, then writes the union
    ''' back as an ascending comma list. For example, stored "3,9" plus new {5,9} becomes "3,5,9".
    ''' The caller's colRules is modified in place.
    ''' </summary>
    Public Sub MarkRuleToBeReevaluated(ByVal bLong As Boolean, ByVal colRules As SortedList(Of Integer, Integer))

        Dim sCustomErrMsg As String = String.Empty

        Try

            Dim sValues As String
            Dim sSplit() As String
            Dim sErase As String
            Dim nErase As Integer

            'Open the ini file
            Using oIni As New CIni(msPath, msName)

                'Load the related key values
                sValues = oIni.LoadData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), "").Trim

                'Get the current rules to be deleted
                sSplit = sValues.Split( _
                                        New Char() {","c}, _
                                        StringSplitOptions.RemoveEmptyEntries _
                                      )

                'Convert the string array to an integer array
                For Each sVal As String In sSplit
                    ' Implicit string-to-Integer conversion. A non-numeric entry throws here, and
                    ' if it is caught the stored list is not rewritten.
                    nErase = sVal
                    'Add to the list of rules that have been deleted
                    If Not colRules.ContainsKey(nErase) Then
                        colRules.Add(nErase, nErase)
                    End If
                Next

                sErase = ""

                'Re-write the deleted rules
                For Each nErase In colRules.Keys
                    ' SortedList keys come out in ascending order, so the saved list is always
                    ' sorted and has no repeats.
                    sErase &= If(sErase.Length > 0, ",", "") & nErase
                Next

                'Save the values
                oIni.SaveData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), sErase)

            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Sub


    ''' <summary>
    ''' True when either side has rules waiting in the re-evaluation list. The short side is read
    ''' only when the long side has none.
    ''' </summary>
    Public Function ModifiedRulesExist() As Boolean

        Dim sCustomErrMsg As String = String.Empty

        Try

            Return ModifiedRulesExist(True) OrElse ModifiedRulesExist(False)

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Function


    ''' <summary>
    ''' Tests whether the stored list for the given side is non-blank. A missing path, or a caught
    ''' exception, gives False.
    ''' </summary>
    Public Function ModifiedRulesExist(ByVal bLong As Boolean) As Boolean

        Dim sCustomErrMsg As String = String.Empty

        Try

            'Is there a table key in my file name
            If msPath Is Nothing OrElse msPath.Length = 0 Then Return False

            Using oIni As New CIni(msPath, msName)
                Return oIni.LoadData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), "").Trim.Length > 0
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Function

    ''' <summary>
    ''' Re-scores every rule in the re-evaluation list against the data set and keeps only rules
    ''' that still pass the constraints and use at least one gene. It merges these with the unedited
    ''' rules, removing duplicates by gene pattern, and rewrites the rules table from the result. It
    ''' then clears both the list and the in-memory rules.
    ''' </summary>
    Public Sub RecheckConstraints( _
                                    ByVal bLong As Boolean, _
                                    ByVal dStartDate As DateTime, _
                                    ByVal dEndDate As DateTime, _
                                    ByVal oDataSet As CGADataSet, _
                                    ByVal nNumGenes As Integer, _
                                    ByVal colGenes As Collection _
                                  )

        Dim sCustomErrMsg As String = String.Empty

        Try

#Region "Variables"

            Dim colRuleNums As New SortedList(Of Integer, Integer)
            Dim colValidRuleNums As New SortedList(Of Integer, Integer)
            Dim colValidRules As New SortedList(Of Integer, CChromosome)
            Dim colValidLookupByGenes As New SortedList(Of String, CChromosome)
            Dim anReopt As List(Of Integer)
            Dim sRECHECK_Rules As String
            Dim asRECHECK_Rules() As String

#End Region 'Variables

#Region "Create validated rules dictionary"

            ' Reads the list written by MarkRuleToBeReevaluated for this side.
            Using oIni As New CIni(msPath, msName)

                '*** Get re-check rules ***
                sRECHECK_Rules = oIni.LoadData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), "").Trim

            End Using

            '*** Any rules to check? ***
            If sRECHECK_Rules.Length = 0 Then
                ' An empty list means nothing was edited, so the rules table is left as it is.
                Exit Sub
            End If

            '*** Convert the string array to an integer array ***
            asRECHECK_Rules = sRECHECK_Rules.Split( _
                                    New Char() {","c}, _
                                    StringSplitOptions.RemoveEmptyEntries _
                                  )
            For Each sRuleNum As String In asRECHECK_Rules
                ' Each entry is converted implicitly to an Integer key, so a repeated or
                ' non-numeric entry throws. Lists written by MarkRuleToBeReevaluated are already
                ' unique.
                colRuleNums.Add(sRuleNum, sRuleNum)
            Next

            '*** Get all rules ***
            LoadGoodRules(bLong, dEndDate, nNumGenes)

            'Re-check each rule which has been edited
            For nRule As Integer = 0 To matGoodRules.Length - 1

                ' Only edited rules are re-scored. Reset clears the old result before FindHits and
                ' CalculateFitnessByIndividual compute new hits and fitness from oDataSet.
                If colRuleNums.ContainsKey(matGoodRules(nRule).RuleNumber) Then
                    'Reset the rule
                    matGoodRules(nRule).Reset()

                    'Find the hits
                    anReopt = FindHits(matGoodRules(nRule), Nothing, mbFilterInTrade, False, oDataSet, nNumGenes, mbDontCare, mnConstraintMinNumActiveGenes, mnDiscretization)

                    'Calculate the new rules score
                    CalculateFitnessByIndividual(matGoodRules(nRule), Nothing, False, False, False, anReopt, oDataSet, _
                                                nNumGenes, mnECMaxPositions, False, dStartDate, dEndDate)

                    'Is it valid and does it have at least 1 gene after the re-check?
                    If matGoodRules(nRule).ConstraintsOK AndAlso matGoodRules(nRule).NumActiveGenes > 0 Then
                        'Add it to the valid rules
                        colValidRules.Add(matGoodRules(nRule).RuleNumber, matGoodRules(nRule))
                    Else
                        'No longer valid
                        colValidRuleNums.Add(matGoodRules(nRule).RuleNumber, matGoodRules(nRule).RuleNumber)
                    End If
                End If
            Next nRule

            'Only get 1 copy of each rule by GENES
            For nRule As Integer = 0 To matGoodRules.Length - 1
                ' Despite its name, colValidRuleNums holds the edited rules that failed. Both sets
                ' of edited rules are left out here, so only untouched rules are keyed by their
                ' gene pattern.
                If (Not colValidRuleNums.ContainsKey(matGoodRules(nRule).RuleNumber)) AndAlso _
                    (Not colValidRules.ContainsKey(matGoodRules(nRule).RuleNumber)) Then
                    colValidLookupByGenes.Add(matGoodRules(nRule).GenesID(), matGoodRules(nRule))
                End If
            Next nRule

            'Get the uniq rules from ValidRules
            For Each oRule As CChromosome In colValidRules.Values
                ' An edited rule is kept only when no rule with the same gene pattern is already
                ' present, so an untouched rule wins. Among edited duplicates, the lowest
                ' RuleNumber wins, because colValidRules iterates in RuleNumber order.
                If Not colValidLookupByGenes.ContainsKey(oRule.GenesID()) Then
                    colValidLookupByGenes.Add(oRule.GenesID(), oRule)
                End If
            Next

            'Get the GA rules
            matGoodRules = colValidLookupByGenes.Values.ToArray()

            ' matGoodRules now holds the surviving rules ordered by GenesID string. mnRulesFound
            ' is reset before the table is rebuilt from them.
            mnRulesFound = 0

            'Keep only the valid rules
            CreateRulesTable(bLong, nNumGenes, True)
            ' The table is recreated and then refilled from matGoodRules. The edited list is
            ' cleared only after this, so a failed save leaves the list in place for a later
            ' recheck.
            SaveNewRules(bLong, nNumGenes, dEndDate, dStartDate, True, colGenes)

            'Erase any modified rules
            Using oIniMod As New CIni(msPath, msName)
                oIniMod.SaveData("GeneEditing", If(bLong, "EditedRules-L", "EditedRules-S"), "")
            End Using

            '*** Reset GA Rules Statistic ***
            matGoodRules = New CChromosome() {}
            ' The rules have been written to the table, so the in-memory array is emptied and the
            ' count zeroed.
            mnRulesFound = 0

#End Region 'Create validated rules dictionary

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try

    End Sub


    ''' <summary>
    ''' Makes a rules table's IDs run 1..N with no gaps, and applies the same renumbering to each
    ''' overflow table sTable2, sTable3 and so on, so rows that share an ID across those tables stay
    ''' matched. Nothing is done when mbDynamic is set.
    ''' </summary>
    Private Sub VerifyRuleIDs( _
                              ByVal oConn As CADOConnection, _
                              ByVal sTable As String _
                            )

        Dim colIDsToFix As New SortedList(Of Integer, Integer)
        Dim asTables As New List(Of String)

        If mbDynamic Then Exit Sub

        ' With distinct positive IDs, the count equals the maximum only when the IDs are exactly
        ' 1..N.
        Dim sSQL As String = "SELECT Count(*) As MyCount, Max(ID) As MaxID FROM [" & sTable & "]"
        Dim bAIDs_Valid As Boolean
        Dim oNewID As Integer
        Dim nCount As Integer
        Dim nResult As Integer

        Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)

            If oRS.Read Then
                ' An empty table gives a NULL maximum, and there is nothing to renumber.
                If IsDBNull(oRS("MaxID")) Then Exit Sub
                bAIDs_Valid = CInt(oRS("MyCount")) = CInt(oRS("MaxID"))
            End If
        End Using

        If bAIDs_Valid Then
            'IDs are good
            Exit Sub
        End If

        'AutoIDs are not sequential and/or have holes

        '********************************************
        '*** Get all tables which contain this DNA ***
        '********************************************
        asTables.Add(sTable)
        ' Overflow tables are numbered from 2 up. The scan stops at the first missing number.
        nCount = 2
        While oConn.TableExists(sTable & nCount.ToString())
            asTables.Add(sTable & nCount.ToString())
            nCount += 1
        End While

        '********************************
        '*** Get new number found list ***
        '********************************
        oNewID = 1
        ' Each ID is assigned its rank in ascending order. For example, IDs 1, 2, 5 and 9 give
        ' {5→3, 9→4}, and rows already in place are left out.
        sSQL = "SELECT ID FROM [" & sTable & "] ORDER BY [ID] ASC"
        Using oRS As System.Data.Common.DbDataReader = oConn.GetDataReader(sSQL)
            While oRS.Read
                'Does this row need to be re-numbered?
                If Not CInt(oRS("ID")) = oNewID Then
                    colIDsToFix.Add(oRS("ID"), oNewID)
                End If
                oNewID += 1
            End While
        End Using

        'Fix all of the tables
        For Each oKey As KeyValuePair(Of Integer, Integer) In colIDsToFix

            ' The keys are applied in ascending order, and each new ID is below its old one. Every
            ' smaller ID has already moved lower and every larger one is still higher, so no
            ' update sets an ID that another row still holds.
            For Each sRuleTable As String In asTables

                'Make the number change
                sSQL = "UPDATE [" & sRuleTable & "] SET [ID]=" & oKey.Value & " WHERE [ID]=" & oKey.Key
                nResult = oConn.ExecuteNonQuery(sSQL)
            Next
        Next

    End Sub


    ''' <summary>
    ''' Zeroes one gene's row of the discretisation grid for one side, both in memory and in the
    ''' grid table. nGene is 1-based, while the grid array rows are 0-based.
    ''' </summary>
    Public Sub ResetGridValues( _
                                  ByVal bLong As Boolean, _
                                  ByVal nGene As Integer, _
                                  ByVal dEndDate As Date _
                                  )

        Dim sCustomErrMsg As String = String.Empty

        Try

            '*** Does the grid exist ***
            If Not CheckGridTable(bLong) Then
                ' With no grid table for this side, there is nothing to reset.
                Exit Sub
            End If

            Dim sSQL As String
            Dim nGenes As Integer
            Dim nResult As Integer

            Using oConn As New CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                oConn.Open()

                '*** Load the Grid Data ***
                nGenes = GetNumGenes(oConn, bLong, Not bLong)
                ' The grid is loaded first so that the in-memory array is sized and filled before
                ' this gene's cells are zeroed and saved back.
                LoadGrid(msName, nGenes, bLong, dEndDate)

                ' Covers positions 0 to mnDiscretization-2. For example, a discretisation of 10
                ' clears 9 cells.
                For nPos As Int32 = 0 To mnDiscretization - 2
                    'Reset the grid value
                    If bLong Then
                        mafGridLong(nGene - 1, nPos) = 0
                    Else
                        mafGridShort(nGene - 1, nPos) = 0
                    End If

                Next nPos


                '*** DELETE the Grid values for this gene ***
                sSQL = "DELETE * FROM [" & SQLFixup(msName & If(bLong, LONG_GRID_TABLE, SHORT_GRID_TABLE)) & _
                        "] WHERE [ID]=" & nGene
                ' The gene's old rows are deleted before the new ones are inserted, so the table
                ' keeps a single set of rows for this gene.
                nResult = oConn.ExecuteNonQuery(sSQL)


                '*** SAVE the Grid values for this gene ***
                sSQL = SaveGrid_SQLStatement(bLong, nGene - 1, dEndDate)
                ' Writes back the freshly zeroed row nGene-1 under table ID nGene.
                nResult = oConn.ExecuteNonQuery(sSQL)

                oConn.Close()
            End Using

        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sCustomErrMsg)
            LogError(ex, Err.Number, Err.Description, _
                                  ex.StackTrace & _
                                  vbNewLine & vbNewLine & _
                                  "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sCustomErrMsg, False)

        End Try


    End Sub

#End Region 'Modify Rules

#End Region 'Incremental Input-Discovery

#End Region 'Methods

End Class

#End Region 'CGeneticAlgorithm
