' Reads and writes the genetic algorithm's Jet database at msPath. It covers the sample data table
' and its numbered overflow gene tables, the per-side rules tables, and the info, grid, stats,
' disabled-gene, symbol and group tables named from msName. Each method opens its own connection,
' runs its queries and closes it, so nothing holds a connection between calls. SaveDataToTable
' appends samples by writing a temporary CSV beside the database and importing it with an
' INSERT…SELECT through Jet's text driver. It numbers the new rows from the count GetDataSetSize
' returns. GetRuleDataSamples turns one stored rule's gene values into range or equality
' conditions, using the per-side grids, and returns the samples that match.
Imports System.IO
Imports EldeLin.modMain
Imports EldeLin.modFileIO
Imports OSUtility.modDBUtils
Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports EldeLin.CDebug
Imports EldeLin.CStatus

Partial Public Class CGeneticAlgorithm
    Implements System.Runtime.Serialization.ISerializable

#Region "Data Retrieval"
    ''' <summary>
    ''' Returns the long or short samples matched by rule nRule, or Nothing when the sample table is
    ''' missing. Genes are numbered 1 to mnNumGenes in anSigTypes and the sample columns. Only genes
    ''' whose signal type is Both or matches the side take up a rule column. So nGene walks sample
    ''' columns while nGeneIndex walks rule columns and grid rows. dsResults receives a DataSet
    ''' built from the same query as the returned table.
    ''' </summary>
    Public Function GetRuleDataSamples(ByVal nRule As Integer, ByVal bLong As Boolean, ByVal anSigTypes() As Integer, ByVal bDynamic As Boolean, ByVal dStartDate As Date, ByVal dEndDate As Date, ByRef dsResults As DataSet) As DataTable
        Dim sFunc As String = String.Empty

        Dim conDailyInfo As OSUtility.CADOConnection = Nothing
        Try
            ' Jet OLEDB 4.0 provider opened on the database file at msPath; every method in this
            ' file builds the same connection string.
            conDailyInfo = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
            Dim dtRules As Data.DataTable
            Dim dtSamples As DataTable
            ' For example, msName "X" with bLong gives the rules table "X_Rules-L", and sSuffix
            ' "Long" later picks the side's sample columns such as ProfitLong.
            Dim sRules As String = msName & "_Rules-" & If(bLong, "L", "S")
            Dim sSuffix As String = If(bLong, "Long", "Short")
            Dim sSQL As String


            conDailyInfo.Open()
            ' Without the sample table there is nothing to filter, so the user is told and the
            ' connection is released before returning Nothing.
            If Not conDailyInfo.TableExists(msName & "_Data") Then
                MsgBox(TL("The sample data Is Not available. Information about the rule cannot be displayed."), MsgBoxStyle.Exclamation, TL("No samples available"))
                conDailyInfo.Close()
                conDailyInfo.Dispose()
                Return Nothing
            End If

            ' Gene types and the threshold grid are chosen per side; grid row nGeneIndex holds the
            ' bin boundaries for that rule column.
            Dim anSigType() As enuGeneType
            Dim afGrid(,) As Single
            If bLong Then
                anSigType = manTypeLong
                afGrid = mafGridLong
            Else
                anSigType = manTypeShort
                afGrid = mafGridShort
            End If

            Dim nGeneVal As Integer
            Dim nGeneIndex As Integer

            sSQL = "SELECT * FROM [" & SQLFixup(sRules) & "] "
            Dim sWhere As String = AddWhereStatement(Nothing, dEndDate, False, bLong)
            ' AddWhereStatement may return an empty clause, so the ID test is joined with And when
            ' it has text and opens the WHERE otherwise.
            sSQL &= sWhere & If(sWhere.Length > 0, " And ", " WHERE ") & "ID=" & nRule.ToString
            dtRules = conDailyInfo.GetDataTable(sSQL, sRules)

            sWhere = ""
            nGeneIndex = 0
            ' Continuous genes become a half-open bin [grid(i, v-1), grid(i, v)). For example, v =
            ' 2 with mnDiscretization 5 gives Gene>=grid(i,1) And Gene<grid(i,2). v = 0 gives only
            ' the upper bound and v = 4 gives only the lower bound. Other gene types become
            ' Gene=v. enuDoNotUse adds nothing but still advances nGeneIndex.
            For nGene = 1 To mnNumGenes
                If (anSigTypes(nGene) = enuAISignalType.enuBoth) Or
                   (bLong And (anSigTypes(nGene) = enuAISignalType.enuLong)) Or
                  ((Not bLong) And (anSigTypes(nGene) = enuAISignalType.enuShort)) Then
                    ' Rows(0) needs the ID query to have matched; an empty result raises an
                    ' exception that goes to the Catch filter.
                    nGeneVal = dtRules.Rows(0)("Gene" & (nGeneIndex + 1).ToString)
                    If nGeneVal <> enuAttributeConstants.enuDoNotUse Then
                        If (anSigType(nGeneIndex) = enuGeneType.enuContinuous) And (nGeneVal > 0) Then
                            sWhere &= "(Gene" & nGene.ToString & ">="
                            ' NumericToUS keeps the decimal point in the SQL text independent of
                            ' the current culture.
                            sWhere &= NumericToUS(afGrid(nGeneIndex, nGeneVal - 1))
                            sWhere &= ") And "
                        ElseIf Not (anSigType(nGeneIndex) = enuGeneType.enuContinuous) Then
                            sWhere &= "(Gene" & nGene.ToString & "=" & nGeneVal & ") And "
                        End If
                        If (anSigType(nGeneIndex) = enuGeneType.enuContinuous) And (nGeneVal < mnDiscretization - 1) Then
                            sWhere &= "(Gene" & nGene.ToString & "<"
                            sWhere &= NumericToUS(afGrid(nGeneIndex, nGeneVal))
                            sWhere &= ") And "
                        End If
                    End If
                    nGeneIndex += 1
                End If
            Next

            ' Removes the trailing " And " (five characters) left by the last condition.
            If sWhere.Length > 0 Then sWhere = sWhere.Substring(0, sWhere.Length - 5)

            ' Side-specific columns are aliased to common names, so callers read BarsInTrade,
            ' Profit and the rest the same way for longs and shorts. Rows must have SignalType 0
            ' or the side's value, and the side's Filter flag set.
            sSQL = "SELECT Symbol, [Date], BarsInTrade" & sSuffix & " As BarsInTrade, " &
                "Profit" & sSuffix & " As Profit, " &
                "APR" & sSuffix & " As APR, " &
                "SNR" & sSuffix & " As SNR, " &
                "WildersRisk" & sSuffix & " As WildersRisk, " &
                "Excursion" & sSuffix & " As Excursion " &
                "FROM [" & msName & DATA_TABLE & "] " &
                "WHERE ([SignalType] = 0 Or [SignalType] = " & If(bLong, enuAISignalType.enuLong, enuAISignalType.enuShort) & ") And " &
                "Filter" & sSuffix & " = True" & If(sWhere.Length > 0, " And " & sWhere, "")

            ' In dynamic mode only samples whose target date precedes dEndDate and whose date is
            ' on or after dStartDate are kept; dates are written in US form for Jet's # literals.
            If mbDynamic Then
                sSQL = sSQL & " And TargetDate" & sSuffix & " < #" & DateFormatToUS(dEndDate) & "#"

                sSQL = sSQL & " And Date >= #" & DateFormatToUS(dStartDate) & "#"
            End If

            ' The same SQL runs twice: once into the returned DataTable and once into the DataSet
            ' handed back through dsResults.
            dtSamples = conDailyInfo.GetDataTable(sSQL, "[" & SQLFixup(msName) & DATA_TABLE & "]")

            dsResults = conDailyInfo.GetDataSet(sSQL, "[" & SQLFixup(msName) & DATA_TABLE & "]")

            'Clean up
            dtRules.Dispose()
            ' The connection is closed here only on success; the Catch path disposes it instead.
            conDailyInfo.Close()
            conDailyInfo.Dispose()

            'Return
            Return dtSamples

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFunc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunc, False)
            If conDailyInfo IsNot Nothing Then conDailyInfo.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads the side's rules table plus overflow tables named with suffixes 2, 3, … until one is
    ''' missing. Table k lands in adtDataExtra(k - 2). When the main table is missing, Nothing is
    ''' returned and adtDataExtra is left as it was.
    ''' </summary>
    Private Function LoadRulesFromDB(ByVal bLong As Boolean, ByVal dDate As Date, ByVal bAllDates As Boolean, ByRef adtDataExtra() As Data.DataTable) As Data.DataTable

        Dim sSQL As String
        Dim sRules As String = msName & If(bLong, LONG_RULES_TABLE, SHORT_RULES_TABLE)
        Dim dtData As Data.DataTable = Nothing
        Dim nNext As Integer
        Dim conData As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

        conData.Open()
        If conData.TableExists(sRules) Then
            sSQL = "SELECT * FROM [" & sRules & "] "
            If bAllDates Then 'SPEED OPTIMIZATION TO AVOID USING SLOW LONG DATE FORMAT FUNCTION ON DB
                ' dDate's day plus one at midnight is the cutoff, so every rule dated on dDate's
                ' calendar day or earlier is included; for example, 14:30 on a day still admits
                ' that whole day.
                sSQL &= " WHERE [Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "#"
            Else
                sSQL &= AddWhereStatement(Nothing, dDate, False, bLong)
            End If
            ' Ordering by ID keeps rows of the main and overflow tables aligned by rule.
            sSQL &= " ORDER By ID ASC"

            dtData = conData.GetDataTable(sSQL, sRules)

            'Load extra Rules data tables if necessary
            nNext = 2
            Do While conData.TableExists(sRules & nNext.ToString)
                sSQL = "SELECT * FROM [" & sRules & nNext.ToString & "] "
                If bAllDates Then 'SPEED OPTIMIZATION TO AVOID USING SLOW LONG DATE FORMAT FUNCTION ON DB
                    sSQL &= " WHERE [Date] < #" & DateFormatToUS(dDate.Date.AddDays(1)) & "#"
                Else
                    sSQL &= AddWhereStatement(Nothing, dDate, False, bLong)
                End If
                sSQL &= " ORDER By ID ASC"

                ' ReDim Preserve grows the array by one per overflow table while keeping tables
                ' already loaded; nNext 2 gives index 0.
                ReDim Preserve adtDataExtra(nNext - 2)
                adtDataExtra(adtDataExtra.Length - 1) = conData.GetDataTable(sSQL, sRules & nNext.ToString)

                nNext += 1
            Loop
        End If
        conData.Close()
        conData.Dispose()

        Return dtData

    End Function

    ''' <summary>
    ''' Counts rows in the sample table for the requested side and date range. It returns 0 when the
    ''' flags set by CheckKBs leave bAny False, and in that case no connection is opened. With
    ''' bGetAllSamples True and enuBoth, no WHERE clause is built and the whole table is counted,
    ''' which SaveDataToTable relies on.
    ''' </summary>
    Public Function GetDataSetSize(ByVal nRunFor As enuRunFor, ByVal dStartDate As Date, ByVal dEndDate As Date,
                                   ByVal bGetAllSamples As Boolean) As Integer
        Dim sFunc As String = String.Empty

        Dim conData As OleDb.OleDbConnection = Nothing
        Dim cmdData As OleDb.OleDbCommand = Nothing
        Try
            Dim sSQL As String = ""
            Dim sData As String
            Dim nStartDate As Integer
            Dim nCount As Integer
            Dim bLong As Boolean = False
            Dim bShort As Boolean = False
            Dim bAny As Boolean

            CheckKBs(bLong, bShort, bAny)

            nCount = 0
            If bAny Then
                sData = msName & DATA_TABLE
                If Not bGetAllSamples Then
                    ' The long flag passed to AddWhereStatement is True only for enuLongs, so
                    ' enuBoth is filtered as the short side.
                    sSQL &= AddWhereStatement(dStartDate, dEndDate, True, nRunFor = enuRunFor.enuLongs)
                End If
                ' For a single side, rows must be unsided (0) or of that side (1 long, 2 short)
                ' and carry the side's Filter flag.
                If nRunFor <> enuRunFor.enuBoth Then
                    sSQL &= If(sSQL.Length > 0, " And ", " WHERE ")
                    sSQL &= "([SignalType] = 0 Or [SignalType] = "
                    sSQL &= If(nRunFor = enuRunFor.enuLongs, "1", "2")
                    sSQL &= ")"
                    sSQL = sSQL & "And " & "Filter" & If(nRunFor = enuRunFor.enuLongs, "Long = True ", "Short = True ")
                End If
                sSQL = "SELECT COUNT (*) FROM [" & sData & "] " & sSQL

                conData = New OleDb.OleDbConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                conData.Open()
                cmdData = New OleDb.OleDbCommand(sSQL, conData)
                ' ExecuteScalar returns an Object holding the COUNT, converted implicitly to
                ' Integer.
                nCount = cmdData.ExecuteScalar
                cmdData.Dispose()
                cmdData = Nothing
                conData.Close()
                conData.Dispose()
                conData = Nothing
            End If

            'Return
            GetDataSetSize = nCount

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFunc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunc, False)
            If cmdData IsNot Nothing Then cmdData.Dispose()
            If conData IsNot Nothing Then conData.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Appends rows 0 to UBound(afData, 2) to the sample tables. Gene values are read from
    ''' afData(gene, row) starting at gene 1. asInfo(0..3, row) supply Symbol, Date, TargetDateLong
    ''' and TargetDateShort. Indexes 0 to 6 of the constraint arrays follow the field list:
    ''' BarsInTrade, Profit, APR, SNR, Excursion, WildersRisk, VBATarget. New symbol and group IDs
    ''' are also recorded.
    ''' </summary>
    Public Sub SaveDataToTable(ByVal afData(,) As Single, ByVal abLongFilter() As Boolean, ByVal abShortFilter() As Boolean, ByVal anLongFilterIndex() As Integer, ByVal anShortFilterIndex() As Integer, ByVal asInfo(,) As String, ByVal afConstraintsLong(,) As Single, ByVal afConstraintsShort(,) As Single, ByVal anSignalType() As Integer, ByVal sGroup As String)

        Dim sFunc As String = String.Empty

        Try
            Dim sTempFile As String
            Dim sSQL As String
            Dim sFields As String
            Dim nCount As Integer
            Dim nRow As Integer
            Dim nColumns As Integer
            Dim sFieldList As String
            ' Rec for new rows continues after the existing row count. For example, 500 existing
            ' rows and 3 new ones get Rec 501, 502 and 503, and the same Rec keys join the main
            ' table to the extra gene tables.
            Dim nCountBefore As Integer = GetDataSetSize(enuRunFor.enuBoth, New Date, New Date, True)
            Dim nImported As Integer
            Dim sSymbol As String

            ' Both are upper bounds, not counts: nColumns is the highest gene index and nCount the
            ' last row index, so an empty sample dimension gives -1 and every row loop is skipped.
            nColumns = UBound(afData, 1)
            nCount = UBound(afData, 2)

            'Create temp CSV file
            sTempFile = System.IO.Path.GetDirectoryName(msPath) & "\tmpdata.csv"

            '***********
            'MAIN TABLE
            '***********
            sFieldList = "[Rec], [Symbol], [Date], [TargetDateLong], [TargetDateShort], " &
                        "[BarsInTradeLong], [ProfitLong], [APRLong], [SNRLong], [ExcursionLong], [WildersRiskLong], [VBATargetLong], " &
                        "[BarsInTradeShort], [ProfitShort], [APRShort], [SNRShort], [ExcursionShort], [WildersRiskShort], [VBATargetShort], " &
                        "[SignalType], [FilterLong], [FilterShort], [FilterIndexLong], [FilterIndexShort]"

            ' The main table takes at most MAX_GENES_PER_TABLE gene columns; the remainder goes to
            ' the numbered tables below.
            Dim nNumGenes As Integer = Math.Min(nColumns, MAX_GENES_PER_TABLE)
            For nCol = 1 To nNumGenes
                sFieldList &= ", [Gene" & nCol & "]"
            Next

            'Prepare field header list without SQL delimiters
            sFields = sFieldList.Replace("[", "").Replace("]", "").Replace(" ", "").Trim

            Using conDB As New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)
                conDB.Open()

                'Save current data set to CSV
                Using srCSV As New StreamWriter(sTempFile, False)
                    'Write column names
                    srCSV.WriteLine(sFields)

                    'Write each sample as a row
                    For nRow = 0 To nCount
                        ' Symbol is quoted so commas in it stay in one field. The constraint
                        ' numbers are quoted by NumericToCSV, and the filter flags are written as
                        ' True or False text.
                        srCSV.Write(NumericToUS(nCountBefore + nRow + 1) & ",""" & asInfo(0, nRow) & """," & asInfo(1, nRow) & "," & asInfo(2, nRow) & "," & asInfo(3, nRow) & "," _
                            & NumericToCSV(afConstraintsLong(0, nRow)) & "," & NumericToCSV(afConstraintsLong(1, nRow)) & "," & NumericToCSV(afConstraintsLong(2, nRow)) & "," & NumericToCSV(afConstraintsLong(3, nRow)) & _
                            "," & NumericToCSV(afConstraintsLong(4, nRow)) & "," & NumericToCSV(afConstraintsLong(5, nRow)) & "," & NumericToCSV(afConstraintsLong(6, nRow)) & "," & NumericToCSV(afConstraintsShort(0, nRow)) & "," & NumericToCSV(afConstraintsShort(1, nRow)) & "," & NumericToCSV(afConstraintsShort(2, nRow)) & "," & NumericToCSV(afConstraintsShort(3, nRow)) & _
                            "," & NumericToCSV(afConstraintsShort(4, nRow)) & "," & NumericToCSV(afConstraintsShort(5, nRow)) & "," & NumericToCSV(afConstraintsShort(6, nRow)) & "," & NumericToCSV(anSignalType(nRow)) & ", " & abLongFilter(nRow) & ", " & abShortFilter(nRow) & ", " & anLongFilterIndex(nRow) & ", " & anShortFilterIndex(nRow))
                        For nCol = 1 To nNumGenes
                            srCSV.Write("," & NumericToCSV(afData(nCol, nRow)))
                        Next
                        srCSV.Write(vbCrLf)
                    Next
                    srCSV.Flush()
                End Using

                'Execute insertion query
                sSQL = "INSERT INTO [" & msName & "_Data] (" & sFieldList & ") SELECT " & sFieldList & " FROM [Text;Database=" & System.IO.Path.GetDirectoryName(sTempFile) & "\;HDR=yes].[tmpdata.csv]"
                nImported = conDB.ExecuteNonQuery(sSQL)

                '****************
                'EXTRA GENES TABLES
                '****************

                Dim nNextColumn As Integer = 2
                ' Extra gene tables hold 220 genes each, starting at gene 221. For example,
                ' nColumns 500 fills table 2 with genes 221-440 and table 3 with genes 441-500,
                ' then stops because 500 is not above 660.
                Do While nColumns > ((nNextColumn - 1) * 220)
                    sFieldList = "[Rec]"
                    For nCol = (nNextColumn - 1) * 220 + 1 To Math.Min(nColumns, nNextColumn * 220)
                        sFieldList &= ", [Gene" & nCol & "]"
                    Next

                    'Prepare field header list without SQL delimiters
                    sFields = sFieldList.Replace("[", "").Replace("]", "").Replace(" ", "").Trim

                    'Save current data set to CSV
                    Using srCSV As New StreamWriter(sTempFile, False)
                        'Write column names
                        srCSV.WriteLine(sFields)

                        'Write each sample as a row
                        For nRow = 0 To nCount
                            ' Rec is written with the same numbering as the main table, so each
                            ' extra-table row joins to its main row.
                            srCSV.Write((nCountBefore + nRow + 1).ToString)
                            For nCol = (nNextColumn - 1) * 220 + 1 To Math.Min(nColumns, nNextColumn * 220)
                                srCSV.Write("," & NumericToCSV(afData(nCol, nRow)))
                            Next
                            srCSV.Write(vbCrLf)
                        Next
                        srCSV.Flush()
                    End Using

                    'Execute insertion query
                    sSQL = "INSERT INTO [" & msName & DATA_TABLE & nNextColumn & "] (" & sFieldList & ") SELECT " & sFieldList & " FROM [Text;Database=" & System.IO.Path.GetDirectoryName(sTempFile) & "\;HDR=yes].[tmpdata.csv]"
                    nImported = conDB.ExecuteNonQuery(sSQL)

                    nNextColumn += 1
                Loop

                '***********
                'SYMBOLS TABLE
                '***********
                If nCount >= 0 Then
                    ' Only row 0's symbol is registered, so the rows of one call are treated as
                    ' sharing a symbol.
                    sSymbol = asInfo(0, 0)
                    'Update symbol list if necessary
                    If Not mlistSymbols.ContainsKey(sSymbol) Then
                        ' IDs follow insertion order: with four known symbols the new one is added
                        ' as 4, which is Count - 1 after Add and is the ID written to the table.
                        mlistSymbols.Add(sSymbol, mlistSymbols.Count)
                        sSQL = "INSERT INTO [" & msName & "_Symbols] ([ID], [Symbol]) VALUES (" & NumericToUS(mlistSymbols.Count - 1) & ", '" & SQLFixup(sSymbol) & "')"
                        conDB.ExecuteNonQuery(sSQL)
                    End If

                    'Update group list if necessary
                    sGroup = SQLFixup(sGroup)
                    If Not mlistGroups.ContainsKey(sGroup) Then
                        mlistGroups.Add(sGroup, mlistGroups.Count)
                        sSQL = "INSERT INTO [" & msName & "_Groups] ([ID], [Group]) VALUES (" & NumericToUS(mlistGroups.Count - 1) & ", '" & sGroup & "')"
                        conDB.ExecuteNonQuery(sSQL)
                    End If
                End If

                ' Both dictionaries are updated before their INSERTs run, so a failed INSERT still
                ' leaves the name in memory.
                conDB.Close()
            End Using

            'Calling doevents allows the UI to update.  Gene statistical data is being
            'calculated at the same time as sample data collection.  We
            'don't want to update statistical data too often or that will slow 
            'the data collection too much.  But if it's not updated often enough,
            'the program looks froozen up, causing confusion to the user.
            goProcess.DoEvents(True)

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFunc)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunc, False)
        End Try

    End Sub

    ''' <summary>
    ''' Formats a Single in the current culture, wrapped in quotes so a comma used as the decimal
    ''' separator stays inside one CSV field. Text with neither '.' nor ',' is reformatted with a
    ''' forced decimal place. For example, 3 becomes "3.0", while 2.5 stays "2.5".
    ''' </summary>
    Private Function NumericToCSV(ByVal fData As Single) As String

        Dim sTemp As String = fData.ToString

        If Not sTemp.Contains(".") AndAlso Not sTemp.Contains(",") Then sTemp = fData.ToString("0.0##########")

        Return ("""" & sTemp & """")

    End Function

    ''' <summary>
    ''' Refreshes the caller's tables from the database, disposing each table it replaces. Rules
    ''' arrays are rebuilt from the base table plus numbered overflow tables. Each optional table is
    ''' reloaded only when it exists; otherwise the caller's current table is left untouched.
    ''' </summary>
    Public Sub GetDataTables(ByRef adtRulesL() As DataTable, ByRef adtRulesS() As DataTable, ByRef dtInfoL As DataTable, ByRef dtInfoS As DataTable, ByRef dtGridL As DataTable, ByRef dtGridS As DataTable, ByRef dtStatsL As DataTable, ByRef dtStatsS As DataTable, ByRef dtDisabledGenesL As DataTable, ByRef dtDisabledGenesS As DataTable, ByRef dtSymbols As DataTable, ByRef dtGroups As DataTable)

        Dim sFunc As String = String.Empty
        Dim conDB As OSUtility.CADOConnection = Nothing
        Try
            conDB = New OSUtility.CADOConnection("Provider=""Microsoft.Jet.OLEDB.4.0"";Jet OLEDB:Engine Type=5;Jet OLEDB:Compact Without Replica Repair=False;Jet OLEDB:Create System Database=False;Jet OLEDB:Database Locking Mode=1;Jet OLEDB:Don't Copy Locale on Compact=False;Jet OLEDB:Encrypt Database=False;Jet OLEDB:Global Bulk Transactions=1;Jet OLEDB:Global Partial Bulk Ops=2;Jet OLEDB:Registry Path=;Jet OLEDB:SFP=False;Jet OLEDB:System database=;Extended Properties=;Mode=Share Deny None;Persist Security Info=False;Data Source=" & msPath)

            Dim sSQL As String
            Dim bLong As Boolean
            Dim bShort As Boolean
            Dim nTable As Integer
            Dim bAny As Boolean = False

            ' Only the long and short flags from CheckKBs are used here; they decide which rules
            ' arrays are rebuilt.
            CheckKBs(bLong, bShort, bAny)
            conDB.Open()

            'Get rules from longs knowledge base
            If bLong Then
                nTable = 1
                ' The base table is loaded without an existence check, and the loop continues
                ' while the next numbered table exists. Table 1 is the base name and table 2 is
                ' the base name with "2", so the final array length equals the number of tables
                ' loaded.
                Do
                    ReDim Preserve adtRulesL(nTable - 1)
                    ' A table left in this slot by an earlier call is disposed before the new one
                    ' replaces it.
                    If adtRulesL(nTable - 1) IsNot Nothing Then adtRulesL(nTable - 1).Dispose()

                    sSQL = "SELECT * FROM [" & msName & LONG_RULES_TABLE & If(nTable > 1, nTable.ToString, "") & "] ORDER BY ID ASC"
                    adtRulesL(nTable - 1) = conDB.GetDataTable(sSQL, msName & LONG_RULES_TABLE & If(nTable > 1, nTable.ToString, ""))

                    nTable += 1

                Loop Until Not conDB.TableExists(msName & LONG_RULES_TABLE & nTable.ToString)
            End If

            'Get rules from shorts knowledge base
            If bShort Then
                nTable = 1
                Do
                    ' Same rebuild as the long side, for the shorts rules tables.
                    ReDim Preserve adtRulesS(nTable - 1)
                    If adtRulesS(nTable - 1) IsNot Nothing Then adtRulesS(nTable - 1).Dispose()

                    sSQL = "SELECT * FROM [" & msName & SHORT_RULES_TABLE & If(nTable > 1, nTable.ToString, "") & "] ORDER BY ID ASC"
                    adtRulesS(nTable - 1) = conDB.GetDataTable(sSQL, msName & SHORT_RULES_TABLE & If(nTable > 1, nTable.ToString, ""))

                    nTable += 1

                Loop Until Not conDB.TableExists(msName & SHORT_RULES_TABLE & nTable.ToString)
            End If

            ' Info rows are ordered by Iteration; the stats and disabled-gene tables below are
            ' ordered by Gene, and the others by ID.
            If conDB.TableExists(msName & LONG_INFO_TABLE) Then
                If dtInfoL IsNot Nothing Then dtInfoL.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Info-L] ORDER BY Iteration ASC"
                dtInfoL = conDB.GetDataTable(sSQL, msName & LONG_INFO_TABLE)
            End If

            If conDB.TableExists(msName & SHORT_INFO_TABLE) Then
                If dtInfoS IsNot Nothing Then dtInfoS.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Info-S] ORDER BY Iteration ASC"
                dtInfoS = conDB.GetDataTable(sSQL, msName & SHORT_INFO_TABLE)
            End If

            If conDB.TableExists(msName & LONG_GRID_TABLE) Then
                If dtGridL IsNot Nothing Then dtGridL.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Grid-L] ORDER BY ID ASC"
                dtGridL = conDB.GetDataTable(sSQL, msName & LONG_GRID_TABLE)
            End If

            If conDB.TableExists(msName & SHORT_GRID_TABLE) Then
                If dtGridS IsNot Nothing Then dtGridS.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Grid-S] ORDER BY ID ASC"
                dtGridS = conDB.GetDataTable(sSQL, msName & SHORT_GRID_TABLE)
            End If

            If conDB.TableExists(msName & LONG_STATS_TABLE) Then
                If dtStatsL IsNot Nothing Then dtStatsL.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Stats-L] ORDER BY Gene ASC"
                dtStatsL = conDB.GetDataTable(sSQL, msName & LONG_STATS_TABLE)
            End If

            If conDB.TableExists(msName & SHORT_STATS_TABLE) Then
                If dtStatsS IsNot Nothing Then dtStatsS.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Stats-S] ORDER BY Gene ASC"
                dtStatsS = conDB.GetDataTable(sSQL, msName & SHORT_STATS_TABLE)
            End If

            If conDB.TableExists(msName & LONG_DISABLEDGENES_TABLE) Then
                If dtDisabledGenesL IsNot Nothing Then dtDisabledGenesL.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-L] ORDER BY Gene ASC"
                dtDisabledGenesL = conDB.GetDataTable(sSQL, msName & LONG_DISABLEDGENES_TABLE)
            End If

            If conDB.TableExists(msName & SHORT_DISABLEDGENES_TABLE) Then
                If dtDisabledGenesS IsNot Nothing Then dtDisabledGenesS.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_DisabledGenes-S] ORDER BY Gene ASC"
                dtDisabledGenesS = conDB.GetDataTable(sSQL, msName & SHORT_DISABLEDGENES_TABLE)
            End If

            If conDB.TableExists(msName & SYMBOLS_TABLE) Then
                If dtSymbols IsNot Nothing Then dtSymbols.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Symbols] ORDER BY ID ASC"
                dtSymbols = conDB.GetDataTable(sSQL, msName & SYMBOLS_TABLE)
            End If

            If conDB.TableExists(msName & GROUPS_TABLE) Then
                If dtGroups IsNot Nothing Then dtGroups.Dispose()
                sSQL = "SELECT * FROM [" & msName & "_Groups] ORDER BY ID ASC"
                dtGroups = conDB.GetDataTable(sSQL, msName & GROUPS_TABLE)
            End If

            conDB.Close()
            conDB.Dispose()

        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers, sFunc)
            ' Exceptions accepted by FilterNativeException are logged and the connection disposed.
            ' Tables already replaced before the failure keep their new values in the caller's
            ' variables.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sFunc, False)
            If conDB IsNot Nothing Then conDB.Dispose()
        End Try

    End Sub

#End Region

End Class
